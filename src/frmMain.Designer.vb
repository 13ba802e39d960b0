Namespace EvvoVan
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
	Inherits System.Windows.Forms.Form

	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		Try
			If disposing AndAlso components IsNot Nothing Then
				components.Dispose()
			End If
		Finally
			MyBase.Dispose(disposing)
		End Try
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.Label1 = New System.Windows.Forms.Label()
		Me.Label2 = New System.Windows.Forms.Label()
		Me.Label3 = New System.Windows.Forms.Label()
		Me.Label4 = New System.Windows.Forms.Label()
		Me.Label5 = New System.Windows.Forms.Label()
		Me.cbbModule = New System.Windows.Forms.ComboBox()
		Me.edtFirma = New System.Windows.Forms.TextBox()
		Me.edtUserName = New System.Windows.Forms.TextBox()
		Me.edtUserPassword = New System.Windows.Forms.TextBox()
		Me.btnLogin = New System.Windows.Forms.Button()
		Me.btnOpenDemo = New System.Windows.Forms.Button()
		Me.cbbDemosList = New System.Windows.Forms.ComboBox()
		Me.SuspendLayout()
		'
		'Label1
		'
		Me.Label1.Location = New System.Drawing.Point(12, 9)
		Me.Label1.Name = "Label1"
		Me.Label1.Size = New System.Drawing.Size(76, 13)
		Me.Label1.TabIndex = 0
		Me.Label1.Text = "Moduł"
		Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'
		'Label2
		'
		Me.Label2.Location = New System.Drawing.Point(12, 30)
		Me.Label2.Name = "Label2"
		Me.Label2.Size = New System.Drawing.Size(76, 13)
		Me.Label2.TabIndex = 1
		Me.Label2.Text = "Firma"
		Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'
		'Label3
		'
		Me.Label3.Location = New System.Drawing.Point(12, 53)
		Me.Label3.Name = "Label3"
		Me.Label3.Size = New System.Drawing.Size(76, 13)
		Me.Label3.TabIndex = 2
		Me.Label3.Text = "Użytkownik"
		Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'
		'Label4
		'
		Me.Label4.Location = New System.Drawing.Point(12, 71)
		Me.Label4.Name = "Label4"
		Me.Label4.Size = New System.Drawing.Size(76, 13)
		Me.Label4.TabIndex = 3
		Me.Label4.Text = "Hasło"
		Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'
		'Label5
		'
		Me.Label5.AutoSize = True
		Me.Label5.Location = New System.Drawing.Point(328, 66)
		Me.Label5.Name = "Label5"
		Me.Label5.Size = New System.Drawing.Size(35, 13)
		Me.Label5.TabIndex = 4
		Me.Label5.Text = "Demo"
		'
		'cbbModule
		'
		Me.cbbModule.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cbbModule.FormattingEnabled = True
		Me.cbbModule.Location = New System.Drawing.Point(94, 6)
		Me.cbbModule.Name = "cbbModule"
		Me.cbbModule.Size = New System.Drawing.Size(198, 21)
		Me.cbbModule.TabIndex = 5
		'
		'edtFirma
		'
		Me.edtFirma.Location = New System.Drawing.Point(94, 27)
		Me.edtFirma.Name = "edtFirma"
		Me.edtFirma.Size = New System.Drawing.Size(198, 20)
		Me.edtFirma.TabIndex = 6
		Me.edtFirma.Text = "NAZWA TWOJEJ FIRMY"
		'
		'edtUserName
		'
		Me.edtUserName.Location = New System.Drawing.Point(94, 50)
		Me.edtUserName.Name = "edtUserName"
		Me.edtUserName.Size = New System.Drawing.Size(198, 20)
		Me.edtUserName.TabIndex = 7
		Me.edtUserName.Text = "ADMIN"
		'
		'edtUserPassword
		'
		Me.edtUserPassword.Location = New System.Drawing.Point(94, 68)
		Me.edtUserPassword.Name = "edtUserPassword"
		Me.edtUserPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
		Me.edtUserPassword.Size = New System.Drawing.Size(198, 20)
		Me.edtUserPassword.TabIndex = 8
		'
		'btnLogin
		'
		Me.btnLogin.Location = New System.Drawing.Point(331, 6)
		Me.btnLogin.Name = "btnLogin"
		Me.btnLogin.Size = New System.Drawing.Size(343, 49)
		Me.btnLogin.TabIndex = 9
		Me.btnLogin.Text = "Login"
		Me.btnLogin.UseVisualStyleBackColor = True
		'
		'btnOpenDemo
		'
		Me.btnOpenDemo.Enabled = False
		Me.btnOpenDemo.Location = New System.Drawing.Point(599, 61)
		Me.btnOpenDemo.Name = "btnOpenDemo"
		Me.btnOpenDemo.Size = New System.Drawing.Size(75, 23)
		Me.btnOpenDemo.TabIndex = 10
		Me.btnOpenDemo.Text = "Uruchom"
		Me.btnOpenDemo.UseVisualStyleBackColor = True
		'
		'cbbDemosList
		'
		Me.cbbDemosList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cbbDemosList.FormattingEnabled = True
		Me.cbbDemosList.Location = New System.Drawing.Point(369, 63)
		Me.cbbDemosList.Name = "cbbDemosList"
		Me.cbbDemosList.Size = New System.Drawing.Size(224, 21)
		Me.cbbDemosList.TabIndex = 11
		'
		'frmMain
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(686, 91)
		Me.Controls.Add(Me.cbbDemosList)
		Me.Controls.Add(Me.btnOpenDemo)
		Me.Controls.Add(Me.btnLogin)
		Me.Controls.Add(Me.edtUserPassword)
		Me.Controls.Add(Me.edtUserName)
		Me.Controls.Add(Me.edtFirma)
		Me.Controls.Add(Me.cbbModule)
		Me.Controls.Add(Me.Label5)
		Me.Controls.Add(Me.Label4)
		Me.Controls.Add(Me.Label3)
		Me.Controls.Add(Me.Label2)
		Me.Controls.Add(Me.Label1)
		Me.Name = "frmMain"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "EvvoVan"
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Friend WithEvents Label1 As Label
	Friend WithEvents Label2 As Label
	Friend WithEvents Label3 As Label
	Friend WithEvents Label4 As Label
	Friend WithEvents Label5 As Label
	Friend WithEvents cbbModule As ComboBox
	Friend WithEvents edtFirma As TextBox
	Friend WithEvents edtUserName As TextBox
	Friend WithEvents edtUserPassword As TextBox
	Friend WithEvents btnLogin As Button
	Friend WithEvents btnOpenDemo As Button
	Friend WithEvents cbbDemosList As ComboBox
End Class
End Namespace
