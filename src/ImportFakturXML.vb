' Lets the user pick an XML invoice file, shows its text, and imports it through the R2Api object
' passed to the constructor. The open handler searches for a file named faktury.xml in turn: a
' folder saved in the registry, then DEMOS\FILES beside the executable, then DEMOS\FILES one level
' up, and finally a file dialog. It stores the chosen path in fFileName, which the import handler
' reads, so a file must be opened before importing.
Imports Microsoft.Win32

Namespace EvvoVan
Public Class ImportFakturXML
    Sub New(aApi As R2Api)
        InitializeComponent()
        fApi = aApi
    End Sub
    Dim fApi As R2Api
    Dim fFileName As String
    Private Sub btnOpenFile_Click(sender As Object, e As EventArgs) Handles btnOpenFile.Click
        Dim path As String = ""
        Dim registryKey As Microsoft.Win32.RegistryKey
        registryKey = Registry.CurrentUser.OpenSubKey("Software\Quarebex\EvvoVan")
        If Not IsNothing(registryKey) Then
            Try
                path = registryKey.GetValue("DemoXLSLastPath", "")
            Catch
                path = Application.StartupPath
            End Try
            registryKey.Close()
        End If

        ' Leaves exactly one trailing separator, so "C:\Data\" and "C:\Data" both become
        ' "C:\Data\".
        path = path.TrimEnd(IO.Path.DirectorySeparatorChar) + IO.Path.DirectorySeparatorChar

        If Not System.IO.File.Exists(path + "faktury.xml") Then
            path = Application.ExecutablePath
            path = IO.Directory.GetParent(path).FullName
            path = path + IO.Path.DirectorySeparatorChar + "DEMOS" + IO.Path.DirectorySeparatorChar + "FILES" + IO.Path.DirectorySeparatorChar
            If Not IO.File.Exists(path + "faktury.xml") Then
                ' For C:\App\bin\x.exe this tries C:\App\DEMOS\FILES\.
                path = IO.Directory.GetParent(Application.ExecutablePath).FullName
                path = IO.Directory.GetParent(path).FullName
                path = path + IO.Path.DirectorySeparatorChar + "DEMOS" + IO.Path.DirectorySeparatorChar + "FILES" + IO.Path.DirectorySeparatorChar
            End If
        End If

        fFileName = path + "faktury.xml"
        ' The dialog appears only when no candidate exists; cancelling it keeps a missing path,
        ' which is cleared below.
        If Not System.IO.File.Exists(fFileName) Then
            If FileOpenDialog.ShowDialog() = DialogResult.OK Then
                fFileName = FileOpenDialog.FileName
            End If
        End If

        If System.IO.File.Exists(fFileName) Then
            btnOpenFile.Text = fFileName
            mmoXML.Text = IO.File.ReadAllText(fFileName)
            btnImport.Enabled = (mmoXML.Text.Length > 0)
        Else
            ' An empty name makes btnImport_Click exit early.
            fFileName = ""
        End If
    End Sub
    Private Sub btnImport_Click(sender As Object, e As EventArgs) Handles btnImport.Click
        If Not IO.File.Exists(fFileName) Then Exit Sub
        fApi.ApiSetDates(Nothing, Nothing, 2016, 11)
        ' A nonzero result counts as failure and is raised with the API's last error.
        If fApi.ImportFakturFromXML(fFileName) <> 0 Then
            Throw New Exception(fApi.GetLastError())
        Else
            MessageBox.Show("Import faktur z XMLa zakończony powodzeniem.", "Informacja", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

    End Sub
End Class
End Namespace
