Public Class SEP32
    Private Clave(15)() As Integer
    Private Diccionario As String = "0123456789ABCDEF"
    Private Desplazamiento As Integer
    Public Sub New()
        'Constructor de la clave de protección, una matriz de 16 vectores de 16 elementos cada uno. El contenido de la misma es un juego de permutaciones de los elementos 0-15, de forma que al aplicarselos a la información, esta queda protegida al sufrir desplazamientos con respecto a la codificación original.
        Clave(0) = {0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15}
        Clave(1) = {0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15}
        Clave(2) = {0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15}
        Clave(3) = {0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15}
        Clave(4) = {0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15}
        Clave(5) = {0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15}
        Clave(6) = {0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15}
        Clave(7) = {0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15}
        Clave(8) = {0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15}
        Clave(9) = {0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15}
        Clave(10) = {0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15}
        Clave(11) = {0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15}
        Clave(12) = {0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15}
        Clave(13) = {0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15}
        Clave(14) = {0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15}
        Clave(15) = {0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15}
    End Sub
    Public Function Encripta(Texto As String) As String
        'Se genera una codificación ASCII de la entrada textual, posteriormente se le suman ciertas cantidades a cada palabra.
        Dim TextoEncriptado As String
        Dim Codigo As Integer
        Dim Numerico As Integer
        Dim Caracter As String
        Dim Indice As Integer
        Dim ABytes() As Byte
        Dim Aleat As New Random

        ABytes = System.Text.Encoding.ASCII.GetBytes(Texto)


        For Indice = 0 To Texto.Length - 1
            'Obtención de numero pseudoaleatorio
            Numerico = Aleat.Next(1, 15)
            'Hallar su cuadrado y convertirlo en Hexadecimal
            Caracter = Hex(Numerico * Numerico)
            'Agregar un cero si el valor obtenido es una sola cifra
            If Caracter.Length = 1 Then Caracter = "0" & Caracter
            'Añadirlo al texto encriptado
            TextoEncriptado = TextoEncriptado & Caracter
            'Obtener desplazamiento del vector clave
            Desplazamiento = Clave(Numerico)(Indice)
            'Convertir el byte obtenido en cada letra a hexadecimal y sumarle el desplazamiento por el número seleccionado aleatoriamente
            Caracter = Hex(ABytes(Indice) + (Desplazamiento * Numerico))
            'Si es una sola cifra, precederla con un cero
            If Caracter.Length = 1 Then Caracter = "0" & Caracter
            'Finalmente añadir al texto encriptado

            TextoEncriptado = TextoEncriptado & Caracter
        Next
        '--Se compone el texto encriptado, se formatea para facilitar la legibilidad--

        Return FormateaCadena(TextoEncriptado)
    End Function
    Public Function Desencripta(Encriptado As String) As String
        'Se generan los bytes numéricos del código
        Dim Numerico As Integer
        Dim Codigo As Integer
        Dim Original As String
        Dim Indice As Integer
        Dim Caracter As String
        'Eliminar los separadores
        If Encriptado.Contains("-") Then Encriptado = Encriptado.Replace("-", "")
        'Proceso de desencriptacion similar al anterior
        For Indice = 0 To Encriptado.Length - 4 Step 4
            'Obtener el cuadrado del número incrustado, para ello convertir el valor hexadecimal en decimal
            Codigo = Convert.ToInt32(Encriptado.Substring(Indice, 2), 16)
            'Extraer raiz cuadrada del número pseudoaleatorio
            Numerico = Math.Sqrt(Codigo)
            'Obtención del desplazamiento de la matriz clave
            Desplazamiento = Clave(Numerico)((Indice / 4))
            'Obtención del codigo desencriptado
            Codigo = Convert.ToInt32(Encriptado.Substring(Indice + 2, 2), 16)
            Codigo = Codigo - (Desplazamiento * Numerico)
            'Si el codigo no es valido, error de desencriptacion y se sale
            If Codigo < 1 Then
                Return ""
            End If
            Original = Original & Chr(Codigo)
        Next
        '-------Devolver el valor original-----------
        Return Original
    End Function
    Private Function FormateaCadena(Texto As String) As String
        Dim Codigo As String = ""
        For Indice = 0 To Texto.Length - 8 Step 4
            Codigo = Codigo & Texto.Substring(Indice, 4) & "-"
        Next
        Codigo = Codigo & Texto.Substring(Texto.Length - 4, 4)
        Return Codigo
    End Function
End Class
