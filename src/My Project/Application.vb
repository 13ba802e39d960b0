Namespace My
    Partial Friend Class MyApplication
        ''' <summary>
        ''' Creates frmMain here, so it becomes the application's main form at startup.
        ''' </summary>
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = New Global.EvvoVan.frmMain()
        End Sub
    End Class
End Namespace
