Namespace EvvoVan
''' <summary>
''' Drives the program's forms on the test's thread as a user would. Every message box that opens
''' is closed and its text kept; each dialog awaited with Expect is handed to its action and closed
''' after it. Errors raised in the actions or in the program's handlers fail the test.
''' </summary>
Friend NotInheritable Class Driver
    Implements IDisposable

    Private Const Hidden As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
    Public Shared ReadOnly Demos As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DEMOS", "FILES")
    Public Shared ReadOnly Data As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data")

    Public ReadOnly Messages As New List(Of String)
    Private ReadOnly fTimers As New List(Of Timer)
    Private ReadOnly fTaken As New List(Of Form)
    Private ReadOnly fErrors As New List(Of Exception)

    ''' <summary>
    ''' The dialogs look in the remembered folder aFolder first. With none they fall back to DEMOS/FILES
    ''' beside the program, here the test runner.
    ''' </summary>
    Public Sub New(Optional aFolder As String = Nothing)
        Dim key As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Quarebex\EvvoVan")
        If aFolder Is Nothing Then key.DeleteValue("DemoXLSLastPath", False) Else key.SetValue("DemoXLSLastPath", aFolder)
        AddHandler Application.ThreadException, AddressOf OnThreadException
        Watch(Sub()
                  For Each box As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.Visible AndAlso f.GetType().Name = "MessageBoxForm").ToList()
                      Messages.Add(CStr(box.GetType().GetField("msgbox_text", Hidden).GetValue(box)))
                      box.DialogResult = DialogResult.OK
                  Next
              End Sub)
    End Sub

    Private Sub OnThreadException(sender As Object, e As Threading.ThreadExceptionEventArgs)
        fErrors.Add(e.Exception)
    End Sub

    Private Function Watch(aTick As Action) As Timer
        Dim t As New Timer With {.Interval = 50}
        AddHandler t.Tick, Sub() aTick()
        fTimers.Add(t)
        t.Start()
        Return t
    End Function

    ''' <summary>Hands the next modal dialog that is shown to aAction, then closes it.</summary>
    Public Sub Expect(aAction As Action(Of Form))
        Dim t As Timer = Nothing
        t = Watch(Sub()
                      Dim dialog As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f.Modal AndAlso f.Visible _
                          AndAlso f.GetType().Name <> "MessageBoxForm" AndAlso Not fTaken.Contains(f) AndAlso CBool(GetType(Form).GetField("shown_raised", Hidden).GetValue(f)))
                      If dialog Is Nothing Then Return
                      t.Stop()
                      fTaken.Add(dialog)
                      Try
                          aAction(dialog)
                      Catch ex As Exception
                          fErrors.Add(ex)
                      End Try
                      If dialog.Visible Then dialog.Close()
                  End Sub)
    End Sub

    ''' <summary>Answers the next folder dialog with aFolder.</summary>
    Public Sub ExpectFolder(aFolder As String)
        Expect(Sub(f)
                   DirectCast(f.GetType().GetField("owner", Hidden).GetValue(f), FolderBrowserDialog).SelectedPath = aFolder
                   f.DialogResult = DialogResult.OK
               End Sub)
    End Sub

    Public Shared Function Find(Of T As Control)(aForm As Control, aName As String) As T
        Return DirectCast(aForm.Controls.Find(aName, True).Single(), T)
    End Function

    Public Sub Click(aForm As Control, aButton As String)
        Find(Of Button)(aForm, aButton).PerformClick()
        If fErrors.Count > 0 Then Throw New AggregateException(fErrors)
    End Sub

    ''' <summary>Shows the main window and logs in to the module named aModule.</summary>
    Public Function LoggedIn(aModule As String, Optional aDemo As Integer = 0, Optional aFirma As String = "Firma Demo") As frmMain
        Dim main As New frmMain()
        main.Show()
        Dim modules As ComboBox = Find(Of ComboBox)(main, "cbbModule")
        modules.SelectedIndex = modules.FindStringExact(aModule)
        Find(Of ComboBox)(main, "cbbDemosList").SelectedIndex = aDemo
        Find(Of TextBox)(main, "edtFirma").Text = aFirma
        Find(Of TextBox)(main, "edtUserName").Text = "ADMIN"
        Click(main, "btnLogin")
        Return main
    End Function

    ''' <summary>Logs out when logged in, then closes the main window.</summary>
    Public Sub Close(aMain As frmMain)
        If Find(Of Button)(aMain, "btnLogin").Text = "Logout" Then Click(aMain, "btnLogin")
        aMain.Close()
        aMain.Dispose()
    End Sub

    ''' <summary>Opens the chosen demo with Uruchom and hands its dialog to aAction.</summary>
    Public Sub RunDemo(aMain As frmMain, aAction As Action(Of Form))
        Expect(aAction)
        Click(aMain, "btnOpenDemo")
    End Sub

    ''' <summary>Whether the session's table holds a record with these values, read through the API.</summary>
    Public Shared Function Found(aTable As String, aFields As String, ParamArray aValues As Object()) As Boolean
        Dim api As New R2Api("TorviliaApi.dll", IntPtr.Zero, 0)
        Dim h As Integer = api.OpenTable(aTable, True)
        Try
            Return api.TableLocate(h, aFields, aValues, False)
        Finally
            api.TableClose(h)
        End Try
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        RemoveHandler Application.ThreadException, AddressOf OnThreadException
        fTimers.ForEach(Sub(t) t.Dispose())
        If fErrors.Count > 0 Then Throw New AggregateException(fErrors)
        If fTaken.Count < fTimers.Count - 1 Then Throw New Exception("An expected dialog did not open.")
    End Sub
End Class
End Namespace
