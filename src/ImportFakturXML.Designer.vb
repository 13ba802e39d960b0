Namespace EvvoVan
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ImportFakturXML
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
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.btnImport = New System.Windows.Forms.Button()
        Me.btnOpenFile = New System.Windows.Forms.Button()
        Me.mmoXML = New System.Windows.Forms.TextBox()
        Me.FileOpenDialog = New System.Windows.Forms.OpenFileDialog()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.btnImport)
        Me.Panel1.Controls.Add(Me.btnOpenFile)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 340)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(543, 32)
        Me.Panel1.TabIndex = 0
        '
        'btnImport
        '
        Me.btnImport.Enabled = False
        Me.btnImport.Location = New System.Drawing.Point(325, 3)
        Me.btnImport.Name = "btnImport"
        Me.btnImport.Size = New System.Drawing.Size(215, 23)
        Me.btnImport.TabIndex = 1
        Me.btnImport.Text = "Import"
        Me.btnImport.UseVisualStyleBackColor = True
        '
        'btnOpenFile
        '
        Me.btnOpenFile.Location = New System.Drawing.Point(3, 3)
        Me.btnOpenFile.Name = "btnOpenFile"
        Me.btnOpenFile.Size = New System.Drawing.Size(301, 23)
        Me.btnOpenFile.TabIndex = 0
        Me.btnOpenFile.Text = "Otwórz plik XML"
        Me.btnOpenFile.UseVisualStyleBackColor = True
        '
        'mmoXML
        '
        Me.mmoXML.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mmoXML.Location = New System.Drawing.Point(0, 0)
        Me.mmoXML.Multiline = True
        Me.mmoXML.Name = "mmoXML"
        Me.mmoXML.ReadOnly = True
        Me.mmoXML.Size = New System.Drawing.Size(543, 340)
        Me.mmoXML.TabIndex = 1
        '
        'FileOpenDialog
        '
        Me.FileOpenDialog.DefaultExt = "xml"
        Me.FileOpenDialog.FileName = "FileOpenDialog"
        '
        'ImportFakturXML
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(543, 372)
        Me.Controls.Add(Me.mmoXML)
        Me.Controls.Add(Me.Panel1)
        Me.Name = "ImportFakturXML"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Import faktur z XML"
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Panel1 As Panel
    Friend WithEvents btnImport As Button
    Friend WithEvents btnOpenFile As Button
    Friend WithEvents mmoXML As TextBox
    Friend WithEvents FileOpenDialog As OpenFileDialog
End Class
End Namespace
