''' <summary>
''' Starts the form with a written game folder and checks its state before anything is opened: the
''' welcome panel shows, only Open is enabled, and both jersey lists hold 1 to 99. The second test
''' moves the folder away from the default path and shows the form still starts; it then names the
''' new folder in the program's path file and expects Open to load the teams without any message.
''' </summary>
Public Class StartTests
    <Fact>
    Public Sub StartsOnTheWelcomePanelWithOnlyOpenEnabled()
        Dim game As New GameFolder
        game.Write()
        Dim form = ShowMain()
        Try
            Assert.True(form.Werbungpanel.Visible)
            Assert.True(form.opendbbutton.Enabled)
            Assert.False(form.savedbbutton.Enabled)
            Assert.False(form.team1dropdown.Enabled)
            Assert.False(form.team2transferbutton.Enabled)
            Dim numbers As String() = Enumerable.Range(1, 99).Select(Function(i) i.ToString).ToArray
            Assert.Equal(numbers, Items(form.team1jerseynumbersdropdown))
            Assert.Equal(numbers, Items(form.team2jerseynumbersdropdown))
        Finally
            form.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub WithoutTheGameFolderItStartsAndOpensTheFolderThePathFileNames()
        Dim game As New GameFolder
        game.Write()
        Directory.CreateDirectory(game.Local("C:\Games"))
        Directory.Move(game.Local(GameFolder.GamePath), game.Local("C:\Games\FIFA 09"))
        Dim form = ShowMain()
        Assert.Equal(99, form.team1jerseynumbersdropdown.Items.Count)
        ' Disposing the default instance makes the next ShowMain create a new form.
        form.Dispose()
        Dim pathfile As String = game.Local("C:\Dokumente und Einstellungen\09\Lokale Einstellungen\Anwendungsdaten\MELVIFEN-Transfer-Manager\path.fhltm")
        Directory.CreateDirectory(Path.GetDirectoryName(pathfile))
        ' The path file holds the folder, followed by CRLF.
        File.WriteAllText(pathfile, "C:\Games\FIFA 09" & vbCrLf)
        form = ShowMain()
        Try
            Assert.Empty(Messages(Sub() form.opendbbutton.PerformClick()))
            Assert.Equal({"Keine Anfangself", "Alpha FC", "Zeta United"}, Items(form.team1dropdown))
        Finally
            form.Dispose()
        End Try
    End Sub
End Class
