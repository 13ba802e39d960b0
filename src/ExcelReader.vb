Namespace EvvoVan
''' <summary>
''' Reads a sheet of an XLS workbook for the queries that the dialogs pass:
''' "select * from [sheet$]", optionally followed by "where ..." and "order by ...". The first row
''' holds the column names, named as the old Excel driver did: a '.' becomes '#'.
''' </summary>
Public Class ExcelReader
    Private ReadOnly fFileName As String

    Public Sub New(aFileName As String)
        fFileName = aFileName
    End Sub

    Public Function GetDataTable(aSql As String) As DataTable
        Dim query As Match = Regex.Match(aSql, "^\s*select \* from \[(.+)\$\](?:\s+where\s+(.+?))?(?:\s+order by\s+(.+?))?\s*$", RegexOptions.IgnoreCase)
        If Not query.Success Then Throw New ArgumentException("Nieobsługiwane zapytanie: " & aSql)
        Dim sheet As String = query.Groups(1).Value
        Dim tbl As New DataTable()
        Using stream As IO.Stream = IO.File.OpenRead(fFileName), reader As IExcelDataReader = ExcelReaderFactory.CreateReader(stream)
            Do While String.Compare(reader.Name, sheet, True) <> 0
                If Not reader.NextResult() Then Throw New ArgumentException("Brak arkusza " & sheet & " w pliku " & fFileName)
            Loop
            If reader.Read() Then
                For i As Integer = 0 To reader.FieldCount - 1
                    tbl.Columns.Add(Convert.ToString(reader.GetValue(i)).Replace(".", "#"), GetType(Object))
                Next
            End If
            Do While reader.Read()
                Dim values As Object() = Enumerable.Range(0, reader.FieldCount).Select(Function(i) reader.GetValue(i)).ToArray()
                If values.Any(Function(v) v IsNot Nothing) Then tbl.Rows.Add(values)
            Loop
        End Using
        Return New DataView(tbl, query.Groups(2).Value, query.Groups(3).Value, DataViewRowState.CurrentRows).ToTable()
    End Function
End Class
End Namespace
