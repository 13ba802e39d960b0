Namespace EvvoVan
Public Class XmlImportTests

    <Fact>
    Public Sub ImportHandsTheFoundFileToTheApi()
        Using ui As New Driver()
            Dim main As frmMain = ui.LoggedIn("Faktury", 1)
            ui.RunDemo(main, Sub(f)
                                 ui.Click(f, "btnOpenFile")
                                 ' Checking the text box before clicking import confirms the
                                 ' file's content was loaded first, so a failed import can't be
                                 ' blamed on an empty file.
                                 Assert.Contains("<Numer>3/2016</Numer>", Driver.Find(Of TextBox)(f, "mmoXML").Text)
                                 ui.Click(f, "btnImport")
                             End Sub)
            ' Only the last message is compared, so earlier messages shown during the run don't
            ' affect this check.
            Assert.Equal("Import faktur z XMLa zakończony powodzeniem.", ui.Messages.Last())
            Assert.True(Driver.Found("FAKTURY", "Numer;Nabywca;DataW", "4/2016", "BETA", "2016-11-12"))
            ui.Close(main)
        End Using
    End Sub

    <Fact>
    Public Sub FileWithNoInvoiceRaisesTheApiError()
        ' A fresh random temp folder keeps this file apart from other runs and files.
        Dim folder As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())).FullName
        ' An empty root element, so the file holds no invoice elements at all.
        IO.File.WriteAllText(IO.Path.Combine(folder, "faktury.xml"), "<Faktury/>")
        Using ui As New Driver(folder)
            Dim main As frmMain = ui.LoggedIn("Faktury", 1)
            ui.RunDemo(main, Sub(f)
                                 ui.Click(f, "btnOpenFile")
                                 ' Assert.Throws matches the exact type, so the import must raise
                                 ' a plain Exception, not a subclass.
                                 Dim ex As Exception = Assert.Throws(Of Exception)(Sub() ui.Click(f, "btnImport"))
                                 ' The expected text reuses the same combined path, so it matches
                                 ' wherever the temp folder lands.
                                 Assert.Equal("Plik " & IO.Path.Combine(folder, "faktury.xml") & " nie zawiera faktur.", ex.Message)
                             End Sub)
            ui.Close(main)
        End Using
    End Sub

End Class
End Namespace
