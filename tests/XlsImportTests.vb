Namespace EvvoVan
Public Class XlsImportTests

    ''' <summary>
    ''' Finds the grid by name anywhere in the dialog's control tree; Single requires exactly one
    ''' match.
    ''' </summary>
    Private Shared Function Grid(aDialog As Form, aName As String) As DataGridView
        Return Driver.Find(Of DataGridView)(aDialog, aName)
    End Function

    ''' <summary>Selects the tab and clicks the import button under it.</summary>
    Private Shared Sub Import(aUi As Driver, aDialog As Form, aTab As Integer)
        ' Tab 0 holds contractors, 1 products and 2 invoices, and btnImport acts on whichever tab
        ' is selected.
        Driver.Find(Of TabControl)(aDialog, "pageMain").SelectedIndex = aTab
        aUi.Click(aDialog, "btnImport")
    End Sub

    <Fact>
    Public Sub FilesLoadFromDemosBesideTheProgram()
        ' With no folder given, the dialog reads the sample files beside the test runner.
        Using ui As New Driver()
            Dim main As frmMain = ui.LoggedIn("Faktury")
            ui.RunDemo(main, Sub(f)
                                 Assert.Equal({"kontrahenci.xls", "asortymenty.xls", "faktury.xls / pozycje_faktur.xls"},
                                              Driver.Find(Of TabControl)(f, "pageMain").TabPages.Cast(Of TabPage).Select(Function(p) p.Text))
                                 ' The row counts of the three sample sheets: 2 contractors, 3
                                 ' products and 2 invoices.
                                 Assert.Equal({2, 3, 2}, {Grid(f, "grdKontrahenci").RowCount, Grid(f, "grdAsortymenty").RowCount, Grid(f, "grdFaktury").RowCount})
                                 ' The button text follows the selected tab, which on opening is
                                 ' the contractors tab.
                                 Assert.Equal("Importuj kontrahentów", Driver.Find(Of Button)(f, "btnImport").Text)
                             End Sub)
            ui.Close(main)
        End Using
    End Sub

    <Fact>
    Public Sub ChosenFolderMarksMissingAndUnreadableFilesAndIsRemembered()
        ' The folder holds invoices and products but no pozycje_faktur.xls, plus a text file named
        ' kontrahenci.xls that is not a workbook.
        Dim folder As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())).FullName
        IO.File.Copy(IO.Path.Combine(Driver.Demos, "faktury.xls"), IO.Path.Combine(folder, "faktury.xls"))
        IO.File.Copy(IO.Path.Combine(Driver.Demos, "asortymenty.xls"), IO.Path.Combine(folder, "asortymenty.xls"))
        IO.File.WriteAllText(IO.Path.Combine(folder, "kontrahenci.xls"), "to nie jest arkusz")
        Using ui As New Driver()
            Dim main As frmMain = ui.LoggedIn("Faktury")
            ui.RunDemo(main, Sub(f)
                                 ' Registered before the click, so it answers the folder dialog
                                 ' that btnOpenFile opens.
                                 ui.ExpectFolder(folder)
                                 ui.Click(f, "btnOpenFile")
                                 Dim tabs As TabControl = Driver.Find(Of TabControl)(f, "pageMain")
                                 ' The invoice tab needs both files; with pozycje_faktur.xls
                                 ' missing, its title says the files are absent and the tab is
                                 ' disabled.
                                 Assert.Equal("faktury.xls / pozycje_faktur.xls - Brak plików", tabs.TabPages(2).Text)
                                 Assert.False(tabs.TabPages(2).Enabled)
                                 ' A file that exists but cannot be read as a workbook gets a
                                 ' different suffix on its tab than a missing one.
                                 Assert.Equal("kontrahenci.xls - nie mogę otworzyć", tabs.TabPages(0).Text)
                                 ' Tab 0 is still selected and its file cannot be read, so import
                                 ' is disabled.
                                 Assert.False(Driver.Find(Of Button)(f, "btnImport").Enabled)
                                 ' The readable products file still loads all three of its rows,
                                 ' so one bad file does not block the others.
                                 Assert.Equal(3, Grid(f, "grdAsortymenty").RowCount)
                             End Sub)
            ' Choosing a folder stores it as DemoXLSLastPath for the next time the dialog opens.
            Assert.Equal(folder, Registry.CurrentUser.OpenSubKey("Software\Quarebex\EvvoVan").GetValue("DemoXLSLastPath"))
            ui.Close(main)
        End Using
    End Sub

    <Fact>
    Public Sub EnteringAnInvoiceRowShowsItsItemsByVatRate()
        Using ui As New Driver()
            Dim main As frmMain = ui.LoggedIn("Faktury")
            ui.RunDemo(main, Sub(f)
                                 ' The invoices tab shows invoices in one grid and the current
                                 ' invoice's items in grdPozycje.
                                 Driver.Find(Of TabControl)(f, "pageMain").SelectedIndex = 2
                                 Dim invoices As DataGridView = Grid(f, "grdFaktury")
                                 ' Moving the current cell refilters the items grid: the second
                                 ' invoice has one item.
                                 invoices.CurrentCell = invoices.Rows(1).Cells(0)
                                 Assert.Equal(1, Grid(f, "grdPozycje").RowCount)
                                 invoices.CurrentCell = invoices.Rows(0).Cells(0)
                                 ' The first invoice's items come back sorted by VAT rate: T002 at
                                 ' 8% before T001 and U001 at 23%, the same order ExcelReaderTests
                                 ' checks.
                                 Assert.Equal({"T002", "T001", "U001"}, Grid(f, "grdPozycje").Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells("Indeks").Value.ToString()))
                                 ' After a descending sort on Numer, the invoices reverse. Moving
                                 ' to row 1 and back to row 0 changes the current row, so the
                                 ' items grid must follow the sorted row, not the original
                                 ' position.
                                 invoices.Sort(invoices.Columns("Numer"), ComponentModel.ListSortDirection.Descending)
                                 invoices.CurrentCell = invoices.Rows(1).Cells(0)
                                 invoices.CurrentCell = invoices.Rows(0).Cells(0)
                                 Assert.Equal({"2/2016"}, Grid(f, "grdPozycje").Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells("Numer").Value.ToString()))
                             End Sub)
            ui.Close(main)
        End Using
    End Sub

    <Fact>
    Public Sub ContractorsAreWrittenOnceWithTheirLookups()
        Using ui As New Driver()
            Dim main As frmMain = ui.LoggedIn("Faktury")
            ui.RunDemo(main, Sub(f)
                                 ' Importing the contractors twice checks that the second run adds
                                 ' no duplicates.
                                 Import(ui, f, 0)
                                 Import(ui, f, 0)
                             End Sub)
            ' Skip(1) drops the login message, leaving one success message for each run.
            Assert.Equal({"Import kontrahentów wykonany pomyślnie.", "Import kontrahentów wykonany pomyślnie."}, ui.Messages.Skip(1))
            ' BETA gets the second currency and the second payment form through lookups, and a
            ' term of 0.
            Assert.True(Driver.Found("KONTRAHENCI", "Skrot;NIP;X_IWaluta;X_IForma;Termin", "BETA", "727-000-33-44", "2", "2", "0"))
            ' After two imports only two contractors exist, so the second run added none.
            Assert.False(Driver.Found("KONTRAHENCI", "X_I", "3"))
            ui.Close(main)
        End Using
    End Sub

    <Fact>
    Public Sub BadContractorCancelsItsInsertAndStopsTheImport()
        Using ui As New Driver()
            Dim main As frmMain = ui.LoggedIn("Faktury")
            ui.RunDemo(main, Sub(f)
                                 ' The contractor file in data/bad has a row whose currency WALUTY
                                 ' does not hold.
                                 ui.ExpectFolder(IO.Path.Combine(Driver.Data, "bad"))
                                 ui.Click(f, "btnOpenFile")
                                 ' The exception from the failed lookup reaches the test straight
                                 ' from the click, carrying the host's message unchanged.
                                 Dim ex As Exception = Assert.Throws(Of Exception)(Sub() Import(ui, f, 0))
                                 Assert.Equal("Brak wartości 'USD' w polu Nazwa tabeli WALUTY.", ex.Message)
                             End Sub)
            ' The row before the bad one stays written; the bad row's insert is cancelled, and the
            ' row after it is never reached.
            Assert.True(Driver.Found("KONTRAHENCI", "Skrot", "ALFA"))
            Assert.False(Driver.Found("KONTRAHENCI", "Skrot", "ZLY"))
            Assert.False(Driver.Found("KONTRAHENCI", "Skrot", "TRZECI"))
            ui.Close(main)
        End Using
    End Sub

    <Fact>
    Public Sub ProductsAreWrittenOnceWithTheirLookupsAndFirstPrice()
        Using ui As New Driver()
            Dim main As frmMain = ui.LoggedIn("Faktury")
            ui.RunDemo(main, Sub(f)
                                 ' The products are imported twice; only three remain afterwards,
                                 ' and the price from the first run is kept.
                                 Import(ui, f, 1)
                                 Import(ui, f, 1)
                             End Sub)
            Assert.Equal("Import asortymentów wykonany pomyślnie.", ui.Messages.Last())
            ' Expected values are given as text because TableLocate compares the string form of
            ' each value.
            Assert.True(Driver.Found("ASORTYMENTY", "Indeks;Staly;X_IJedn;X_IVat;X_IGrupa;CenaNabyciaB", "T002", "False", "2", "2", "1", "43.2"))
            Assert.False(Driver.Found("ASORTYMENTY", "X_I", "4"))
            ' The gross is the net plus 23% VAT: 200 × 1.23 = 246.
            Assert.True(Driver.Found("CENY ASORTYMENTÓW", "Netto;Brutto", "200", "246"))
            ui.Close(main)
        End Using
    End Sub

    <Fact>
    Public Sub InvoicesAreWrittenAndAStockWarningClearsWz()
        Using ui As New Driver()
            Dim main As frmMain = ui.LoggedIn("Faktury")
            ui.RunDemo(main, Sub(f)
                                 Import(ui, f, 0)
                                 Import(ui, f, 1)
                                 ' A separate API instance sets the stock of T002 to 1 between the
                                 ' product and invoice imports, so the invoice that holds T002
                                 ' triggers the stock warning.
                                 Dim api As New R2Api("TorviliaApi.dll", IntPtr.Zero, 0)
                                 Dim h As Integer = api.OpenTable("ASORTYMENTY", False)
                                 api.TableLocate(h, "Indeks", {"T002"}, False)
                                 api.TableEdit(h)
                                 api.SetTableFieldAsFloat(h, "Stan", 1)
                                 api.TablePost(h)
                                 Import(ui, f, 2)
                             End Sub)
            Assert.Equal("Import faktur wykonany pomyślnie.", ui.Messages.Last())
            ' The first invoice, which contains T002, is stored with Wz False after the stock
            ' warning.
            Assert.True(Driver.Found("FAKTURY", "X_Nr;DataW;Termin;X_INabywca;X_IWaluta;Wz", "1", "2016-11-02", "2016-11-16", "1", "1", "False"))
            ' The item for product 3 is stored with quantity 1 and price 200.
            Assert.True(Driver.Found("POZYCJE FAKTUR", "X_IAsort;Ile;_Cn", "3", "1", "200"))
            Assert.True(Driver.Found("FAKTURY", "X_Nr;Ksg", "2", "Sprzedaż towarów"))
            ' The second invoice is not stored with Wz False, so the warning affects only the
            ' first.
            Assert.False(Driver.Found("FAKTURY", "X_Nr;Wz", "2", "False"))
            Assert.True(Driver.Found("PŁATNOŚCI (faktury)", "Paid", "100"))
            ui.Close(main)
        End Using
    End Sub

End Class
End Namespace
