''' <summary>
''' Alpha FC (list entry 1, id 1) has 19 players, Player 00 to 18 with keys 1 to 19; Zeta United
''' (entry 2, id 2) has 18, Player 19 to 36; Player 37 and 38 are free agents. Lizenz rows read
''' "jersey minute key team player".
''' </summary>
Public Class SquadTests
    ''' <summary>
    ''' A fresh folder per test; a test that changes Rows must do so before OpenGame writes the
    ''' folder.
    ''' </summary>
    Private ReadOnly game As New GameFolder

    <Fact>
    Public Sub ListsATeamsSquadAndTheFreeAgents()
        Dim form = OpenGame(game)
        Try
            ' Entry 1 is Alpha FC, because the list sorts teams by name after the no-team entry.
            form.team1dropdown.SelectedIndex = 1
            Assert.Equal(19, form.playerlist1.RowCount)
            ' The first six cells of Player 00's row; 500 is his player id from Lizenz.
            Assert.Equal({"1", "Player 00", "Goal-Keeper", "1", "0", "500"}, form.playerlist1.Rows(0).Cells.Cast(Of DataGridViewCell).Select(Function(c) CStr(c.Value)).Take(6))
            form.team2dropdown.SelectedIndex = 0
            ' Entry 0 is the pool: the players with no Lizenz row.
            Assert.Equal({"Player 37", "Player 38"}, Names(form.playerlist2))
            Assert.Equal("538", CStr(form.playerlist2.Rows(1).Cells(5).Value))
        Finally
            form.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub ButtonsKeepThePoolAndTheSameTeamOutOfReach()
        Dim form = OpenGame(game)
        Try
            form.team1dropdown.SelectedIndex = 1
            form.team2dropdown.SelectedIndex = 2
            ' With two different teams, all six buttons work.
            Assert.True({form.team1transferbutton, form.team1nominatebutton, form.team1dismissbutton, form.team2transferbutton, form.team2nominatebutton, form.team2dismissbutton}.All(Function(b) b.Enabled))
            form.team2dropdown.SelectedIndex = 0
            Assert.True(form.team2transferbutton.Enabled)
            ' With the pool on side 2, only its transfer stays on there, and side 1 can send
            ' nobody into the pool.
            Assert.False(form.team2nominatebutton.Enabled OrElse form.team2dismissbutton.Enabled OrElse form.team2jerseynumbersdropdown.Enabled)
            Assert.False(form.team1transferbutton.Enabled OrElse form.team1nominatebutton.Enabled)
            form.team2dropdown.SelectedIndex = 1
            ' With the same team on both sides, transfer and copy are off, but dismissing and
            ' numbering stay available.
            Assert.False(form.team1transferbutton.Enabled OrElse form.team1nominatebutton.Enabled OrElse form.team2transferbutton.Enabled OrElse form.team2nominatebutton.Enabled)
            Assert.True(form.team1dismissbutton.Enabled AndAlso form.team2dismissbutton.Enabled AndAlso form.team1jerseynumbersdropdown.Enabled)
        Finally
            form.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Each theory runs once per side, with Side swapping the controls.
    ''' </summary>
    <Theory, InlineData(1), InlineData(2)>
    Public Sub ChoosingANumberStoresItAndAFreeAgentChangesNoRow(number As Integer)
        Dim form = OpenGame(game), side As New Side(form, number), db = DatabaseOf(form)
        Try
            side.Team.SelectedIndex = 1
            Pick(side.List, "Player 02")
            side.Jersey.SelectedItem = 77
            ' Player 02's row: jersey 77, minute 2, key 3, team 1, player 502.
            Assert.Equal("77 2 3 1 502", Licences(db)(2))
            Assert.Equal(77, side.List.CurrentRow.Cells(0).Value)
            Dim before As List(Of String) = Licences(db)
            side.Team.SelectedIndex = 0
            ' Free agents have no Lizenz row, so selecting them must leave every row as it was.
            Pick(side.List, "Player 37")
            Pick(side.List, "Player 38")
            Assert.Equal(before, Licences(db))
        Finally
            form.Dispose()
        End Try
    End Sub

    <Theory, InlineData(1), InlineData(2)>
    Public Sub TransferMovesThePlayerAndHandsHisPlaceToTheFirstAt29(number As Integer)
        Dim form = OpenGame(game), side As New Side(form, number), db = DatabaseOf(form)
        Try
            side.Team.SelectedIndex = 1
            side.Other.SelectedIndex = 2
            Pick(side.List, "Player 00")
            side.Transfer.PerformClick()
            ' Player 00 keeps his key and jersey but moves to team 2 with minute -2.
            Assert.Equal("1 -2 1 2 500", Licences(db)(0))
            ' Player 11, team 1's first at minute 29 (odd place 11), takes the leaver's minute 0.
            Assert.Equal("12 0 12 1 511", Licences(db)(11))
            Assert.DoesNotContain("Player 00", Names(side.List))
            ' Zeta United grows from 18 to 19.
            Assert.Equal(19, side.OtherList.RowCount)
        Finally
            form.Dispose()
        End Try
    End Sub

    <Theory, InlineData(1), InlineData(2)>
    Public Sub TransferOutOfThePoolAddsARowWithTheNextKey(number As Integer)
        Dim form = OpenGame(game), side As New Side(form, number), db = DatabaseOf(form)
        Try
            side.Other.SelectedIndex = 2
            side.Team.SelectedIndex = 0
            Pick(side.List, "Player 37")
            Dim shown As String = CStr(side.List.CurrentRow.Cells(0).Value)
            side.Transfer.PerformClick()
            ' The new row gets the jersey shown for the player, minute 29, the next key 38 after
            ' the 37 rows, team 2 and his player id 537.
            Assert.Equal(shown & " 29 38 2 537", Licences(db).Last)
            Assert.Equal({"Player 38"}, Names(side.List))
            Assert.Contains("Player 37", Names(side.OtherList))
        Finally
            form.Dispose()
        End Try
    End Sub

    <Theory, InlineData(1), InlineData(2)>
    Public Sub CopyAddsARowForTheOtherTeamAt29(number As Integer)
        Dim form = OpenGame(game), side As New Side(form, number), db = DatabaseOf(form)
        Try
            side.Team.SelectedIndex = 1
            side.Other.SelectedIndex = 2
            Pick(side.List, "Player 05")
            side.Copy.PerformClick()
            ' Copying leaves the original row as it was and appends one for team 2 at minute 29,
            ' with the next key 38 and the same player.
            Assert.Equal("6 5 6 1 505", Licences(db)(5))
            Assert.Equal("6 29 38 2 505", Licences(db).Last)
            Assert.Equal(19, side.List.RowCount)
            Assert.Contains("Player 05", Names(side.OtherList))
        Finally
            form.Dispose()
        End Try
    End Sub

    <Theory, InlineData(1), InlineData(2)>
    Public Sub DismissDeletesTheRowAndTheOtherPoolListShowsHim(number As Integer)
        Dim form = OpenGame(game), side As New Side(form, number), db = DatabaseOf(form)
        Try
            side.Team.SelectedIndex = 1
            side.Other.SelectedIndex = 0
            ' Every row except Player 11's (player 511); as he sits at minute 29, no other row may
            ' change.
            Dim others As List(Of String) = Licences(db).Where(Function(r) Not r.EndsWith(" 511")).ToList
            Pick(side.List, "Player 11")
            side.Dismiss.PerformClick()
            Assert.Equal(others, Licences(db))
            Assert.Equal(18, side.List.RowCount)
            Assert.Equal({"Player 11", "Player 37", "Player 38"}, Names(side.OtherList))
        Finally
            form.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub WithNoneAt29TheFirstAt28TakesTheLeaversPlace()
        ' Every 29 becomes 28 before the folder is written, so the search for a replacement must
        ' fall back to 28.
        For Each row As Object() In game.Tables(20).Rows
            If CInt(row(1)) = 29 Then row(1) = 28
        Next
        Dim form = OpenGame(game), db = DatabaseOf(form)
        Try
            form.team1dropdown.SelectedIndex = 1
            Pick(form.playerlist1, "Player 04")
            form.team1dismissbutton.PerformClick()
            ' Player 04 (minute 4) leaves; Player 11, now first at 28, takes minute 4 and moves up
            ' to index 10 after the deletion.
            Assert.Equal("12 4 12 1 511", Licences(db)(10))
        Finally
            form.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub ASquadOf18CanNeitherTransferNorDismiss()
        Dim form = OpenGame(game), db = DatabaseOf(form)
        Try
            form.team1dropdown.SelectedIndex = 1
            form.team2dropdown.SelectedIndex = 2
            Dim before As List(Of String) = Licences(db)
            Pick(form.playerlist2, "Player 19")
            ' Zeta United has exactly 18 players; both refusals leave Lizenz unchanged.
            Assert.Equal({"You cant transfer this player because there are only 18 players in your list"}, Messages(Sub() form.team2transferbutton.PerformClick()))
            Assert.Equal({"You cant dismiss this Man! There are only 18 Players in your List!"}, Messages(Sub() form.team2dismissbutton.PerformClick()))
            Assert.Equal(before, Licences(db))
        Finally
            form.Dispose()
        End Try
    End Sub
End Class
