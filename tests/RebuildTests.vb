Imports System.IO.Compression
Imports System.Text

''' <summary>
''' A game folder whose database is missing: Temp\Big\data.big holds it as database.bf, a chunkzip
''' of two blocks, beside the config file and one more file; data.bh lists the hashes of all three.
''' </summary>
Public Class RebuildTests
    Implements IDisposable
    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test has its own game folder, and Dispose
    ''' closes its form.
    ''' </summary>
    Private ReadOnly game As New GameFolder
    Private form As Global.SolveRio.Main
    Private ReadOnly names As String() = {"database.bf", "Game-Conig-fifa09.dat", "other.dat"}

    Private Sub WriteArchive()
        game.Write()
        ' Removing the exported database is what makes Open rebuild it from the archive.
        File.Delete(game.Local(GameFolder.DatabasePath))
        Directory.CreateDirectory(game.Local(GameFolder.GamePath & "\Temp\Big"))
        Dim contents As Byte()() = {Chunkzip(game.DatabaseBytes), Encoding.ASCII.GetBytes("config file"), Encoding.ASCII.GetBytes("other file")}
        Dim big As New MemoryStream, w As New BinaryWriter(big)
        ' BIG header: magic, a zero size, the big-endian entry count, and a zero.
        w.Write(Encoding.ASCII.GetBytes("BIGF")) : w.Write(0) : w.Write(BigEndian(names.Length)) : w.Write(0)
        ' Data starts after the 16-byte header and the entries, each with two 4-byte numbers, the
        ' name and a NUL: 16 + (20 + 30 + 18) = 84.
        Dim offset As Integer = 16 + names.Sum(Function(n) 9 + n.Length)
        For i As Integer = 0 To names.Length - 1
            w.Write(BigEndian(offset)) : w.Write(BigEndian(contents(i).Length)) : w.Write(Encoding.ASCII.GetBytes(names(i) & ChrW(0)))
            offset += contents(i).Length
        Next
        For Each content As Byte() In contents
            w.Write(content)
        Next
        File.WriteAllBytes(game.Local(GameFolder.GamePath & "\Temp\Big\data.big"), big.ToArray)
        Dim bh As New MemoryStream, b As New BinaryWriter(bh)
        ' .bh header: magic, a little-endian and a big-endian copy of 20 per entry + 36, and the
        ' big-endian count; entries start at 16.
        b.Write(Encoding.ASCII.GetBytes("ViV4")) : b.Write(names.Length * 20 + 36) : b.Write(BigEndian(names.Length)) : b.Write(BigEndian(names.Length * 20 + 36))
        For i As Integer = 0 To names.Length - 1
            b.Write(BigEndian(0)) : b.Write(BigEndian(contents(i).Length)) : b.Write(0)
            ' Each 20-byte entry ends with the name's hash, big-endian, at entry offset 12, which
            ' is where BhHashes reads it (28 + 20i).
            b.Write(BitConverter.GetBytes(Hash(names(i))).Reverse.ToArray)
        Next
        File.WriteAllBytes(game.Local(GameFolder.GamePath & "\Temp\Big\data.bh"), bh.ToArray)
    End Sub

    Private Shared Function BigEndian(value As Integer) As Byte()
        Return BitConverter.GetBytes(value).Reverse.ToArray
    End Function

    Private Shared Function Hash(name As String) As ULong
        ' Start at 5381, then multiply by 33 and add each character code: "a" gives 5381 * 33 + 97
        ' = 177670.
        Dim h As ULong = 5381
        For Each c As Char In name
            h = h * 33UL + CULng(AscW(c))
        Next
        Return h
    End Function

    ''' <summary>The data in blocks of 4096 bytes, each deflated and starting 8 past a multiple of 16.</summary>
    Private Shared Function Chunkzip(data As Byte()) As Byte()
        ' Rounds up, so the last block may be short: 5000 bytes give two blocks.
        Dim blocks As Integer = (data.Length + 4095) \ 4096
        Dim ms As New MemoryStream, w As New BinaryWriter(ms)
        ' 40-byte header: magic, then big-endian 1, the block size, the block count and the
        ' unpacked length, then 16 zero bytes.
        w.Write(Encoding.ASCII.GetBytes("chunkzip")) : w.Write(BigEndian(1)) : w.Write(BigEndian(4096))
        w.Write(BigEndian(blocks)) : w.Write(BigEndian(data.Length)) : w.Write(New Byte(15) {})
        For i As Integer = 0 To blocks - 1
            Dim packed As New MemoryStream
            Using deflate As New DeflateStream(packed, CompressionMode.Compress)
                deflate.Write(data, i * 4096, Math.Min(4096, data.Length - i * 4096))
            End Using
            Dim block As Byte() = packed.ToArray
            ' Each block header begins 8 past a multiple of 16; the 40-byte header already ends
            ' there, so the first block's data starts at 48.
            While ms.Length Mod 16 <> 8
                ms.WriteByte(0)
            End While
            ' Each block: its packed length big-endian, four zero bytes, then the deflate data.
            w.Write(BigEndian(block.Length)) : w.Write(0) : w.Write(block)
        Next
        Return ms.ToArray
    End Function

    ''' <summary>Clicks Open with the game folder as the folder dialog's answer; returns the messages shown.</summary>
    Private Function OpenRebuilding(withTempFolder As Boolean) As List(Of String)
        ' The successful rebuild runs with this folder present; the test without it expects the
        ' rebuild to fail.
        If withTempFolder Then Directory.CreateDirectory(game.Local(GameFolder.GamePath & "\bigfilestmp"))
        ' BrowseForFolder returns this path as the chosen folder, and it resolves below the
        ' working folder.
        Environment.SetEnvironmentVariable("BROWSE_FOR_FOLDER", GameFolder.GamePath)
        form = ShowMain()
        Return Messages(Sub() form.opendbbutton.PerformClick())
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Clear the folder answer so that no later test finds it set.
        Environment.SetEnvironmentVariable("BROWSE_FOR_FOLDER", Nothing)
        If form IsNot Nothing Then form.Dispose()
    End Sub

    Private Function BhHashes() As ULong()
        Dim bh As Byte() = File.ReadAllBytes(game.Local(GameFolder.GamePath & "\Temp\Big\data.bh"))
        ' Reads the three hashes back at 28 + 20i, reversing the big-endian bytes.
        Return Enumerable.Range(0, 3).Select(Function(i) BitConverter.ToUInt64(bh.Skip(28 + i * 20).Take(8).Reverse.ToArray, 0)).ToArray
    End Function

    <Fact>
    Public Sub OpenRebuildsTheMissingDatabaseFromTheArchive()
        WriteArchive()
        Dim shown As List(Of String) = OpenRebuilding(True)
        Assert.Equal(2, shown.Count)
        Assert.StartsWith("The missing bigfile was successwillfy recreated!", shown(1))
        ' Teams listed by name after the no-team entry show that the rebuilt database was read.
        Assert.Equal({"Keine Anfangself", "Alpha FC", "Zeta United"}, Items(form.team1dropdown))
        ' The rebuilt file must match the unpacked database byte for byte, across both blocks.
        Assert.Equal(game.DatabaseBytes, File.ReadAllBytes(game.Local(GameFolder.DatabasePath)))
        Assert.Equal("config file", File.ReadAllText(game.Local(GameFolder.GamePath & "\Temp\Export\Game-Conig-fifa09.dat")))
        ' Both extracted entries have their hashes zeroed in data.bh, while other.dat keeps its
        ' hash.
        Assert.Equal({0UL, 0UL, Hash("other.dat")}, BhHashes())
    End Sub

    ''' <summary>
    ''' The program gets as far as rewriting the index. Under Mono it can't make the folder from a
    ''' path with backslashes, so the export fails there.
    ''' </summary>
    <Fact>
    Public Sub WithoutTheTempFolderTheRebuildFailsAndNothingOpens()
        WriteArchive()
        Assert.StartsWith("Database could not be rebuild", OpenRebuilding(False).Last)
        Assert.Empty(form.team1dropdown.Items)
        Assert.False(form.team1dropdown.Enabled)
        ' The index is rewritten even though the export fails.
        Assert.Equal({0UL, 0UL, Hash("other.dat")}, BhHashes())
    End Sub

    <Fact>
    Public Sub ACorruptBlockLeavesTheExportedFileUnpackedAndFree()
        WriteArchive()
        Dim big As String = game.Local(GameFolder.GamePath & "\Temp\Big\data.big")
        Dim bytes As Byte() = File.ReadAllBytes(big)
        ' The first block's deflate data starts 48 bytes into database.bf, the first file.
        Dim first As Integer = 16 + names.Sum(Function(n) 9 + n.Length)
        ' Overwriting the first deflate byte makes unpacking of the first block fail.
        bytes(first + 48) = &HFF
        File.WriteAllBytes(big, bytes)
        OpenRebuilding(True)
        ' database.bf as stored, corrupt byte included: everything from its offset to the end,
        ' minus the 21 bytes of the two text files.
        Dim packed As Byte() = bytes.Skip(first).Take(bytes.Length - first - 21).ToArray
        Assert.Equal(packed, File.ReadAllBytes(game.Local(GameFolder.DatabasePath)))
    End Sub
End Class
