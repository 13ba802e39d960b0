Namespace EvvoVan
Public Class KsiegTests

    <Fact>
    Public Sub ThreeFilesLoadAndContractorsAreImported()
        ' With no folder, Driver clears the remembered path, so the dialog reads the sample files
        ' from DEMOS/FILES beside the test runner.
        Using ui As New Driver()
            Dim main As frmMain = ui.LoggedIn("FK")
            ' The FK demo opens KsiegFakturXLS with two tabs. The second tab pairs the invoice
            ' file with the item file, and its grid shows the two sample invoices.
            ui.RunDemo(main, Sub(f)
                                 Assert.IsType(Of KsiegFakturXLS)(f)
                                 Assert.Equal({"kontrahenci.xls", "faktury.xls / pozycje_faktur.xls"},
                                              Driver.Find(Of TabControl)(f, "pageMain").TabPages.Cast(Of TabPage).Select(Function(p) p.Text))
                                 Assert.Equal(2, Driver.Find(Of DataGridView)(f, "grdFaktury").RowCount)
                                 ' btnImport acts on the selected tab, here the first, so this
                                 ' click imports contractors.
                                 ui.Click(f, "btnImport")
                             End Sub)
            Assert.Equal("Import kontrahentów wykonany pomyślnie.", ui.Messages.Last())
            ' The new folder has no copy of faktury.xls; a plain text file is written under that
            ' name so that the invoice tab cannot read it.
            Dim unreadable As String = Folder("kontrahenci.xls", "pozycje_faktur.xls")
            IO.File.WriteAllText(IO.Path.Combine(unreadable, "faktury.xls"), "to nie jest arkusz")
            ui.RunDemo(main, Sub(f)
                                 ' Registered before the click, so the folder dialog that
                                 ' btnOpenFile opens is answered with the new folder.
                                 ui.ExpectFolder(unreadable)
                                 ui.Click(f, "btnOpenFile")
                                 Driver.Find(Of TabControl)(f, "pageMain").SelectedIndex = 1
                                 ' With its invoice file unreadable, the second tab's import
                                 ' button stays disabled.
                                 Assert.False(Driver.Find(Of Button)(f, "btnImport").Enabled)
                             End Sub)
            ' The contractor imported in the first dialog is still in the session after the second
            ' dialog, read straight through the API.
            Assert.True(Driver.Found("KONTRAHENCI", "Skrot;NIP;X_IWaluta", "ALFA", "526-000-11-22", "1"))
            ui.Close(main)
        End Using
    End Sub

    ''' <summary>A new folder with these sample files; pozycje_faktur.xls comes from data/zero.</summary>
    Private Shared Function Folder(ParamArray aFiles As String()) As String
        ' A random folder name under the temp folder keeps tests apart; nothing here deletes it
        ' afterwards.
        Dim path As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())).FullName
        For Each name As String In aFiles
            ' pozycje_faktur.xls is copied from data/zero and every other file from the demo
            ' folder.
            IO.File.Copy(IO.Path.Combine(If(name = "pozycje_faktur.xls", IO.Path.Combine(Driver.Data, "zero"), Driver.Demos), name), IO.Path.Combine(path, name))
        Next
        Return path
    End Function

    ''' <summary>Imports the contractors of the dialog's folder, then books its invoices.</summary>
    Private Shared Sub Book(aUi As Driver, aMain As frmMain)
        ' The first click imports contractors from tab 0. The second click, after switching to tab
        ' 1, books the invoices, following the tab order.
        aUi.RunDemo(aMain, Sub(f)
                               aUi.Click(f, "btnImport")
                               Driver.Find(Of TabControl)(f, "pageMain").SelectedIndex = 1
                               aUi.Click(f, "btnImport")
                           End Sub)
        Assert.Equal("Księgowanie faktur wykonane pomyślnie.", aUi.Messages.Last())
    End Sub

    <Fact>
    Public Sub InvoicesAreBookedWithOnePositionPerVatRate()
        Using ui As New Driver()
            Dim main As frmMain = ui.LoggedIn("FK")
            Book(ui, main)
            ' The first invoice has more than one item, so Zdarzenie2 holds its first item's name,
            ' then a carriage return and 'i inne ...'. The second invoice has one item and holds
            ' only that name.
            Assert.True(Driver.Found("KSIĘGA", "Nr_dowodu;Rodzaj;X_IRejestr;X_IKontrah;Data_wystawienia;Zdarzenie2",
                                     "1/2016", "Sprzedaż towarów", "1", "1", "2016-11-02", "Towar B" & vbCr & "i inne ..."))
            Assert.True(Driver.Found("KSIĘGA", "Nr_dowodu;Zdarzenie2", "2/2016", "Towar B"))
            ' One position per VAT rate: the first invoice gives 8% net 150 and 23% net 400, the
            ' second gives 8% net 50, and no fourth position exists.
            Assert.True(Driver.Found("KSIĘGA - POZYCJE", "X_I;Vat_proc;Netto", "1", "8", "150"))
            Assert.True(Driver.Found("KSIĘGA - POZYCJE", "X_I;Vat_proc;Netto", "2", "23", "400"))
            Assert.True(Driver.Found("KSIĘGA - POZYCJE", "X_I;Vat_proc;Netto", "3", "8", "50"))
            Assert.False(Driver.Found("KSIĘGA - POZYCJE", "X_I", "4"))
            Assert.True(Driver.Found("PŁATNOŚCI (księga)", "Paid", "100"))
            ui.Close(main)
        End Using
    End Sub

    <Fact>
    Public Sub RunSummingToZeroAddsNoPosition()
        ' The remembered folder is data/zero, which the dialog opens instead of the demo folder.
        Using ui As New Driver(IO.Path.Combine(Driver.Data, "zero"))
            Dim main As frmMain = ui.LoggedIn("FK")
            Book(ui, main)
            ' Only a 23% position with net 50 is written. The rate whose items sum to zero adds
            ' none, so there is no position 2, and nothing is paid.
            Assert.True(Driver.Found("KSIĘGA - POZYCJE", "X_I;Vat_proc;Netto", "1", "23", "50"))
            Assert.False(Driver.Found("KSIĘGA - POZYCJE", "X_I", "2"))
            Assert.True(Driver.Found("PŁATNOŚCI (księga)", "Paid", "0"))
            ui.Close(main)
        End Using
    End Sub

    <Fact>
    Public Sub InvoiceWithNoLinesIsBookedWithoutPositions()
        ' The demo contractors and invoices are combined with the zero-folder item file; the
        ' asserts expect no positions at all and an empty Zdarzenie2 for the second invoice.
        Using ui As New Driver(Folder("kontrahenci.xls", "faktury.xls", "pozycje_faktur.xls"))
            Dim main As frmMain = ui.LoggedIn("FK")
            Book(ui, main)
            Assert.True(Driver.Found("KSIĘGA", "Nr_dowodu;Zdarzenie2", "2/2016", ""))
            Assert.False(Driver.Found("KSIĘGA - POZYCJE", "X_I", "1"))
            ui.Close(main)
        End Using
    End Sub

End Class
End Namespace
