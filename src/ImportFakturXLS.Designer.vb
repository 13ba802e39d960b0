Namespace EvvoVan
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ImportFakturXLS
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
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.btnImport = New System.Windows.Forms.Button
        Me.btnOpenFile = New System.Windows.Forms.Button
        Me.pageMain = New System.Windows.Forms.TabControl
        Me.tsKontrahenci = New System.Windows.Forms.TabPage
        Me.tsAsortymenty = New System.Windows.Forms.TabPage
        Me.tsFaktury = New System.Windows.Forms.TabPage
        Me.grdKontrahenci = New System.Windows.Forms.DataGridView
        Me.grdAsortymenty = New System.Windows.Forms.DataGridView
        Me.grdFaktury = New System.Windows.Forms.DataGridView
        Me.grdPozycje = New System.Windows.Forms.DataGridView
        Me.Panel1.SuspendLayout()
        Me.pageMain.SuspendLayout()
        Me.tsKontrahenci.SuspendLayout()
        Me.tsAsortymenty.SuspendLayout()
        Me.tsFaktury.SuspendLayout()
        CType(Me.grdKontrahenci, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdAsortymenty, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdFaktury, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdPozycje, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.Panel1.TabIndex = 1
        '
        'btnImport
        '
        Me.btnImport.Enabled = False
        Me.btnImport.Location = New System.Drawing.Point(325, 3)
        Me.btnImport.Name = "btnImport"
        Me.btnImport.Size = New System.Drawing.Size(215, 23)
        Me.btnImport.TabIndex = 1
        Me.btnImport.Text = "Importuj"
        Me.btnImport.UseVisualStyleBackColor = True
        '
        'btnOpenFile
        '
        Me.btnOpenFile.Location = New System.Drawing.Point(3, 3)
        Me.btnOpenFile.Name = "btnOpenFile"
        Me.btnOpenFile.Size = New System.Drawing.Size(301, 23)
        Me.btnOpenFile.TabIndex = 0
        Me.btnOpenFile.Text = "Otwórz pliki XLS"
        Me.btnOpenFile.UseVisualStyleBackColor = True
        '
        'pageMain
        '
        Me.pageMain.Controls.Add(Me.tsKontrahenci)
        Me.pageMain.Controls.Add(Me.tsAsortymenty)
        Me.pageMain.Controls.Add(Me.tsFaktury)
        Me.pageMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pageMain.Location = New System.Drawing.Point(0, 0)
        Me.pageMain.Name = "pageMain"
        Me.pageMain.SelectedIndex = 0
        Me.pageMain.Size = New System.Drawing.Size(543, 340)
        Me.pageMain.TabIndex = 2
        '
        'tsKontrahenci
        '
        Me.tsKontrahenci.Controls.Add(Me.grdKontrahenci)
        Me.tsKontrahenci.Location = New System.Drawing.Point(4, 22)
        Me.tsKontrahenci.Name = "tsKontrahenci"
        Me.tsKontrahenci.Padding = New System.Windows.Forms.Padding(3)
        Me.tsKontrahenci.Size = New System.Drawing.Size(535, 314)
        Me.tsKontrahenci.TabIndex = 0
        Me.tsKontrahenci.Text = "Kontrahenci"
        Me.tsKontrahenci.UseVisualStyleBackColor = True
        '
        'tsAsortymenty
        '
        Me.tsAsortymenty.Controls.Add(Me.grdAsortymenty)
        Me.tsAsortymenty.Location = New System.Drawing.Point(4, 22)
        Me.tsAsortymenty.Name = "tsAsortymenty"
        Me.tsAsortymenty.Padding = New System.Windows.Forms.Padding(3)
        Me.tsAsortymenty.Size = New System.Drawing.Size(535, 314)
        Me.tsAsortymenty.TabIndex = 1
        Me.tsAsortymenty.Text = "Asortymenty"
        Me.tsAsortymenty.UseVisualStyleBackColor = True
        '
        'tsFaktury
        '
        Me.tsFaktury.Controls.Add(Me.grdPozycje)
        Me.tsFaktury.Controls.Add(Me.grdFaktury)
        Me.tsFaktury.Location = New System.Drawing.Point(4, 22)
        Me.tsFaktury.Name = "tsFaktury"
        Me.tsFaktury.Padding = New System.Windows.Forms.Padding(3)
        Me.tsFaktury.Size = New System.Drawing.Size(535, 314)
        Me.tsFaktury.TabIndex = 2
        Me.tsFaktury.Text = "Faktury"
        Me.tsFaktury.UseVisualStyleBackColor = True
        '
        'grdKontrahenci
        '
        Me.grdKontrahenci.AllowUserToAddRows = False
        Me.grdKontrahenci.AllowUserToDeleteRows = False
        Me.grdKontrahenci.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdKontrahenci.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grdKontrahenci.Location = New System.Drawing.Point(3, 3)
        Me.grdKontrahenci.Name = "grdKontrahenci"
        Me.grdKontrahenci.ReadOnly = True
        Me.grdKontrahenci.Size = New System.Drawing.Size(529, 308)
        Me.grdKontrahenci.TabIndex = 0
        '
        'grdAsortymenty
        '
        Me.grdAsortymenty.AllowUserToAddRows = False
        Me.grdAsortymenty.AllowUserToDeleteRows = False
        Me.grdAsortymenty.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdAsortymenty.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grdAsortymenty.Location = New System.Drawing.Point(3, 3)
        Me.grdAsortymenty.Name = "grdAsortymenty"
        Me.grdAsortymenty.ReadOnly = True
        Me.grdAsortymenty.Size = New System.Drawing.Size(529, 308)
        Me.grdAsortymenty.TabIndex = 1
        '
        'grdFaktury
        '
        Me.grdFaktury.AllowUserToAddRows = False
        Me.grdFaktury.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdFaktury.Dock = System.Windows.Forms.DockStyle.Top
        Me.grdFaktury.Location = New System.Drawing.Point(3, 3)
        Me.grdFaktury.Name = "grdFaktury"
        Me.grdFaktury.Size = New System.Drawing.Size(529, 150)
        Me.grdFaktury.TabIndex = 0
        '
        'grdPozycje
        '
        Me.grdPozycje.AllowUserToAddRows = False
        Me.grdPozycje.AllowUserToDeleteRows = False
        Me.grdPozycje.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdPozycje.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grdPozycje.Location = New System.Drawing.Point(3, 153)
        Me.grdPozycje.Name = "grdPozycje"
        Me.grdPozycje.ReadOnly = True
        Me.grdPozycje.Size = New System.Drawing.Size(529, 158)
        Me.grdPozycje.TabIndex = 2
        '
        'ImportFakturXLS
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(543, 372)
        Me.Controls.Add(Me.pageMain)
        Me.Controls.Add(Me.Panel1)
        Me.Name = "ImportFakturXLS"
        Me.Text = "Import faktur z XLS"
        Me.Panel1.ResumeLayout(False)
        Me.pageMain.ResumeLayout(False)
        Me.tsKontrahenci.ResumeLayout(False)
        Me.tsAsortymenty.ResumeLayout(False)
        Me.tsFaktury.ResumeLayout(False)
        CType(Me.grdKontrahenci, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdAsortymenty, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdFaktury, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdPozycje, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnImport As System.Windows.Forms.Button
    Friend WithEvents btnOpenFile As System.Windows.Forms.Button
    Friend WithEvents pageMain As System.Windows.Forms.TabControl
    Friend WithEvents tsKontrahenci As System.Windows.Forms.TabPage
    Friend WithEvents tsAsortymenty As System.Windows.Forms.TabPage
    Friend WithEvents tsFaktury As System.Windows.Forms.TabPage
    Friend WithEvents grdKontrahenci As System.Windows.Forms.DataGridView
    Friend WithEvents grdAsortymenty As System.Windows.Forms.DataGridView
    Friend WithEvents grdPozycje As System.Windows.Forms.DataGridView
    Friend WithEvents grdFaktury As System.Windows.Forms.DataGridView
End Class
End Namespace
