Partial Class XmlGeneral

    ''' <summary>
    ''' Holds aggregated total amounts.
    ''' </summary>
    Private Structure Sumas
        ''' <summary>
        ''' Value type, so fields start at zero and assignment copies them.
        ''' </summary>
        Public SumNetAmount As Decimal
        Public SumVatAmount As Decimal
        Public SumGrossAmount As Decimal
    End Structure

End Class
