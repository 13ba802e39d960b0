Namespace EvvoVan
Public Class MainFormTests

    ''' <summary>
    ''' Returns the combo's items as text, in display order, for comparison with an expected array.
    ''' </summary>
    Private Shared Function Items(aMain As frmMain, aCombo As String) As String()
        Return Driver.Find(Of ComboBox)(aMain, aCombo).Items.Cast(Of Object).Select(Function(i) i.ToString()).ToArray()
    End Function

    <Fact>
    Public Sub StartFillsTheModulesAndTheDemoListFollowsTheModule()
        Using ui As New Driver()
            ' Shown without a login, to check what startup alone fills in and that the demo button
            ' starts disabled.
            Dim main As New frmMain()
            main.Show()
            Assert.Equal("EvvoVan", main.Text)
            Assert.Equal({"Faktury", "FK"}, Items(main, "cbbModule"))
            Assert.False(Driver.Find(Of Button)(main, "btnOpenDemo").Enabled)
            ' Changing the module refills the demo list: index 0 gives two demos and index 1 gives
            ' one.
            Driver.Find(Of ComboBox)(main, "cbbModule").SelectedIndex = 0
            Assert.Equal({"Import faktur z XLS", "Import faktur z XML"}, Items(main, "cbbDemosList"))
            Driver.Find(Of ComboBox)(main, "cbbModule").SelectedIndex = 1
            Assert.Equal({"Księgowanie faktur z XLSa"}, Items(main, "cbbDemosList"))
            ui.Close(main)
        End Using
    End Sub

    <Fact>
    Public Sub LoginLocksTheInputsAndSavesFirmUserAndModule()
        Using ui As New Driver()
            ' LoggedIn selects the FK module, sets the firm and user ADMIN, then clicks Login.
            Dim main As frmMain = ui.LoggedIn("FK", aFirma:="Firma Testowa")
            ' Single checks that exactly one message box appeared during the login.
            Assert.Equal("Logowanie pomyślne. Wybierz demo do uruchomienia i kliknij 'Uruchom'", ui.Messages.Single())
            Assert.Equal("Logout", Driver.Find(Of Button)(main, "btnLogin").Text)
            Assert.True(Driver.Find(Of Button)(main, "btnOpenDemo").Enabled)
            Assert.False(Driver.Find(Of TextBox)(main, "edtFirma").Enabled)
            Assert.False(Driver.Find(Of ComboBox)(main, "cbbModule").Enabled)
            ' The login stores firm, user and module under the current user's key;
            ' NextStartBringsBackFirmUserAndModule reads them back in a new form.
            Dim key As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Quarebex\EvvoVan")
            Assert.Equal({"Firma Testowa", "ADMIN", "FK"}, {key.GetValue("Firma"), key.GetValue("UserName"), key.GetValue("Module")})
            ' A separate R2Api on the same library gets True from PelnaKsiegowosc, which shows the
            ' FK session is held in the host library, not in the form's object.
            Assert.True(New R2Api("TorviliaApi.dll", IntPtr.Zero, 0).PelnaKsiegowosc())
            ui.Close(main)
        End Using
    End Sub

    <Fact>
    Public Sub RefusedLoginShowsTheApiErrorAndTheNextClickTriesAgain()
        Using ui As New Driver()
            ' The host refuses an empty firm. Its error text appears in the message box, and the
            ' inputs stay unlocked.
            Dim main As frmMain = ui.LoggedIn("Faktury", aFirma:="")
            Assert.Equal("Nie podano nazwy firmy.", ui.Messages.Single())
            Assert.Equal("Login", Driver.Find(Of Button)(main, "btnLogin").Text)
            Assert.True(Driver.Find(Of TextBox)(main, "edtFirma").Enabled)
            Driver.Find(Of TextBox)(main, "edtFirma").Text = "Firma Demo"
            ' A second click with a firm name logs in, so the refused attempt leaves nothing in
            ' the way of a retry.
            ui.Click(main, "btnLogin")
            Assert.Equal("Logout", Driver.Find(Of Button)(main, "btnLogin").Text)
            ui.Close(main)
        End Using
    End Sub

    <Fact>
    Public Sub NextStartBringsBackFirmUserAndModule()
        Using ui As New Driver()
            ' A full login and logout stores the values; the new form reads them back as it
            ' starts.
            ui.Close(ui.LoggedIn("FK", aFirma:="Firma Zapamiętana"))
            Dim main As New frmMain()
            main.Show()
            Assert.Equal("Firma Zapamiętana", Driver.Find(Of TextBox)(main, "edtFirma").Text)
            Assert.Equal("FK", Driver.Find(Of ComboBox)(main, "cbbModule").Text)
            Assert.Equal({"Księgowanie faktur z XLSa"}, Items(main, "cbbDemosList"))
            ui.Close(main)
        End Using
    End Sub

    Private Shared Sub AssertLoggedOut(aMain As frmMain)
        Assert.Equal("Login", Driver.Find(Of Button)(aMain, "btnLogin").Text)
        Assert.False(Driver.Find(Of Button)(aMain, "btnOpenDemo").Enabled)
        Assert.True(Driver.Find(Of TextBox)(aMain, "edtUserName").Enabled)
        ' Without a session the host refuses to open a table and OpenTable throws with the host's
        ' text. This shows the logout reached the host, not only the form.
        Dim ex As Exception = Assert.Throws(Of Exception)(Function() New R2Api("TorviliaApi.dll", IntPtr.Zero, 0).OpenTable("WALUTY", False))
        Assert.Equal("Użytkownik nie jest zalogowany.", ex.Message)
    End Sub

    <Fact>
    Public Sub LogoutDisposesTheApiAndUnlocksTheInputs()
        Using ui As New Driver()
            Dim main As frmMain = ui.LoggedIn("Faktury")
            ui.Click(main, "btnLogin")
            AssertLoggedOut(main)
            ui.Close(main)
        End Using
    End Sub

    <Fact>
    Public Sub HostMessageLogsOut()
        Using ui As New Driver()
            Dim main As frmMain = ui.LoggedIn("Faktury")
            ' Calls the protected WndProc through reflection with message &H400 and lParam 1, as
            ' if the host had posted its message; the form must log out in response.
            GetType(Control).GetMethod("WndProc", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(main,
                {Message.Create(main.Handle, &H400, IntPtr.Zero, New IntPtr(1))})
            AssertLoggedOut(main)
            ui.Close(main)
        End Using
    End Sub

    <Fact>
    Public Sub ClosingWhileLoggedInIsRefused()
        Using ui As New Driver()
            Dim main As frmMain = ui.LoggedIn("Faktury")
            ' Closing while logged in is cancelled with a message box, so the form stays visible.
            main.Close()
            Assert.Equal("Proszę się najpierw wylogować.", ui.Messages.Last())
            Assert.True(main.Visible)
            ' Driver.Close logs out first, after which the close goes through and the form is
            ' disposed.
            ui.Close(main)
            Assert.True(main.IsDisposed)
        End Using
    End Sub

    <Fact>
    Public Sub UruchomOpensTheChosenDialogAndHidesTheMainWindowMeanwhile()
        Using ui As New Driver()
            ' Demo index 1 of the Faktury module opens the XML import dialog.
            Dim main As frmMain = ui.LoggedIn("Faktury", 1)
            Dim shown As Form = Nothing
            ui.RunDemo(main, Sub(f)
                                 shown = f
                                 ' The main window is hidden while the dialog is open and visible
                                 ' again once it closes.
                                 Assert.False(main.Visible)
                             End Sub)
            Assert.IsType(Of ImportFakturXML)(shown)
            Assert.True(main.Visible)
            ui.Close(main)
        End Using
    End Sub

End Class
End Namespace
