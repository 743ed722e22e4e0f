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
End Class
