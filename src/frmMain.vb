' Lets a user log in to a chosen module through R2Api and then open one of that module's import or
' booking dialogs. The form keeps one fApi instance as its login state. btnLogin_Click creates it
' on a successful login and disposes it on logout, btnOpenDemo_Click hands it to each dialog, and
' FormClosing refuses to close while it exists. Company, user name and module name are saved under
' the current user's registry key after a successful login and restored on load.
Imports Microsoft.Win32

Namespace EvvoVan
Public Class frmMain

	Public Const CREGKEY = "Software\Quarebex"
	Public Const CDEMOKEY = "EvvoVan"
	Private Const WM_USER As Integer = &H400    'Hexa 0400

	Private Class ModuleItem
		Public Name As String
		''' <summary>
		''' Module number passed to LoginUser; it also decides which demo list and which dialogs
		''' apply (3 or 0).
		''' </summary>
		Public Modul As Integer

		Public Sub New(aName As String, aModul As Integer)
			Name = aName
			Modul = aModul
		End Sub

		''' <summary>
		''' Returning Name lets the combo box display it and lets FindStringExact match the saved
		''' registry "Module" value.
		''' </summary>
		Public Overrides Function ToString() As String
			Return Name
		End Function

	End Class

	Private fApi As R2Api

	Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
		cbbModule.Items.Clear()
		cbbModule.Items.Add(New ModuleItem("Faktury", 3))
		cbbModule.Items.Add(New ModuleItem("FK", 0))
		cbbModule.SelectedIndex = 0

		Try
			Dim RKey As RegistryKey = Registry.CurrentUser.OpenSubKey(CREGKEY & "\" & CDEMOKEY)

			If RKey IsNot Nothing Then
				edtFirma.Text = RKey.GetValue("Firma")
				edtUserName.Text = RKey.GetValue("UserName")
				' FindStringExact returns -1 when the stored name is absent or matches no item,
				' and the next line then falls back to the first module.
				cbbModule.SelectedIndex = cbbModule.FindStringExact(RKey.GetValue("Module"))
				If cbbModule.SelectedIndex < 0 Then cbbModule.SelectedIndex = 0
				RKey.Close()
			End If
		Catch e1 As Exception
			cbbModule.SelectedIndex = 0
		End Try
		' Called directly because restoring the same index 0 raises no change event, so the demo
		' list would otherwise stay empty.
		cbbModule_SelectedIndexChanged(Nothing, Nothing)

	End Sub

	Private Sub cbbModule_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbbModule.SelectedIndexChanged
		Dim k As ModuleItem = cbbModule.SelectedItem
		' Only modules 0 and 3 are handled; any other value would leave the previous demo list in
		' place.
		Select Case k.Modul
			Case 0
				cbbDemosList.Items.Clear()
				cbbDemosList.Items.Add("Księgowanie faktur z XLSa")
			Case 3
				cbbDemosList.Items.Clear()
				cbbDemosList.Items.Add("Import faktur z XLS")
				cbbDemosList.Items.Add("Import faktur z XML")
		End Select
		' Both branches add at least one entry, so index 0 exists.
		cbbDemosList.SelectedIndex = 0
		cbbDemosList.Enabled = cbbDemosList.SelectedIndex >= 0

	End Sub

	Protected Overrides Sub WndProc(ByRef m As Message)
		If m.Msg = WM_USER Then
			' Only WParam 0 with LParam 1 acts; because btnLogin_Click toggles, this logs out when
			' a session is open. The message is still passed to the base handler.
			If m.WParam = IntPtr.Zero AndAlso m.LParam = CType(1, IntPtr) Then
				btnLogin_Click(btnLogin, Nothing)
			End If
		End If
		MyBase.WndProc(m)
	End Sub

	Private Sub btnOpenDemo_Click(sender As Object, e As EventArgs) Handles btnOpenDemo.Click
		'<Taki kod nie jest zalecany: przy zaawansowanyck dialogach jest mozliwosc otwarcia dialogu nie na srodku ekranu. Tutaj mozna policzyc i ewentualnie przesunac okno: form.left, form.top>
		Try
			' The main form stays hidden while a modal dialog runs, and Finally shows it again
			' even if a dialog throws.
			Me.Visible = False
			Dim k As ModuleItem = cbbModule.SelectedItem
			If k.Modul = 3 Then
				Select Case cbbDemosList.SelectedIndex
					Case 0
						Dim diag As New ImportFakturXLS(fApi)
						diag.ShowDialog()
						diag.Dispose()
					Case 1
						Dim diag As New ImportFakturXML(fApi)
						diag.ShowDialog()
						diag.Dispose()
				End Select
			ElseIf k.Modul = 0 Then ' Format = "Księgowanie faktur z XLSa"
				Select Case cbbDemosList.SelectedIndex
					Case 0
						Dim diag As New KsiegFakturXLS(fApi)
						diag.ShowDialog()
						diag.Dispose()
				End Select
			End If
		Finally
			Me.Visible = True
		End Try
	End Sub

	Private Sub frmMain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
		' Cancelling whenever fApi exists forces an explicit logout before the window can close.
		e.Cancel = (fApi IsNot Nothing)
		If e.Cancel Then
			MessageBox.Show("Proszę się najpierw wylogować.", "Uwaga", MessageBoxButtons.OK, MessageBoxIcon.Error)
		End If
	End Sub

	Private Sub btnLogin_Click(sender As Object, e As EventArgs) Handles btnLogin.Click
		'<Taki kod nie jest zalecany: przy zaawansowanyck formach mozliwe wielokrotne kliknecie i wielokrotna proba logowania gdy api jeszcze nie jest utworzone. Mileyby pomysleec o jakim lock-u lub isnance.>
		If fApi Is Nothing Then
			Dim module_desc As ModuleItem = cbbModule.SelectedItem
			fApi = New R2Api("TorviliaApi.dll", Me.Handle, WM_USER)
			Dim k = fApi.LoginUser(module_desc.Modul, edtFirma.Text, edtUserName.Text, edtUserPassword.Text)
			' A result of zero or less is a failure; the error text is read before Dispose
			' releases the object.
			If k <= 0 Then
				Dim msg As String = fApi.GetLastError()
				fApi.Dispose()
				fApi = Nothing
				MessageBox.Show(msg, "Błąd", MessageBoxButtons.OK, MessageBoxIcon.Error)
			Else
				btnLogin.Text = "Logout"
				btnOpenDemo.Enabled = True
				MessageBox.Show("Logowanie pomyślne. Wybierz demo do uruchomienia i kliknij 'Uruchom'", "Info", MessageBoxButtons.OK, MessageBoxIcon.Information)
				Try
					' Any registry error is swallowed, so the login still succeeds.
					Dim RKey As RegistryKey = Registry.CurrentUser.CreateSubKey(CREGKEY & "\" & CDEMOKEY)
					If RKey IsNot Nothing Then
						RKey.SetValue("Firma", edtFirma.Text)
						RKey.SetValue("UserName", edtUserName.Text)
						RKey.SetValue("Module", module_desc.Name)
						RKey.Close()
					End If
				Catch e1 As Exception
				End Try
			End If
		Else
			fApi.Dispose()
			fApi = Nothing
			btnLogin.Text = "Login"
			btnOpenDemo.Enabled = False
			Me.Visible = True
		End If
		' Login fields and the module choice are editable only while logged out, so the module
		' cannot change under an open session.
		edtFirma.Enabled = fApi Is Nothing
		edtUserName.Enabled = edtFirma.Enabled
		edtUserPassword.Enabled = edtFirma.Enabled
		cbbModule.Enabled = edtFirma.Enabled
	End Sub
End Class

End Namespace
