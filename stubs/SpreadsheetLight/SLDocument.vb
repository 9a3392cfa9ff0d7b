' Sustituto de la biblioteca SpreadsheetLight, que no se puede obtener aquí.
' Sólo tiene lo que usa Contasol.vb: New SLDocument, ImportDataTable y SaveAs.
' Escribe un .xlsx real con DocumentFormat.OpenXml: una hoja, los valores de la tabla como texto desde la celda indicada.
Imports System.Data
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet

Namespace SpreadsheetLight
    ''' <summary>
    ''' Keeps the rows from ImportDataTable in memory, then SaveAs writes them into a new workbook
    ''' with a single sheet named "Sheet1". Every value, numbers and dates included, is stored as
    ''' inline text, and null becomes an empty string. SpreadsheetLight instead keeps numeric values
    ''' as numbers.
    ''' </summary>
    Public Class SLDocument
        Private ReadOnly filas As New System.Collections.Generic.List(Of Row)

        ''' <summary>
        ''' Copia los valores de la tabla a partir de la celda (p. ej. "A1"); con IncludeHeader, primero los nombres de columna.
        ''' </summary>
        Public Function ImportDataTable(CellReference As String, Data As DataTable, IncludeHeader As Boolean) As Boolean
            Dim columnaInicial As Integer = 0
            Dim filaInicial As Integer
            For Each c As Char In CellReference.ToUpperInvariant()
                If Char.IsLetter(c) Then columnaInicial = columnaInicial * 26 + (AscW(c) - 64)
            Next
            filaInicial = CInt(New String(CellReference.Where(Function(c) Char.IsDigit(c)).ToArray()))
            If IncludeHeader Then
                filas.Add(NuevaFila(filaInicial + filas.Count, columnaInicial, Data.Columns.Cast(Of DataColumn).Select(Function(col) col.ColumnName)))
            End If
            For Each registro As DataRow In Data.Rows
                filas.Add(NuevaFila(filaInicial + filas.Count, columnaInicial, registro.ItemArray.Select(Function(v) If(IsDBNull(v) OrElse v Is Nothing, "", Convert.ToString(v)))))
            Next
            Return True
        End Function

        Private Shared Function NuevaFila(numero As Integer, columnaInicial As Integer, valores As System.Collections.Generic.IEnumerable(Of String)) As Row
            Dim fila As New Row() With {.RowIndex = CUInt(numero)}
            Dim columna As Integer = columnaInicial
            For Each valor In valores
                fila.Append(New Cell() With {.CellReference = NombreColumna(columna) & numero, .DataType = CellValues.InlineString,
                                             .InlineString = New InlineString(New Text(valor) With {.Space = SpaceProcessingModeValues.Preserve})})
                columna += 1
            Next
            Return fila
        End Function

        Private Shared Function NombreColumna(columna As Integer) As String
            Dim nombre As String = ""
            While columna > 0
                nombre = ChrW(65 + (columna - 1) Mod 26) & nombre
                columna = (columna - 1) \ 26
            End While
            Return nombre
        End Function

        Public Function SaveAs(FileName As String) As Boolean
            FileName = FileName.Replace("\", IO.Path.DirectorySeparatorChar)
            Using libro = SpreadsheetDocument.Create(FileName, SpreadsheetDocumentType.Workbook)
                Dim parteLibro = libro.AddWorkbookPart()
                parteLibro.Workbook = New Workbook()
                Dim parteHoja = parteLibro.AddNewPart(Of WorksheetPart)()
                Dim datos As New SheetData()
                For Each fila In filas
                    datos.Append(fila.CloneNode(True))
                Next
                parteHoja.Worksheet = New Worksheet(datos)
                parteLibro.Workbook.AppendChild(New Sheets(New Sheet() With {.Id = parteLibro.GetIdOfPart(parteHoja), .SheetId = 1UI, .Name = "Sheet1"}))
                parteLibro.Workbook.Save()
            End Using
            Return True
        End Function
    End Class
End Namespace
