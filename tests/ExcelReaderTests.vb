Namespace EvvoVan
Public Class ExcelReaderTests

    <Fact>
    Public Sub WhereSelectsTheInvoiceAndOrderBySortsByVatRate()
        ' The where and order by parts go into a DataView over the whole sheet, which filters out
        ' other invoices' rows and sorts by the rate column.
        Dim items As DataTable = New ExcelReader(IO.Path.Combine(Driver.Demos, "pozycje_faktur.xls")).GetDataTable(
            "select * from [Arkusz 1$] where [numer]='1/2016' order by [vat%]")
        Assert.Equal({"T002", "T001", "U001"}, items.Rows.Cast(Of DataRow).Select(Function(r) r("Indeks").ToString()))
        ' The rates are 8, 23 and 23: the sort key [vat%] matches the header Vat% even though the
        ' case differs.
        Assert.Equal({8.0, 23.0, 23.0}, items.Rows.Cast(Of DataRow).Select(Function(r) CDbl(r("Vat%"))))
    End Sub

    <Fact>
    Public Sub HeadersAreNamedAsTheOldDriverNamedThem()
        Dim products As DataTable = New ExcelReader(IO.Path.Combine(Driver.Demos, "asortymenty.xls")).GetDataTable("select * from [arkusz 1$]")
        ' Headers are looked up with '#' in place of each dot, as GetDataTable writes them;
        ' Rows(1) is the second data row, since the header row is not a data row.
        Assert.Equal("kg", products.Rows(1)("j#m#"))
        Assert.Equal(40.0, products.Rows(1)("C#nab#netto"))
        ' A leading apostrophe in a header is kept as part of the column name.
        Assert.Equal("Towary", products.Rows(1)("'Grupa"))
        Dim invoices As DataTable = New ExcelReader(IO.Path.Combine(Driver.Demos, "faktury.xls")).GetDataTable("select * from [Arkusz 1$]")
        Assert.Equal(#11/2/2016#, invoices.Rows(0)("Data wyst#"))
    End Sub

End Class
End Namespace
