' Loads invoices, invoice lines and contractors from three spreadsheet files in one folder, shows
' them in grids on two tabs, and writes them through fApi as contractor records or booked
' invoices. On Shown the folder is searched for, and when all three files are found
' btnOpenFile_Click is called with a Nothing sender so they load without a folder dialog.
' fSourceFolder, tblFaktury and tblKontrahenci are shared by the handlers: the load fills them,
' grdFaktury_RowEnter and ImportFaktur re-query the lines file in that folder, and the import
' button runs the import that matches the selected tab index.
Namespace EvvoVan
Public Class KsiegFakturXLS
    ''' <summary>
    ''' The file names are appended straight to fSourceFolder, so that folder must already end with
    ''' a directory separator.
    ''' </summary>
    Const CFakturyFN As String = "faktury.xls"
    Const CPozycjeFN As String = "pozycje_faktur.xls"
    Const CKontrahenciFN As String = "kontrahenci.xls"

    Dim fApi As R2Api
    ''' <summary>
    ''' Both tables stay Nothing until a load succeeds, and the import methods loop over them
    ''' directly.
    ''' </summary>
    Dim tblFaktury, tblKontrahenci As DataTable
    ''' <summary>
    ''' Empty until Shown runs; once a folder is chosen it always ends with a directory separator.
    ''' </summary>
    Dim fSourceFolder As String = ""

    Public Sub New(aApi As R2Api)
        InitializeComponent()
        fApi = aApi
    End Sub

    Private Sub tsFaktury_Resize(sender As Object, e As EventArgs) Handles tsFaktury.Resize
        ' Keeps the invoice grid at half the tab's height each time the tab is resized.
        grdFaktury.Height = CInt(tsFaktury.Height / 2)
    End Sub


    ''' <summary>
    ''' True only when all three files exist in fSourceFolder; used to test each candidate folder in
    ''' the Shown search.
    ''' </summary>
    Private Function AllFileExists() As Boolean
        Return System.IO.File.Exists(fSourceFolder & CFakturyFN) AndAlso
            System.IO.File.Exists(fSourceFolder & CPozycjeFN) AndAlso
             System.IO.File.Exists(fSourceFolder & CKontrahenciFN)
    End Function

    Private Sub KsiegFakturXLS_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        pageMain.SelectedTab = tsKontrahenci
        ' The handler is called directly so the import button's text and enabled state match the
        ' contractor tab at once.
        pageMain_Selected(Nothing, Nothing)
        fSourceFolder = Application.StartupPath

        ' A folder saved by an earlier successful load replaces the startup path; a failed read
        ' keeps the startup path.
        Dim rkey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Quarebex\EvvoVan")
        If (rkey IsNot Nothing) Then
            Try
                fSourceFolder = CStr(rkey.GetValue("DemoXLSLastPath", fSourceFolder))
            Catch
            End Try
            rkey.Close()
        End If

        ' Normalises the ending, so "C:\data" and "C:\data\" both become "C:\data\".
        fSourceFolder = fSourceFolder.TrimEnd(IO.Path.DirectorySeparatorChar) & IO.Path.DirectorySeparatorChar

        ' The search order is the saved or startup folder, then DEMOS\FILES beside the executable,
        ' then DEMOS\FILES one level up; for an executable in C:\App\bin this tries
        ' C:\App\bin\DEMOS\FILES\ and then C:\App\DEMOS\FILES\.
        Dim vOK As Boolean = AllFileExists()
        If Not vOK Then
            fSourceFolder = Application.ExecutablePath
            fSourceFolder = IO.Directory.GetParent(fSourceFolder).FullName
            fSourceFolder = fSourceFolder & IO.Path.DirectorySeparatorChar & "DEMOS" & IO.Path.DirectorySeparatorChar & "FILES" & IO.Path.DirectorySeparatorChar
            vOK = AllFileExists()
            If Not vOK Then
                fSourceFolder = IO.Directory.GetParent(Application.ExecutablePath).FullName
                fSourceFolder = IO.Directory.GetParent(fSourceFolder).FullName
                fSourceFolder = fSourceFolder & IO.Path.DirectorySeparatorChar & "DEMOS" & IO.Path.DirectorySeparatorChar & "FILES" & IO.Path.DirectorySeparatorChar
                vOK = AllFileExists()
            End If
        End If

        ' With no folder found, fSourceFolder is cleared and nothing is loaded until the user
        ' opens a folder with the button.
        If vOK Then
            btnOpenFile_Click(Nothing, Nothing)
        Else
            fSourceFolder = ""
        End If
    End Sub

    Private Sub pageMain_Selected(sender As Object, e As TabControlEventArgs) Handles pageMain.Selected
        ' The button follows the tab's enabled state, which btnOpenFile_Click sets from file
        ' existence; index 0 is contractors and 1 is invoices, the same mapping btnImport_Click
        ' uses.
        btnImport.Enabled = pageMain.SelectedTab.Enabled

        Select Case pageMain.SelectedIndex
            Case 0
                btnImport.Text = "Importuj kontrahentów"
            Case 1
                btnImport.Text = "Księguj faktury"
        End Select
    End Sub


    Private Sub grdFaktury_RowEnter(sender As Object, e As DataGridViewCellEventArgs) Handles grdFaktury.RowEnter
        ' The number is read from the grid's own row, which follows the grid's sort order.
        Dim plNrDowod As String = grdFaktury.Rows(e.RowIndex).Cells("Numer").Value.ToString

        ' Single quotes in the number are doubled so that a value like O'B stays inside the
        ' literal; the lines file is read again on every row change.
        Dim query As String = "select * from [Arkusz 1$] where [numer]='" & plNrDowod.Replace("'", "''") & "' order by [vat%]"
        Dim dtPozycje As DataTable = (New ExcelReader(fSourceFolder & CPozycjeFN)).GetDataTable(query)

        grdPozycje.DataSource = dtPozycje
        grdPozycje.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCellsExceptHeader)

    End Sub

    Private Sub btnOpenFile_Click(sender As Object, e As EventArgs) Handles btnOpenFile.Click
        ' wsOK is true only for the call from Shown with all files present, so a real button click
        ' always shows the dialog; cancelling it keeps and reloads the previous folder.
        Dim wsOK As Boolean = sender Is Nothing AndAlso
            IO.File.Exists(fSourceFolder & CFakturyFN) AndAlso
            IO.File.Exists(fSourceFolder & CPozycjeFN) AndAlso
             IO.File.Exists(fSourceFolder & CKontrahenciFN)
        If Not wsOK Then
            Dim dial As New System.Windows.Forms.FolderBrowserDialog
            If dial.ShowDialog() = Windows.Forms.DialogResult.OK Then
                fSourceFolder = dial.SelectedPath
            End If
        End If
        ' The dialog's SelectedPath gets the same trailing-separator normalisation as in Shown.
        fSourceFolder = fSourceFolder.TrimEnd(IO.Path.DirectorySeparatorChar) & IO.Path.DirectorySeparatorChar

        tsFaktury.Text = CFakturyFN & " / " & CPozycjeFN
        tsKontrahenci.Text = CKontrahenciFN

        ' The invoice tab needs both the invoice file and the lines file, while the contractor tab
        ' needs only its own file.
        tsFaktury.Enabled = IO.File.Exists(fSourceFolder & CFakturyFN) AndAlso IO.File.Exists(fSourceFolder & CPozycjeFN)
        tsKontrahenci.Enabled = IO.File.Exists(fSourceFolder & CKontrahenciFN)
        If Not tsFaktury.Enabled Then tsFaktury.Text = tsFaktury.Text & " - Brak plików"
        If Not tsKontrahenci.Enabled Then tsKontrahenci.Text = tsKontrahenci.Text & " - Brak plików"

        If tsFaktury.Enabled Then
            Try
                ' The sheet named "Arkusz 1" is read as a whole, and its column names are used as
                ' keys in the import methods.
                tblFaktury = (New ExcelReader(fSourceFolder & CFakturyFN)).GetDataTable("select * from [Arkusz 1$]")

                grdFaktury.DataSource = tblFaktury
                grdFaktury.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCellsExceptHeader)

            Catch
                ' A read failure marks the tab title and disables the tab, so the table left from
                ' an earlier folder cannot be booked.
                tsFaktury.Text = tsFaktury.Text & " - nie mogę otworzyć"
                tsFaktury.Enabled = False
            End Try
        End If

        If tsKontrahenci.Enabled Then
            Try
                tblKontrahenci = (New ExcelReader(fSourceFolder & CKontrahenciFN)).GetDataTable("select * from [Arkusz 1$]")

                grdKontrahenci.DataSource = tblKontrahenci
                grdKontrahenci.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCellsExceptHeader)
            Catch
                ' As with invoices, a read failure disables the contractor tab so it cannot be
                ' imported.
                tsKontrahenci.Text = tsKontrahenci.Text & " - nie mogę otworzyć"
                tsKontrahenci.Enabled = False
            End Try
        End If
        ' Each load ends on the contractor tab with the button state refreshed.
        pageMain.SelectedTab = tsKontrahenci
        pageMain_Selected(Nothing, Nothing)

        ' Saves the folder only when at least one file was loaded. It is stored without the
        ' trailing separator, which the Shown handler adds back. Registry errors are ignored.
        If tsFaktury.Enabled OrElse tsKontrahenci.Enabled Then
            Try
                Dim rkey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser
                rkey = rkey.CreateSubKey("Software\Quarebex")
                If rkey IsNot Nothing Then
                    rkey = rkey.CreateSubKey("EvvoVan")
                    If rkey IsNot Nothing Then
                        rkey.SetValue("DemoXLSLastPath", fSourceFolder.TrimEnd(IO.Path.DirectorySeparatorChar))
                        rkey.Close()
                    End If
                End If
            Catch ex As Exception
            End Try
        End If
    End Sub

    Private Sub btnImport_Click(sender As Object, e As EventArgs) Handles btnImport.Click
        Select Case pageMain.SelectedIndex
            Case 0
                ImportKontrahentow()
            Case 1
                ImportFaktur()
        End Select
    End Sub


    ''' <summary>
    ''' Inserts only the rows whose Skrot and NIP pair is not found by TableLocate, so running the
    ''' import again adds no duplicates. Currency and payment form are set as lookups into their own
    ''' tables by name. A bad cell makes CBool or CInt throw; that row is cancelled and the
    ''' exception rethrown, which stops the loop while rows posted earlier stay.
    ''' </summary>
    Private Sub ImportKontrahentow()
        Dim vHndKontrahenci As Integer = fApi.OpenTable("KONTRAHENCI", False)
        Dim vHndWaluty As Integer = fApi.OpenTable("WALUTY", False)
        Dim vHndFormyPlatnosci As Integer = fApi.OpenTable("FORMY PŁATNOŚCI", False)
        ' Counts the rows actually posted, so the requery below runs only when something was
        ' added.
        Dim vKoleinoImportu As Integer = 0
        Try
            Dim vFound As Boolean
            Dim plNr As Integer
            For plNr = 0 To tblKontrahenci.Rows.Count - 1
                vFound = fApi.TableLocate(vHndKontrahenci, "Skrot;Nip",
                                           New Object() {tblKontrahenci.Rows(plNr)("Skrot").ToString,
                                                         tblKontrahenci.Rows(plNr)("NIP").ToString},
                                           False)
                If Not vFound Then
                    fApi.TableInsert(vHndKontrahenci)
                    Try
                        fApi.SetTableFieldAsString(vHndKontrahenci, "Skrot", tblKontrahenci.Rows(plNr)("Skrot").ToString)
                        fApi.SetTableFieldAsString(vHndKontrahenci, "NIP", tblKontrahenci.Rows(plNr)("NIP").ToString)
                        fApi.SetTableFieldAsBoolean(vHndKontrahenci, "Odbiorca", CBool(tblKontrahenci.Rows(plNr)("Odbiorca")))
                        fApi.SetTableFieldAsBoolean(vHndKontrahenci, "Dostawca", CBool(tblKontrahenci.Rows(plNr)("Dostawca")))
                        fApi.SetTableFieldAsBoolean(vHndKontrahenci, "Inny", CBool(tblKontrahenci.Rows(plNr)("Inny")))
                        fApi.SetTableFieldAsBoolean(vHndKontrahenci, "Global", CBool(tblKontrahenci.Rows(plNr)("Globalny")))

                        ' Resolves the contractor's currency by matching the cell text against
                        ' Nazwa in the currency table opened above.
                        fApi.SetTableLookupField(vHndKontrahenci, "X_IWaluta", vHndWaluty, "Nazwa", tblKontrahenci.Rows(plNr)("Waluta").ToString)
                        fApi.SetTableFieldAsString(vHndKontrahenci, "Nazwa", tblKontrahenci.Rows(plNr)("Nazwa").ToString)
                        fApi.SetTableFieldAsString(vHndKontrahenci, "Ulica", tblKontrahenci.Rows(plNr)("Ulica").ToString)
                        fApi.SetTableFieldAsString(vHndKontrahenci, "Nr_domu", tblKontrahenci.Rows(plNr)("Nr domu").ToString)
                        fApi.SetTableFieldAsString(vHndKontrahenci, "Nr_lokalu", tblKontrahenci.Rows(plNr)("Nr lokalu").ToString)
                        fApi.SetTableFieldAsString(vHndKontrahenci, "Miejscowosc", tblKontrahenci.Rows(plNr)("Miejscowość").ToString)
                        fApi.SetTableFieldAsString(vHndKontrahenci, "KodPocztowy", tblKontrahenci.Rows(plNr)("Kod poczt#").ToString)
                        fApi.SetTableFieldAsString(vHndKontrahenci, "Poczta", tblKontrahenci.Rows(plNr)("Poczta").ToString)
                        fApi.SetTableFieldAsString(vHndKontrahenci, "Wojewodztwo", tblKontrahenci.Rows(plNr)("Województwo").ToString)
                        fApi.SetTableLookupField(vHndKontrahenci, "X_IForma", vHndFormyPlatnosci, "Forma", tblKontrahenci.Rows(plNr)("Forma płatności").ToString)
                        ' CInt throws on an empty or non-numeric cell, which cancels this row and
                        ' ends the import.
                        fApi.SetTableFieldAsInteger(vHndKontrahenci, "Termin", CInt(tblKontrahenci.Rows(plNr)("Termin płatności (dni)")))

                        fApi.SetTableFieldAsString(vHndKontrahenci, "Tel1", tblKontrahenci.Rows(plNr)("Tel1").ToString)
                        fApi.SetTableFieldAsString(vHndKontrahenci, "Tel2", tblKontrahenci.Rows(plNr)("Tel2").ToString)
                        fApi.SetTableFieldAsString(vHndKontrahenci, "Tel3", tblKontrahenci.Rows(plNr)("Tel3").ToString)
                        fApi.SetTableFieldAsString(vHndKontrahenci, "Tel4", tblKontrahenci.Rows(plNr)("Tel4").ToString)
                        fApi.SetTableFieldAsString(vHndKontrahenci, "E_mail", tblKontrahenci.Rows(plNr)("E-mail").ToString)
                        fApi.SetTableFieldAsString(vHndKontrahenci, "Www", tblKontrahenci.Rows(plNr)("Www").ToString)

                        fApi.TablePost(vHndKontrahenci)
                        vKoleinoImportu += 1
                    Catch ex As Exception
                        fApi.TableCancel(vHndKontrahenci)
                        Throw
                    End Try
                End If
            Next
            If vKoleinoImportu > 0 Then
                fApi.kontrRequeryAddTables()
            End If

            ' Reached only when no row failed; otherwise the exception leaves after Finally has
            ' closed the handles.
            MessageBox.Show("Import kontrahentów wykonany pomyślnie.", "Informacja", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Finally
            ' Handles are closed in the reverse of their opening order.
            fApi.TableClose(vHndFormyPlatnosci)
            fApi.TableClose(vHndWaluty)
            fApi.TableClose(vHndKontrahenci)
        End Try

    End Sub


    ''' <summary>
    ''' Writes one line of the book entry that holds the net total for one VAT rate; a failure
    ''' cancels the insert and rethrows, so ImportFaktur's handler also cancels the entry header.
    ''' </summary>
    Private Sub InsertPozycje(aPozycjeHandle As Integer, aLastVatProc As String, aSumaNetto As Double)
        Try
            fApi.TableInsert(aPozycjeHandle)
            fApi.SetTableFieldAsString(aPozycjeHandle, "Vat_proc", aLastVatProc)
            fApi.SetTableFieldAsFloat(aPozycjeHandle, "Netto", aSumaNetto)
            fApi.TablePost(aPozycjeHandle)
        Catch ex As Exception
            fApi.TableCancel(aPozycjeHandle)
            Throw
        End Try
    End Sub

    Private Sub ImportFaktur()
        fApi.ApiSetDates(Nothing, Nothing, 2016, 11)
        Dim vHndKsiega As Integer = fApi.OpenTableEx("KSIĘGA", False, "(A.X_I<0)", "")
        Dim vHndRejestrKsiegowy As Integer = fApi.OpenTable("REJESTRY KSIĘGOWE", False)
        Dim vHndKontrahenci As Integer = fApi.OpenTable("KONTRAHENCI", False)
        Dim vHndWaluty As Integer = fApi.OpenTable("WALUTY", False)
        Dim vHndKsiegaPozycje As Integer = fApi.OpenTable("KSIĘGA - POZYCJE", False)
        Dim vHndPlatnosci As Integer = fApi.OpenTable("PŁATNOŚCI (księga)", False)
        Dim vPelnaKsiegowosc As Boolean = fApi.PelnaKsiegowosc()

        Try
            Dim plNrDowod As String
            Dim dtPozycje As DataTable

            Dim vFirstPozDesc As String
            Dim plNr, plPoz As Integer
            Dim vLastVatProc As String
            Dim vSumaNetto As Double
            Dim vDoZaplaty As Double

            ' For each invoice: query its lines, insert and fill the header, insert the lines
            ' grouped by VAT rate, post the header, and then record any payment.
            For plNr = 0 To tblFaktury.Rows.Count - 1
                plNrDowod = tblFaktury.Rows(plNr)("Numer").ToString

                ' The variable is reused to hold the query text; the invoice number is read from
                ' the row again further down.
                plNrDowod = "select * from [Arkusz 1$] where [numer]='" & plNrDowod.Replace("'", "''") & "' order by [vat%]"
                dtPozycje = (New ExcelReader(fSourceFolder & CPozycjeFN)).GetDataTable(plNrDowod)
                ' The first line's name becomes the entry description, left empty for an invoice
                ' with no lines. A carriage return and "i inne ..." are added when it has more.
                vFirstPozDesc = If(dtPozycje.Rows.Count > 0, dtPozycje.Rows(0)("Nazwa").ToString, "")
                If dtPozycje.Rows.Count > 1 Then vFirstPozDesc = vFirstPozDesc & vbCr & "i inne ..."

                fApi.TableInsert(vHndKsiega)
                Try

                    ' CStr throws on an empty cell, which cancels this entry and stops the import.
                    fApi.SetTableFieldAsString(vHndKsiega, "Rodzaj", CStr(tblFaktury.Rows(plNr)("Księgowany jako")))
                    If vPelnaKsiegowosc Then fApi.SetTableLookupField(vHndKsiega, "X_IRejestr", vHndRejestrKsiegowy, "Nazwa", "Sprzedaż")
                    fApi.SetTableFieldAsString(vHndKsiega, "Nr_dowodu", tblFaktury.Rows(plNr)("Numer").ToString)
                    fApi.SetTableLookupField(vHndKsiega, "X_IKontrah", vHndKontrahenci, "Skrot", tblFaktury.Rows(plNr)("Nabywca").ToString)
                    fApi.SetTableFieldAsDate(vHndKsiega, "Data_wystawienia", CDate(tblFaktury.Rows(plNr)("Data wyst#")))
                    fApi.SetTableLookupField(vHndKsiega, "X_IWaluta", vHndWaluty, "Nazwa", tblFaktury.Rows(plNr)("Waluta").ToString)

                    fApi.SetTableFieldAsString(vHndKsiega, "Zdarzenie2", vFirstPozDesc)

                    vLastVatProc = ""
                    vSumaNetto = 0
                    For plPoz = 0 To dtPozycje.Rows.Count - 1
                        If dtPozycje.Rows(plPoz)("Vat%").ToString <> vLastVatProc Then
                            If vSumaNetto > 0 Then
                                InsertPozycje(vHndKsiegaPozycje, vLastVatProc, vSumaNetto)
                            End If
                            vLastVatProc = dtPozycje.Rows(plPoz)("Vat%").ToString
                            vSumaNetto = CDbl(dtPozycje.Rows(plPoz)("W#netto"))
                        Else
                            vSumaNetto += dtPozycje.Rows(plPoz)("W#netto")
                        End If
                    Next
                    ' Flushes the last rate group, which the loop leaves pending.
                    If vSumaNetto > 0 Then
                        InsertPozycje(vHndKsiegaPozycje, vLastVatProc, vSumaNetto)
                    End If

                    ' The header is posted only after all of its lines have been inserted.
                    fApi.TablePost(vHndKsiega)

                    Try
                        ' Brutto minus the amount still due gives the amount already paid, so
                        ' Brutto 123 and Do zapłaty 23 give 100 written to Paid; a cell that
                        ' cannot be converted gives 0, and no payment is written.
                        vDoZaplaty = CDbl(tblFaktury.Rows(plNr)("Brutto")) - CDbl(tblFaktury.Rows(plNr)("Do zapłaty"))
                    Catch
                        vDoZaplaty = 0
                    End Try

                    If vDoZaplaty <> 0 Then
                        ' Moves to the first record of the payments table and edits its Paid
                        ' field.
                        fApi.TableFirst(vHndPlatnosci)
                        fApi.TableEdit(vHndPlatnosci)
                        Try
                            fApi.SetTableFieldAsFloat(vHndPlatnosci, "Paid", vDoZaplaty)
                            fApi.TablePost(vHndPlatnosci)
                        Catch ex As Exception
                            fApi.TableCancel(vHndPlatnosci)
                            Throw
                        End Try
                    End If

                Catch ex As Exception
                    ' Only the current entry is cancelled; entries posted for earlier invoices
                    ' stay, and the exception ends the loop.
                    fApi.TableCancel(vHndKsiega)
                    Throw
                End Try
            Next

            MessageBox.Show("Księgowanie faktur wykonane pomyślnie.", "Informacja", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Finally
            ' Closes all six handles in the reverse of their opening order, whether the import
            ' succeeded or not.
            fApi.TableClose(vHndPlatnosci)
            fApi.TableClose(vHndKsiegaPozycje)
            fApi.TableClose(vHndWaluty)
            fApi.TableClose(vHndKontrahenci)
            fApi.TableClose(vHndRejestrKsiegowy)
            fApi.TableClose(vHndKsiega)
        End Try
    End Sub

End Class
End Namespace
