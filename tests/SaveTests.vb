''' <summary>
''' Edits squads through the form, saves them with the Save button, and checks the written database
''' by reading it back with the program's own reader. Reread places the bytes beside the game
''' folder's description in a fresh folder, Values flattens a table for comparison, and SaveClicked
''' insists on a single confirmation message. One test recomputes every checksum in the saved file;
''' another saves a lone text table on a background task, so a save that never returns fails the
''' test rather than hanging it.
''' </summary>
Public Class SaveTests
    Private ReadOnly game As New GameFolder

    ''' <summary>Reads a database file as the program does, with the game folder's description.</summary>
    Private Function Reread(bytes As Byte()) As Global.SolveRio.Database
        ' A new folder on each call, so the original and the saved file can be reread side by
        ' side.
        Dim folder As String = Path.Combine(game.WorkDir, "reread" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(folder)
        File.WriteAllBytes(Path.Combine(folder, "database"), bytes)
        File.WriteAllText(Path.Combine(folder, "databxml"), game.Description)
        Dim db As New Global.SolveRio.Database With {.filename = Path.Combine(folder, "database")}
        db.fifadblesen()
        Return db
    End Function

    ''' <summary>
    ''' Every value as "field:value", field by field; for table 13 the first entry is "0:100".
    ''' </summary>
    Private Shared Function Values(db As Global.SolveRio.Database, table As Integer) As String()
        Dim t = db.tbsettings(table)
        Return Enumerable.Range(0, t.feldanzahl).SelectMany(Function(f) Enumerable.Range(0, t.inhaltanzahl).Select(Function(r) f & ":" & CStr(t.fields(f).inhalt(r)))).ToArray
    End Function

    Private Function SaveClicked(form As Global.SolveRio.Main) As Byte()
        Assert.Equal({"Datenbank gespeichert"}, Messages(Sub() form.savedbbutton.PerformClick()))
        Return File.ReadAllBytes(game.Local(GameFolder.DatabasePath))
    End Function

    <Fact>
    Public Sub SavedFileReopensWithJustTheEditsAndTheOldFileIsKept()
        Dim form = OpenGame(game), db = DatabaseOf(form)
        Try
            ' The jersey change, the nomination and the dismissal below all touch only Lizenz,
            ' table 20.
            form.team1dropdown.SelectedIndex = 1
            form.team2dropdown.SelectedIndex = 2
            Pick(form.playerlist1, "Player 02")
            form.team1jerseynumbersdropdown.SelectedItem = 77
            Pick(form.playerlist1, "Player 05")
            form.team1nominatebutton.PerformClick()
            Pick(form.playerlist1, "Player 11")
            form.team1dismissbutton.PerformClick()
            Dim saved = Reread(SaveClicked(form))
            Dim original As Byte() = game.DatabaseBytes
            ' Saving keeps the file it replaces, unchanged, as database.old.
            Assert.Equal(original, File.ReadAllBytes(game.Local(GameFolder.DatabasePath & ".old")))
            Dim before = Reread(original)
            Assert.Equal(Licences(db), Licences(saved))
            For table As Integer = 0 To 21
                ' Every other table reads back exactly as it was in the original file.
                If table <> 20 Then Assert.Equal(Values(before, table), Values(saved, table))
            Next
            ' Text fields keep their strings and their order, with Zeta United still first.
            Assert.Equal({"Zeta United", "Alpha FC"}, saved.tbsettings(21).fields(36).inhalt.Take(2))
        Finally
            form.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub SavingAfterATransferOutOfThePoolWritesEveryChecksum()
        Dim form = OpenGame(game)
        Try
            form.team2dropdown.SelectedIndex = 2
            form.team1dropdown.SelectedIndex = 0
            Pick(form.playerlist1, "Player 37")
            form.team1transferbutton.PerformClick()
            Dim bytes As Byte() = SaveClicked(form)
            ' The pool transfer appends a Lizenz row: minute 29, key 38, team 2, player 537.
            Assert.EndsWith(" 29 38 2 537", Licences(Reread(bytes)).Last)
            Dim tables As Integer = BitConverter.ToInt32(bytes, 16), mainentry As Integer = 28 + tables * 8
            ' Checksum slots: the header's at 20, the directory's at mainentry - 4, and per table
            ' one at start + 32 and one in its last four bytes.
            Dim slots As New List(Of Integer) From {20, mainentry - 4}
            For t As Integer = 0 To tables - 1
                Dim start As Integer = mainentry + BitConverter.ToInt32(bytes, 28 + t * 8)
                slots.Add(start + 32)
                slots.Add(If(t = tables - 1, bytes.Length, mainentry + BitConverter.ToInt32(bytes, 36 + t * 8)) - 4)
            Next
            Dim from As Integer = 0
            For Each slot As Integer In slots
                ' Each CRC covers the bytes from the end of the previous slot up to this one and
                ' is stored little-endian; the first covers bytes 0 to 19.
                Assert.Equal(Crc(bytes, from, slot - from), BitConverter.ToUInt32(bytes, slot))
                from = slot + 4
            Next
        Finally
            form.Dispose()
        End Try
    End Sub

    ''' <summary>A changed tree-compressed text: 'A' sits at the root, 'C' one node down.</summary>
    <Fact>
    Public Sub SavingANewCompressedTextEnds()
        Dim text As New Global.SolveRio.DbColumn With {.typeid = 13, .depth = 32, .depthid = 32, .inhalt = {"AC"}, .oldcompressedstring = {""}}
        Dim table As New Global.SolveRio.DbTab With {.tableChanged = True, .feldanzahl = 1, .inhaltanzahl = 1, .recordsize = 4, .stringlength = 1, .bintreelength = 4, .fields = {text},
            .bintree = {New String() {"4100", "4200"}, New String() {"4300", "4400"}}, .bintreetype = {New Boolean() {True, True}, New Boolean() {True, True}}}
        ' Runs on another thread so that a save that doesn't end fails after ten seconds.
        Dim saving = Threading.Tasks.Task.Run(Sub() table.save(New BinaryWriter(New MemoryStream), 0, New Global.SolveRio.Database))
        Assert.True(saving.Wait(10000))
    End Sub

    ''' <summary>CRC-32, most significant bit first, polynomial 04C11DB7, start FFFFFFFF, no final xor.</summary>
    Private Shared Function Crc(bytes As Byte(), start As Integer, count As Integer) As UInteger
        Dim c As UInteger = &HFFFFFFFFUI
        For i As Integer = start To start + count - 1
            ' The next byte goes into the top eight bits, then eight shifts each xor in the
            ' polynomial whenever a 1 leaves the top bit.
            c = c Xor (CUInt(bytes(i)) << 24)
            For k As Integer = 1 To 8
                c = If((c And &H80000000UI) <> 0, (c << 1) Xor &H4C11DB7UI, c << 1)
            Next
        Next
        Return c
    End Function
End Class
