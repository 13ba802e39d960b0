' Loads four workbooks (faktury.xls, pozycje_faktur.xls, kontrahenci.xls, asortymenty.xls) from
' one folder into grids and copies their rows into tables reached through R2Api. When the form is
' shown, it searches for a folder holding all four files and, if one is found, loads them through
' btnOpenFile_Click without asking. Loading fills one DataTable and grid per tab and disables any
' tab whose file is missing or unreadable. The selected tab sets the import button's caption and
' decides which import routine runs. Invoice items are not kept in memory: they are queried from
' the items workbook per invoice, both for display and for import.
Imports Microsoft.Win32

Namespace EvvoVan
Public Class ImportFakturXLS

    ''' <summary>
    ''' Each name is appended straight to fSourceFolder, so the folder must end with a separator.
    ''' The startup search accepts a folder only if all four files exist in it.
    ''' </summary>
    Private Const CFakturyFN As String = "faktury.xls"
    Private Const CPozycjeFN As String = "pozycje_faktur.xls"
    Private Const CKontrahenciFN As String = "kontrahenci.xls"
    Private Const CAsortymentyFN As String = "asortymenty.xls"

    ''' <summary>
    ''' Handle-based table API used by every import routine. Each table is opened to get an integer
    ''' handle, and that handle must be closed afterwards.
    ''' </summary>
    Private fApi As R2Api

    ''' <summary>
    ''' Filled by btnOpenFile_Click and read by the import routines. They stay Nothing until their
    ''' tab first loads without error.
    ''' </summary>
    Private tblFaktury As DataTable
    Private tblKontrahenci As DataTable
    Private tblAsortymenty As DataTable

    ''' <summary>
    ''' Either empty or a path ending with exactly one directory separator. Every path in this class
    ''' is built by concatenating a constant file name to it.
    ''' </summary>
    Private fSourceFolder As String = ""

    Public Sub New(ByVal aApi As R2Api)

        ' Ta wywołanie jest wymagane przez projektanta.
        InitializeComponent()

        ' Dodaj wszelkie inicjowania po wywołaniu funkcji InitializeComponent().
        fApi = aApi
    End Sub

    ''' <summary>
    ''' Used only by the startup search. btnOpenFile_Click checks the files per tab so that a folder
    ''' with only some of them still loads.
    ''' </summary>
    Private Function AllFileExists() As Boolean
        AllFileExists = System.IO.File.Exists(fSourceFolder & CFakturyFN) AndAlso _
            System.IO.File.Exists(fSourceFolder & CPozycjeFN) AndAlso _
            System.IO.File.Exists(fSourceFolder & CKontrahenciFN) AndAlso _
            System.IO.File.Exists(fSourceFolder & CAsortymentyFN)
    End Function

    Private Sub ImportFakturXLS_Shown(sender As Object, e As EventArgs) Handles Me.Shown

        pageMain.SelectedTab = tsKontrahenci
        ' Calling the handler directly keeps the button in step even when tsKontrahenci was
        ' already selected, since then no Selected event is raised.
        pageMain_Selected(Nothing, Nothing)

        fSourceFolder = System.Windows.Forms.Application.StartupPath
        Dim regKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Quarebex\EvvoVan")
        If regKey IsNot Nothing Then
            Try
                ' GetValue falls back to the startup path if the value is absent. A failed read
                ' also leaves the startup path in place.
                fSourceFolder = CStr(regKey.GetValue("DemoXLSLastPath", fSourceFolder))
            Catch
            End Try
            regKey.Close()
        End If
        ' Normalises to one trailing separator. For example, "C:\data\\" becomes "C:\data\".
        fSourceFolder = fSourceFolder.TrimEnd(IO.Path.DirectorySeparatorChar) & IO.Path.DirectorySeparatorChar

        If Not AllFileExists() Then
            ' Sprawdzanie czy to deweloper - katalog svn ...\EvvoVan\bin
            fSourceFolder = System.Windows.Forms.Application.ExecutablePath
            fSourceFolder = IO.Directory.GetParent(fSourceFolder).FullName
            fSourceFolder = fSourceFolder & IO.Path.DirectorySeparatorChar & "DEMOS" & IO.Path.DirectorySeparatorChar & _
                "FILES" & IO.Path.DirectorySeparatorChar
            If Not AllFileExists() Then
                ' Third candidate: one folder above the executable's folder, plus DEMOS\FILES.
                fSourceFolder = IO.Directory.GetParent(System.Windows.Forms.Application.ExecutablePath).FullName
                fSourceFolder = IO.Directory.GetParent(fSourceFolder).FullName
                fSourceFolder = fSourceFolder & IO.Path.DirectorySeparatorChar & "DEMOS" & IO.Path.DirectorySeparatorChar & _
                    "FILES" & IO.Path.DirectorySeparatorChar
            End If
        End If

        If AllFileExists() Then
            ' Passing Nothing as sender tells btnOpenFile_Click to use fSourceFolder without
            ' showing the folder dialog.
            btnOpenFile_Click(Nothing, Nothing)
        Else
            ' With no folder found, the tabs keep their designer state until the user picks a
            ' folder with the open button.
            fSourceFolder = ""
        End If

    End Sub

    Private Sub pageMain_Selected(sender As Object, e As TabControlEventArgs) Handles pageMain.Selected
        ' The tab's Enabled flag is set by btnOpenFile_Click from file presence and load success,
        ' so the button can only run an import on a loaded table.
        btnImport.Enabled = pageMain.SelectedTab.Enabled

        ' These indexes must stay in step with the Select Case in btnImport_Click, which picks the
        ' routine by the same index.
        Select Case pageMain.SelectedIndex
            Case 0
                btnImport.Text = "Importuj kontrahentów"
            Case 1
                btnImport.Text = "Importuj asortymenty"
            Case 2
                btnImport.Text = "Importuj faktury"
        End Select

    End Sub

    Private Sub tsFaktury_Resize(sender As Object, e As EventArgs) Handles tsFaktury.Resize
        ' Gives the invoice grid half the tab's height. CInt rounds half to even, so a height of
        ' 401 gives 200.
        grdFaktury.Height = CInt(tsFaktury.Height / 2)
    End Sub

    ''' <summary>
    ''' The items are reloaded from the workbook every time a row is entered. The number is read
    ''' from the grid's own row, which follows the grid's sort order.
    ''' </summary>
    Private Sub grdFaktury_RowEnter(sender As Object, e As DataGridViewCellEventArgs) Handles grdFaktury.RowEnter
        Dim fnr As String = grdFaktury.Rows(e.RowIndex).Cells("Numer").Value.ToString
        Dim sql As String
        ' Quotes are doubled so a number such as A'1 becomes 'A''1' inside the literal. Items come
        ' back ordered by the vat% column.
        sql = "select * from [Arkusz 1$] where [numer]='" & fnr.Replace("'", "''") & "' order by [vat%]"
        ' A new reader opens the items workbook on every row change; nothing is cached between
        ' rows.
        grdPozycje.DataSource = (New ExcelReader(fSourceFolder & CPozycjeFN)).GetDataTable(sql)
        grdPozycje.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCellsExceptHeader)
    End Sub

    Private Sub btnOpenFile_Click(sender As Object, e As EventArgs) Handles btnOpenFile.Click

        ' A real click always has a sender, so it always shows the dialog. Only the programmatic
        ' call from Shown with all four files present skips it.
        Dim allFilesFound As Boolean = (sender Is Nothing) AndAlso System.IO.File.Exists(fSourceFolder & CFakturyFN) AndAlso _
            System.IO.File.Exists(fSourceFolder & CPozycjeFN) AndAlso _
            System.IO.File.Exists(fSourceFolder & CKontrahenciFN) AndAlso _
            System.IO.File.Exists(fSourceFolder & CAsortymentyFN)
        If Not allFilesFound Then
            Dim oDialog = New FolderBrowserDialog
            ' If the dialog is cancelled, the previous folder is kept and reloaded.
            If oDialog.ShowDialog() = DialogResult.OK Then
                fSourceFolder = oDialog.SelectedPath
            End If
        End If
        ' An empty folder becomes a single separator here, so the files are then looked up in the
        ' root of the current drive.
        fSourceFolder = fSourceFolder.TrimEnd(IO.Path.DirectorySeparatorChar) & IO.Path.DirectorySeparatorChar
        tsFaktury.Text = CFakturyFN & " / " & CPozycjeFN
        tsKontrahenci.Text = CKontrahenciFN
        tsAsortymenty.Text = CAsortymentyFN

        ' The invoice tab needs both workbooks, because RowEnter and ImportFaktur read items from
        ' pozycje_faktur.xls on demand.
        tsFaktury.Enabled = System.IO.File.Exists(fSourceFolder & CFakturyFN) AndAlso _
            System.IO.File.Exists(fSourceFolder & CPozycjeFN)
        tsKontrahenci.Enabled = System.IO.File.Exists(fSourceFolder & CKontrahenciFN)
        tsAsortymenty.Enabled = System.IO.File.Exists(fSourceFolder & CAsortymentyFN)
        If (Not tsFaktury.Enabled) Then tsFaktury.Text &= " - Brak plików"
        If (Not tsKontrahenci.Enabled) Then tsKontrahenci.Text &= " - Brak plików"
        If (Not tsAsortymenty.Enabled) Then tsAsortymenty.Text &= " - Brak plików"

        If tsFaktury.Enabled Then
            ' If loading fails, the caption is marked and the tab disabled, so the table left from
            ' an earlier folder cannot be imported.
            Try
                tblFaktury = (New ExcelReader(fSourceFolder & CFakturyFN)).GetDataTable("select * from [Arkusz 1$]")
                grdFaktury.DataSource = tblFaktury
                grdFaktury.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCellsExceptHeader)
            Catch
                tsFaktury.Text &= " - nie mogę otworzyć"
                tsFaktury.Enabled = False
            End Try
        End If

        If tsKontrahenci.Enabled Then
            Try
                tblKontrahenci = (New ExcelReader(fSourceFolder & CKontrahenciFN)).GetDataTable("select * from [Arkusz 1$]")
                grdKontrahenci.DataSource = tblKontrahenci
                grdKontrahenci.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCellsExceptHeader)
            Catch
                tsKontrahenci.Text &= " - nie mogę otworzyć"
                tsKontrahenci.Enabled = False
            End Try
        End If

        If tsAsortymenty.Enabled Then
            Try
                tblAsortymenty = (New ExcelReader(fSourceFolder & CAsortymentyFN)).GetDataTable("select * from [Arkusz 1$]")
                grdAsortymenty.DataSource = tblAsortymenty
                grdAsortymenty.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCellsExceptHeader)
            Catch
                tsAsortymenty.Text &= " - nie mogę otworzyć"
                tsAsortymenty.Enabled = False
            End Try
        End If

        ' Always returns to the contractors tab after a reload, and refreshes the button directly
        ' for the same reason as in Shown.
        pageMain.SelectedTab = tsKontrahenci
        pageMain_Selected(Nothing, Nothing)

        ' The folder is remembered only when at least one tab loaded its file. It is stored without
        ' the trailing separator, which Shown adds back. Registry errors are ignored.
        If tsFaktury.Enabled OrElse tsKontrahenci.Enabled OrElse tsAsortymenty.Enabled Then
            Try
                Dim regKey As RegistryKey = Registry.CurrentUser
                regKey = regKey.CreateSubKey("Software\Quarebex")
                If regKey IsNot Nothing Then
                    regKey = regKey.CreateSubKey("EvvoVan")
                    If regKey IsNot Nothing Then
                        ' CreateSubKey opens the key if it exists and creates it otherwise, so the
                        ' first save and later saves take the same path.
                        regKey.SetValue("DemoXLSLastPath", fSourceFolder.TrimEnd(IO.Path.DirectorySeparatorChar))
                        regKey.Close()
                    End If
                End If
            Catch ex As Exception
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Any exception from an import routine passes out of this handler after the routine's Finally
    ''' has closed its handles. Rows posted before the failure stay posted.
    ''' </summary>
    Private Sub btnImport_Click(sender As Object, e As EventArgs) Handles btnImport.Click
        Select Case pageMain.SelectedIndex
            Case 0
                Me.ImportKontrahentow()
            Case 1
                Me.ImportAsortymentow()
            Case 2
                Me.ImportFaktur()
        End Select
    End Sub

    Private Sub ImportKontrahentow()
        ' WALUTY and FORMY PŁATNOŚCI are opened only to resolve the lookup fields set below.
        Dim hKon As Integer = fApi.OpenTable("KONTRAHENCI", False)
        Dim hWal As Integer = fApi.OpenTable("WALUTY", False)
        Dim hFor As Integer = fApi.OpenTable("FORMY PŁATNOŚCI", False)
        ' Counts only rows actually inserted, so the requery after the loop runs only if something
        ' changed.
        Dim nKon As Integer = 0
        Try
            Dim found As Boolean
            Dim i As Integer
            For i = 0 To tblKontrahenci.Rows.Count - 1
                ' A row matching an existing record on both Skrot and NIP is skipped, so
                ' re-running the import adds no duplicates for the same pair.
                found = fApi.TableLocate(hKon, "Skrot;Nip", New Object() _
                    {tblKontrahenci.Rows.Item(i).Item("Skrot").ToString, tblKontrahenci.Rows.Item(i).Item("NIP").ToString}, False)
                If Not found Then
                    ' From TableInsert until TablePost or TableCancel, the record stays in insert
                    ' state. The Catch below guarantees it is cancelled before the error passes
                    ' on.
                    fApi.TableInsert(hKon)
                    Try
                        fApi.SetTableFieldAsString(hKon, "Skrot", tblKontrahenci.Rows.Item(i).Item("Skrot").ToString)
                        fApi.SetTableFieldAsString(hKon, "NIP", tblKontrahenci.Rows.Item(i).Item("NIP").ToString)
                        ' CBool throws on a cell it cannot convert, which cancels this record and
                        ' ends the whole import.
                        fApi.SetTableFieldAsBoolean(hKon, "Odbiorca", CBool(tblKontrahenci.Rows.Item(i).Item("Odbiorca")))
                        fApi.SetTableFieldAsBoolean(hKon, "Dostawca", CBool(tblKontrahenci.Rows.Item(i).Item("Dostawca")))
                        fApi.SetTableFieldAsBoolean(hKon, "Inny", CBool(tblKontrahenci.Rows.Item(i).Item("Inny")))
                        fApi.SetTableFieldAsBoolean(hKon, "Global", CBool(tblKontrahenci.Rows.Item(i).Item("Globalny")))
                        ' Stores the key found in WALUTY by matching its Nazwa column to the
                        ' sheet's Waluta value, rather than storing the text itself.
                        fApi.SetTableLookupField(hKon, "X_IWaluta", hWal, "Nazwa", tblKontrahenci.Rows.Item(i).Item("Waluta").ToString)
                        fApi.SetTableFieldAsString(hKon, "Nazwa", tblKontrahenci.Rows.Item(i).Item("Nazwa").ToString)
                        fApi.SetTableFieldAsString(hKon, "Ulica", tblKontrahenci.Rows.Item(i).Item("Ulica").ToString)
                        fApi.SetTableFieldAsString(hKon, "Nr_domu", tblKontrahenci.Rows.Item(i).Item("Nr domu").ToString)
                        fApi.SetTableFieldAsString(hKon, "Nr_lokalu", tblKontrahenci.Rows.Item(i).Item("Nr lokalu").ToString)
                        fApi.SetTableFieldAsString(hKon, "Miejscowosc", tblKontrahenci.Rows.Item(i).Item("Miejscowość").ToString)
                        fApi.SetTableFieldAsString(hKon, "KodPocztowy", tblKontrahenci.Rows.Item(i).Item("Kod poczt#").ToString)
                        fApi.SetTableFieldAsString(hKon, "Poczta", tblKontrahenci.Rows.Item(i).Item("Poczta").ToString)
                        fApi.SetTableFieldAsString(hKon, "Wojewodztwo", tblKontrahenci.Rows.Item(i).Item("Województwo").ToString)
                        fApi.SetTableLookupField(hKon, "X_IForma", hFor, "Forma", tblKontrahenci.Rows.Item(i).Item("Forma płatności").ToString)
                        ' The payment term is converted with CInt, so a blank or non-numeric cell
                        ' aborts the import like any other conversion error.
                        fApi.SetTableFieldAsInteger(hKon, "Termin", CInt(tblKontrahenci.Rows.Item(i).Item("Termin płatności (dni)")))
                        fApi.SetTableFieldAsString(hKon, "Tel1", tblKontrahenci.Rows.Item(i).Item("Tel1").ToString)
                        fApi.SetTableFieldAsString(hKon, "Tel2", tblKontrahenci.Rows.Item(i).Item("Tel2").ToString)
                        fApi.SetTableFieldAsString(hKon, "Tel3", tblKontrahenci.Rows.Item(i).Item("Tel3").ToString)
                        fApi.SetTableFieldAsString(hKon, "Tel4", tblKontrahenci.Rows.Item(i).Item("Tel4").ToString)
                        fApi.SetTableFieldAsString(hKon, "E_mail", tblKontrahenci.Rows.Item(i).Item("E-mail").ToString)
                        fApi.SetTableFieldAsString(hKon, "Www", tblKontrahenci.Rows.Item(i).Item("Www").ToString)
                        fApi.TablePost(hKon)
                        nKon += 1
                    Catch ex As Exception
                        fApi.TableCancel(hKon)
                        Throw
                    End Try
                End If
            Next i
            If nKon > 0 Then fApi.kontrRequeryAddTables()
            MessageBox.Show("Import kontrahentów wykonany pomyślnie.", "Informacja", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Finally
            ' Handles are closed in reverse order of opening, whether the loop finished or threw.
            fApi.TableClose(hFor)
            fApi.TableClose(hWal)
            fApi.TableClose(hKon)
        End Try
    End Sub

    Private Sub ImportAsortymentow()
        Dim hAsr As Integer = fApi.OpenTable("ASORTYMENTY", False)
        Dim hJed As Integer = fApi.OpenTable("JEDNOSTKI", False)
        Dim hVat As Integer = fApi.OpenTable("VAT", False)
        Dim hCen As Integer = fApi.OpenTable("CENY ASORTYMENTÓW", False)
        Dim hGru As Integer = fApi.OpenTable("GRUPY ASORTYMENTOWE", False)
        Try
            Dim found As Boolean
            Dim i As Integer
            For i = 0 To (tblAsortymenty.Rows.Count - 1)
                ' Products are matched on Indeks and Nazwa together. A product is inserted only
                ' when that pair is not found.
                found = fApi.TableLocate(hAsr, "Indeks;Nazwa", New Object() _
                    {tblAsortymenty.Rows.Item(i).Item("Indeks").ToString, tblAsortymenty.Rows.Item(i).Item("Nazwa").ToString}, False)
                If Not found Then
                    fApi.TableInsert(hAsr)
                    Try
                        fApi.SetTableFieldAsBoolean(hAsr, "Staly", CBool(tblAsortymenty.Rows.Item(i).Item("S")))
                        fApi.SetTableFieldAsString(hAsr, "Indeks", tblAsortymenty.Rows.Item(i).Item("Indeks").ToString)
                        fApi.SetTableFieldAsString(hAsr, "Nazwa", tblAsortymenty.Rows.Item(i).Item("Nazwa").ToString)
                        fApi.SetTableLookupField(hAsr, "X_IJedn", hJed, "Jednostka", tblAsortymenty.Rows.Item(i).Item("J#m#").ToString)
                        fApi.SetTableLookupField(hAsr, "X_IVat", hVat, "Vat_proc", tblAsortymenty.Rows.Item(i).Item("Vat%").ToString)
                        fApi.SetTableFieldAsString(hAsr, "TPU", tblAsortymenty.Rows.Item(i).Item("TPU").ToString)
                        ' While the product record is still being inserted, the first row of CENY
                        ' ASORTYMENTÓW is edited to carry its net and gross prices. This happens
                        ' before the product is posted.
                        fApi.TableFirst(hCen)
                        fApi.TableEdit(hCen)
                        Try
                            fApi.SetTableFieldAsFloat(hCen, "Netto", CDbl(tblAsortymenty.Rows.Item(i).Item("Cena netto")))
                            fApi.SetTableFieldAsFloat(hCen, "Brutto", CDbl(tblAsortymenty.Rows.Item(i).Item("Cena brutto")))
                            fApi.TablePost(hCen)
                        Catch ex As Exception
                            fApi.TableCancel(hCen)
                            Throw
                        End Try
                        fApi.SetTableFieldAsFloat(hAsr, "CenaNabyciaN", CDbl(tblAsortymenty.Rows.Item(i).Item("C#nab#netto")))
                        fApi.SetTableFieldAsFloat(hAsr, "CenaNabyciaB", CDbl(tblAsortymenty.Rows.Item(i).Item("C#nab#brutto")))
                        ' The column name includes the leading apostrophe and must match the sheet
                        ' header exactly.
                        fApi.SetTableLookupField(hAsr, "X_IGrupa", hGru, "Grupa", tblAsortymenty.Rows.Item(i).Item("'Grupa").ToString)
                        fApi.TablePost(hAsr)
                    Catch ex As Exception
                        fApi.TableCancel(hAsr)
                        Throw
                    End Try
                End If
            Next i
            MessageBox.Show("Import asortymentów wykonany pomyślnie.", "Informacja", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Finally
            fApi.TableClose(hGru)
            fApi.TableClose(hCen)
            fApi.TableClose(hVat)
            fApi.TableClose(hJed)
            fApi.TableClose(hAsr)
        End Try
    End Sub

    Private Sub ImportFaktur()
        ' Called with fixed arguments before any table handle is opened for the invoice import.
        fApi.ApiSetDates(Nothing, Nothing, 2016, 11)
        ' FAKTURY is opened with the filter expression (X_I<0). New invoices are inserted through
        ' this handle.
        Dim hFak As Integer = fApi.OpenTableEx("FAKTURY", False, "(X_I<0)", "")
        Dim hDef As Integer = fApi.OpenTable("DEFINICJE DOKUMENTÓW", False)
        Dim hKon As Integer = fApi.OpenTable("KONTRAHENCI", False)
        Dim hWal As Integer = fApi.OpenTable("WALUTY", False)
        Dim hPoz As Integer = fApi.OpenTable("POZYCJE FAKTUR", False)
        Dim hAsr As Integer = fApi.OpenTable("ASORTYMENTY", False)
        Dim hPla As Integer = fApi.OpenTable("PŁATNOŚCI (faktury)", False)
        Try
            Dim i As Integer
            Dim k As Integer
            ' Unlike the other imports, no existing-record check is done, so each sheet row
            ' inserts a new invoice every time.
            For i = 0 To tblFaktury.Rows.Count - 1
                fApi.TableInsert(hFak)
                Try
                    Dim numer As String = tblFaktury.Rows.Item(i).Item("Numer").ToString
                    ' Keeps only the text before the first slash. For example, "15/2023" gives
                    ' X_Nr 15. A number starting with a slash keeps the whole string, so CInt
                    ' fails and the invoice is cancelled.
                    Dim p As Integer = numer.IndexOf("/")
                    If p > 0 Then numer = numer.Substring(0, p)
                    fApi.SetTableFieldAsInteger(hFak, "X_Nr", CInt(numer))
                    fApi.SetTableFieldAsDate(hFak, "DataW", CDate(tblFaktury.Rows.Item(i).Item("Data wyst#")))
                    fApi.SetTableLookupField(hFak, "X_INabywca", hKon, "Skrot", tblFaktury.Rows.Item(i).Item("Nabywca").ToString)
                    fApi.SetTableLookupField(hFak, "X_IWaluta", hWal, "Nazwa", tblFaktury.Rows.Item(i).Item("Waluta").ToString)
                    fApi.SetTableFieldAsDate(hFak, "Termin", CDate(tblFaktury.Rows.Item(i).Item("Termin")))
                    fApi.SetTableFieldAsString(hFak, "Ksg", tblFaktury.Rows.Item(i).Item("Księgowany jako").ToString)
                    Dim sql As String
                    sql = tblFaktury.Rows.Item(i).Item("Numer").ToString
                    ' Uses the full number, slash included, to select this invoice's rows from the
                    ' items workbook. The same query is used by grdFaktury_RowEnter.
                    sql = "select * from [Arkusz 1$] where [numer]='" & sql.Replace("'", "''") & "' order by [vat%]"
                    Dim tblPoz As DataTable = (New ExcelReader(fSourceFolder & CPozycjeFN)).GetDataTable(sql)
                    For k = 0 To tblPoz.Rows.Count - 1
                        fApi.TableInsert(hPoz)
                        Try
                            fApi.SetTableLookupField(hPoz, "X_IAsort", hAsr, "Indeks", tblPoz.Rows.Item(k).Item("Indeks").ToString)
                            fApi.SetTableFieldAsFloat(hPoz, "Ile", CDbl(tblPoz.Rows.Item(k).Item("Ile")))
                            fApi.SetTableFieldAsFloat(hPoz, "_Cn", CDbl(tblPoz.Rows.Item(k).Item("C#netto")))
                            Try
                                fApi.TablePost(hPoz)
                            Catch ex As Exception
                                ' A post rejected with this stock message is not treated as an
                                ' error. Instead, the invoice's Wz flag is cleared and the loop
                                ' moves to the next item. Any other message goes to the outer
                                ' handler, which cancels the item.
                                If ex.Message.Contains("Brak towaru w magazynie") Then
                                    ' Omijam ostrzeżenie
                                    fApi.SetTableFieldAsBoolean(hFak, "Wz", False)
                                Else
                                    Throw
                                End If
                            End Try
                        Catch ex As Exception
                            fApi.TableCancel(hPoz)
                            Throw
                        End Try
                    Next k
                    ' Totals are recalculated after all items are added and before the payment and
                    ' the invoice post, so the posted invoice carries them.
                    fApi.fakturyUpdateTotals()
                    Dim doZaplaty As Double
                    Try
                        ' The amount already paid is gross minus amount due. For example, Brutto
                        ' 123.00 and Do zapłaty 23.00 give 100.00. If either cell cannot be
                        ' converted, the result is 0.
                        doZaplaty = CDbl(tblFaktury.Rows.Item(i).Item("Brutto")) - CDbl(tblFaktury.Rows.Item(i).Item("Do zapłaty"))
                    Catch
                        doZaplaty = 0
                    End Try
                    ' With nothing paid, the payment row is left untouched.
                    If doZaplaty <> 0 Then
                        ' Writes the paid amount into the first row of PŁATNOŚCI (faktury), while
                        ' the invoice is still in insert state.
                        fApi.TableFirst(hPla)
                        fApi.TableEdit(hPla)
                        Try
                            fApi.SetTableFieldAsFloat(hPla, "Paid", doZaplaty)
                            fApi.TablePost(hPla)
                        Catch ex As Exception
                            fApi.TableCancel(hPla)
                            Throw
                        End Try
                    End If
                    ' The invoice is posted last, after its items, totals and payment. An error at
                    ' any earlier step cancels it in the Catch below.
                    fApi.TablePost(hFak)
                Catch ex As Exception
                    fApi.TableCancel(hFak)
                    Throw
                End Try
            Next i
            MessageBox.Show("Import faktur wykonany pomyślnie.", "Informacja", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Finally
            ' All seven handles, including hDef, are closed in reverse order of opening.
            fApi.TableClose(hPla)
            fApi.TableClose(hAsr)
            fApi.TableClose(hPoz)
            fApi.TableClose(hWal)
            fApi.TableClose(hKon)
            fApi.TableClose(hDef)
            fApi.TableClose(hFak)
        End Try
    End Sub

End Class
End Namespace
