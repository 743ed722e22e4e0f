Imports System.Text

''' <summary>
''' A game folder in a new working folder, where Main looks for it under Mono: the folder C: stands
''' in for the drive. It holds Temp\Export\database, laid out as Database.fifadblesen reads it, and
''' the description databxml. Table and field indexes are the defaults that Main.changevaribles
''' reads first; the other tables and fields are empty fillers.
''' </summary>
Public Class GameFolder
    ''' <summary>
    ''' The game's install path as the program names it; Local maps it, and any path below it, into
    ''' the working folder.
    ''' </summary>
    Public Const GamePath As String = "C:\Program Files\EA SPORTS\FIFA 09"
    Public Const DatabasePath As String = GamePath & "\Temp\Export\database"
    Public ReadOnly WorkDir As String

    ''' <summary>
    ''' Layout of one column: Index is its field number in the table, written as the code f### (0
    ''' gives f000), and StartBit and Bits give its place in a record.
    ''' </summary>
    Public Class Field
        Public Index, TypeId, Bits As Integer
        Public Col As String
        Public StartBit As Integer
    End Class

    ''' <summary>
    ''' FieldCount descriptors are written for a table, but only the listed Fields have a layout and
    ''' data; each row holds one value per listed field, in the order the fields were added, not by
    ''' Index.
    ''' </summary>
    Public Class Table
        Public Code, Name As String
        Public FieldCount As Integer
        Public Fields As New List(Of Field)
        Public Rows As New List(Of Object())
        Public RecordSize As Integer

        Public Function Add(index As Integer, col As String, typeId As Integer, bits As Integer) As Table
            ' Fields are packed back to back in the order they are added, so each starts where the
            ' previous one ends.
            Dim start As Integer = If(Fields.Count = 0, 0, Fields.Last.StartBit + Fields.Last.Bits)
            Fields.Add(New Field With {.Index = index, .Col = col, .TypeId = typeId, .Bits = bits, .StartBit = start})
            ' The bits used, rounded up to whole 32-bit words, in bytes: Lizenz's 8+8+16+16+16 =
            ' 64 bits give (64+31)\32*4 = 8 bytes, and the five Teams fields' 72 bits give 12.
            RecordSize = ((start + bits + 31) \ 32) * 4
            ' Returning the table lets the constructor chain its Add calls.
            Return Me
        End Function
    End Class

    Public Tables As New List(Of Table)

    ''' <summary>Squad of team 1: 19 players. Team 2: 18. Two players are free agents.</summary>
    Public Sub New()
        ' A fresh folder per instance, so no test sees another's files.
        WorkDir = Path.Combine(Path.GetTempPath(), "solverio-" & Guid.NewGuid.ToString("N"))
        ' Creating Temp\Export also creates every folder above it, down to the drive folder C:
        ' inside WorkDir.
        Directory.CreateDirectory(Local(GamePath & "\Temp\Export"))
        ' Under Mono a path that starts with C: is relative, so with WorkDir current the program's
        ' game paths land in the folders that Local builds.
        Environment.CurrentDirectory = WorkDir
        ' Twenty-two tables, t000 to t021; the five picked below are renamed and filled at the
        ' indexes the program reads by default.
        For i As Integer = 0 To 21
            Tables.Add(New Table With {.Code = "t" & i.ToString("000"), .Name = "Filler" & i, .FieldCount = 3})
        Next
        Dim snummer As Table = Tables(4), names As Table = Tables(13), players As Table = Tables(14)
        Dim lizenz As Table = Tables(20), teams As Table = Tables(21)
        ' SNUMMER gets 83 field descriptors but no layout and no rows.
        snummer.Name = "SNUMMER" : snummer.FieldCount = 83
        ' Ldstindex1 pairs a 16-bit name number, 100 + p, with the player's name as text (type 13:
        ' a 32-bit offset into the table's string area).
        names.Name = "Ldstindex1" : names.Add(0, "TNAME", 3, 16).Add(1, "TID", 13, 32)
        players.Name = "Teams" : players.FieldCount = 90
        ' One row per player: Stadien holds the player id 500 + p, TSTADIONID the name number 100
        ' + p, and Tliga_ID p Mod 28.
        players.Add(77, "Stadien", 3, 16).Add(32, "TLIEDERID", 3, 16).Add(49, "TSTADIONID", 3, 16).Add(41, "Tliga_ID", 3, 8).Add(89, "Ttrainer_ID", 3, 16)
        lizenz.Name = "Lizenz" : lizenz.FieldCount = 5
        lizenz.Add(0, "Lereignis", 3, 8).Add(1, "Lminute", 3, 8).Add(2, "Lspieler_ID", 3, 16).Add(3, "Lteam_ID", 3, 16).Add(4, "Laktion", 3, 16)
        teams.Name = "Spieler" : teams.FieldCount = 37
        teams.Add(21, "ID", 3, 16).Add(36, "LTrikotnr", 13, 32)
        ' Zeta United is stored first, so a list sorted by name differs from file order.
        teams.Rows.Add({2, "Zeta United"})
        teams.Rows.Add({1, "Alpha FC"})
        For p As Integer = 0 To 38
            names.Rows.Add({100 + p, "Player " & p.ToString("00")})
            players.Rows.Add({500 + p, 0, 100 + p, p Mod 28, 0})
            If p < 37 Then
                Dim team As Integer = If(p < 19, 1, 2), place As Integer = If(p < 19, p, p - 19)
                ' Row: jersey place + 1, minute, key p + 1, team, player 500 + p. The first eleven
                ' of a squad get minutes 0 to 10; the rest alternate, 29 for odd places and 28 for
                ' even ones: Player 11 (place 11) gets 29, Player 12 gets 28.
                lizenz.Rows.Add({place + 1, If(place < 11, place, If(place Mod 2 = 0, 28, 29)), p + 1, team, 500 + p})
            End If
        Next
    End Sub

    ''' <summary>The local path of a game path, with the drive folder C: in the working folder.</summary>
    Public Function Local(gamepath As String) As String
        Return Path.Combine(WorkDir, gamepath.Replace("\"c, "/"c))
    End Function

    Public Sub Write()
        ' The bytes are built from the tables at this call, so any change to Rows must come before
        ' it.
        File.WriteAllBytes(Local(DatabasePath), DatabaseBytes())
        File.WriteAllText(Local(GamePath & "\Temp\Export\databxml"), Description())
    End Sub

    Public Function DatabaseBytes() As Byte()
        Dim ms As New MemoryStream, w As New BinaryWriter(ms)
        ' Header: a 64-bit constant, a 64-bit slot for the file length that is filled in at the
        ' end, the table count at offset 16, and a zero at 20.
        w.Write(&H108L) : w.Write(0L) : w.Write(Tables.Count) : w.Write(0)
        For Each t As Table In Tables
            ' One directory entry per table, at 24 + 8i: its four-byte code, then its offset,
            ' which stays zero until the table is written.
            w.Write(Encoding.ASCII.GetBytes(t.Code)) : w.Write(0)
        Next
        ' This zero closes the directory; table offsets count from the byte after it, mainentry =
        ' 28 + 8 * tables, which is 204 for 22 tables.
        w.Write(0)
        Dim mainentry As Long = ms.Position
        For i As Integer = 0 To Tables.Count - 1
            Dim start As Long = ms.Position
            WriteTable(w, Tables(i))
            Dim after As Long = ms.Position
            ' Fill in entry i's offset at 28 + 8i, relative to mainentry, then go back to the end
            ' of the stream.
            ms.Position = 28 + i * 8 : w.Write(CInt(start - mainentry)) : ms.Position = after
        Next
        ms.Position = 8 : w.Write(ms.Length)
        Return ms.ToArray
    End Function

    Private Sub WriteTable(w As BinaryWriter, t As Table)
        Dim text As New MemoryStream
        Dim records(t.Rows.Count * t.RecordSize - 1) As Byte
        For r As Integer = 0 To t.Rows.Count - 1
            For f As Integer = 0 To t.Fields.Count - 1
                ' at is the byte where the field starts in row r; fields are placed by whole
                ' bytes, so their starts must be multiples of 8, which holds here because every
                ' width is 8, 16 or 32.
                Dim fd As Field = t.Fields(f), at As Integer = r * t.RecordSize + fd.StartBit \ 8
                If fd.TypeId >= 13 Then
                    ' A text field holds the little-endian offset of its string in the string
                    ' area; the string follows there as a length byte and its UTF-8 bytes, so
                    ' CByte limits it to 255 bytes.
                    BitConverter.GetBytes(CInt(text.Length)).CopyTo(records, at)
                    Dim bytes() As Byte = Encoding.UTF8.GetBytes(CStr(t.Rows(r)(f)))
                    text.WriteByte(CByte(bytes.Length)) : text.Write(bytes, 0, bytes.Length)
                Else
                    Dim value As Integer = CInt(t.Rows(r)(f))
                    For b As Integer = 0 To fd.Bits - 1
                        ' Integers are set bit by bit, with the lowest bit going into the lowest
                        ' bit of the first byte.
                        If (value >> b And 1) = 1 Then records(at + b \ 8) = records(at + b \ 8) Or CByte(1 << (b Mod 8))
                    Next
                End If
            Next
        Next
        Dim stringlength As Integer = CInt(text.Length)
        ' Pad with at least two zero bytes so that the length plus the padding is a multiple of 4,
        ' while the header keeps the unpadded length: the Spieler names take 12 + 9 = 21 bytes,
        ' (21 + 2) Mod 4 = 3, so 2 + 1 = 3 bytes make 24.
        If stringlength > 0 Then text.Write({0, 0, 0, 0, 0}, 0, 2 + (4 - (stringlength + 2) Mod 4) Mod 4)
        ' Table header: -1, the record size in bytes and in bits, the string length, the row count
        ' twice, 0, the field count, and two zeros, the second at table offset 32, where SaveTests
        ' expects a checksum.
        w.Write(-1) : w.Write(t.RecordSize) : w.Write(t.RecordSize * 8) : w.Write(stringlength)
        w.Write(CUShort(t.Rows.Count)) : w.Write(CUShort(t.Rows.Count)) : w.Write(0) : w.Write(t.FieldCount) : w.Write(0) : w.Write(0)
        For i As Integer = 0 To t.FieldCount - 1
            Dim index As Integer = i
            Dim fd As Field = t.Fields.FirstOrDefault(Function(x) x.Index = index)
            ' A field number with no listed field gets type 3 at bit 0, with 0 bits.
            If fd Is Nothing Then fd = New Field With {.TypeId = 3}
            w.Write(fd.TypeId) : w.Write(fd.StartBit) : w.Write(Encoding.ASCII.GetBytes("f" & i.ToString("000"))) : w.Write(fd.Bits)
        Next
        ' Records, the padded strings, and a trailing zero that is the table's last checksum slot.
        w.Write(records) : w.Write(text.ToArray) : w.Write(0)
    End Sub

    Public Function Description() As String
        Dim x As New StringBuilder("<Tables>")
        For Each t As Table In Tables
            x.AppendFormat("<DatabaseImport Name=""{0}"" Code=""{1}""><Fields>", t.Name, t.Code)
            For Each fd As Field In t.Fields
                ' Every listed field is described as an int from 0 to 65535, whatever its TypeId;
                ' tables with no listed fields get an empty Fields element.
                x.AppendFormat("<Field Col=""{0}"" Code=""f{1:000}"" Hidden=""False"" Type=""int"" RangeLow=""0"" RangeHigh=""65535"" />", fd.Col, fd.Index)
            Next
            x.Append("</Fields></DatabaseImport>")
        Next
        Return x.Append("</Tables>").ToString
    End Function
End Class
