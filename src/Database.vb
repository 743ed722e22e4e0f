Imports System.Xml

Public Class Database
    '*****INPUT VARIABLE*****
    Public fifadbar()
    ''' <summary>
    ''' Tables in file order. The code reaches them through sortorder, so a display position maps to
    ''' a storage slot. The array is sized with tabanzahl as upper bound, which leaves one slot past
    ''' the last table.
    ''' </summary>
    Public tbsettings() As DbTab
    Public tabanzahl As Integer = 0
    ''' <summary>
    ''' Maps a display position to a tbsettings index. Loading sets it to the identity and
    ''' sortdbtables reorders it. The tables themselves are never moved.
    ''' </summary>
    Public sortorder() As Integer
    Public filename As String = ""
    ''' <summary>
    ''' The leading header value. readDB takes it from the first word and fifadblesen from the first
    ''' eight bytes; writefifadbfromstructure writes it back at offset 0 as an Int64.
    ''' </summary>
    Public savedbfilestarting As Long
    Public dbfilesize As Long = 0
    Dim utf8 As New System.Text.UTF8Encoding

    '*************************
    '     HEXSTRING TO INT
    '*************************
    Public Function HexToInt(ByVal x As String) As Integer
        Try
            ' Normalises the text before parsing. A string shorter than two characters gets a
            ' leading "0", and anything else not starting with "0x" gets that prefix, which
            ' Convert.ToInt32 with base 16 accepts. Example: "a" becomes "0a" = 10, "ff" becomes
            ' "0xff" = 255, and "ffffffff" gives -1 because the result is a signed 32-bit value.
            If (x.Length < 2) Then x = "0" & x Else If Not x.Substring(0, 2) = "0x" Then x = "0x" & x
            Return Convert.ToInt32(x, 16)
        Catch
            ' Text that does not parse, including Nothing, returns 0 instead of throwing, so a
            ' lookup of an unfilled fifadbar slot reads as 0.
            Return 0
        End Try
    End Function
    '*************************
    '     INT TO HEXSTRING
    '*************************
    Public Function IntToHex(ByVal x As Integer) As String
        ' Produces lowercase hex with no padding, so 10 gives "a". Callers that need a full 32-bit
        ' word pad the result themselves with PadLeft(8, "0").
        Return x.ToString("x")
    End Function
    '*************************
    '     HEXSTRING TO STRING (HEX2STR)
    '*************************
    Public Function HexToString(ByVal a As String) As String
        Dim w As String = ""
        ' Walks the hex two digits (one byte) at a time. While two whole bytes remain from x, it
        ' decodes them together as UTF-8 and adds 2 to x on top of the step, so a two-byte UTF-8
        ' sequence becomes one character. Example: "4142" gives "AB".
        For x As Integer = 0 To a.Length - 2 Step 2
            If a.Length >= x + 4 Then
                w &= System.Text.Encoding.UTF8.GetString({CByte("0x" & a.Substring(x, 2)), CByte("0x" & a.Substring(x + 2, 2))})
                x += 2
            Else
                ' A lone last byte becomes a character through Chr. A trailing odd digit is never
                ' read, so input shorter than two digits, such as IntToHex of a value below 16,
                ' returns an empty string.
                w += Chr(CInt("0x" & a.Substring(x, 2)))
            End If
        Next
        Return w
    End Function
    '*************************
    '     HEXSTRING TO UTFSTRING (HEX2STR)
    '*************************
    Public Function htsutf8(ByVal a As String) As String
        Dim w As String = ""
        ' Every group of four hex digits is decoded as two UTF-8 bytes. Digits after the last
        ' complete group are ignored, so "41424" decodes only "4142".
        For x As Integer = 0 To a.Length - 4 Step 4
            w &= System.Text.Encoding.UTF8.GetString({CByte("0x" & a.Substring(x, 2)), CByte("0x" & a.Substring(x + 2, 2))})
        Next
        Return w
    End Function
    '*************************
    '     INT TO STRING
    '*************************
    Public Function IntToText(ByVal a As Integer) As String
        ' Example: 16706 is 0x4142, whose digits HexToString turns into "AB".
        Return HexToString(IntToHex(a))
    End Function
    '*************************
    '     HEX REVERSE
    '*************************
    Public Function ReverseHex(ByVal a As String) As String
        Dim g As String = ""
        ' Reverses byte order by copying two-digit pairs from the end, so "11223344" becomes
        ' "44332211". With an odd length the first digit is dropped.
        For x As Integer = a.Length - 1 To 1 Step -2
            g &= "" & a.Substring(x - 1, 2)
        Next
        Return g
    End Function

    '*************************
    '     STRING CONVERT TO HEXSTRING
    '*************************
    Public Function StringToHex(ByVal Hexstring As String) As String
        ' Each UTF-8 byte is formatted by IntToHex without padding. "AB" gives "4142", but a byte
        ' below 16 contributes a single digit.
        Dim w() As Byte = utf8.GetBytes(Hexstring)
        Dim r As String = ""
        For x As Integer = 0 To w.Length - 1
            r &= IntToHex(w(x))
        Next
        Return r
    End Function
    '*************************
    '     BITSTRING CONVERT TO INT
    '*************************
    Public Function BinaryToInt(ByVal Bin As String) As Integer
        Dim s As Integer
        For i As Integer = 0 To Bin.Length - 1
            ' Reads the digits most significant first, shifting the running value left one bit per
            ' digit, so "101" gives 5. An empty string returns 0, and a character that is not a
            ' digit makes Integer.Parse throw.
            s = (s << 1) + Integer.Parse(Bin.Substring(i, 1))
        Next
        Return s
    End Function
    '*************************
    '     INT TO DATE
    '*************************
    Public Function integertodate(ByVal timeinteger As Integer) As DateTime
        ' Turns a day count into a DateTime at midnight by adding it to a fixed reference day.
        ' Negative counts go backwards.
        Dim timeref As New DateTime(1582, 10, 14, 0, 0, 0)
        Return timeref.AddDays(timeinteger)
    End Function
    '*************************
    '     BITSTRING SWAP
    '*************************
    Public Function bitsumkehren(ByVal teilstring As String) As String
        Dim return_string As String = ""
        ' Reverses the order of two-character pairs, which turns the hex of a little-endian word
        ' into file byte order and back: "a1b2c3d4" becomes "d4c3b2a1". Odd-length input comes
        ' back unchanged, so callers pad words to eight digits first.
        If teilstring.Length Mod 2 = 0 Then
            For len As Integer = 2 To teilstring.Length Step 2
                return_string &= teilstring.Substring(teilstring.Length - len, 2)
            Next
        Else
            return_string = teilstring
        End If
        Return return_string
    End Function

    Public Function fifadb(ByVal x As String) As String
        ' Turns a byte address given in hex into the word readDB stored for it: the address is
        ' divided by 4 and rounded up. Example: "10" is byte 16, so word 4, which holds bytes 16
        ' to 19. "11" rounds up to word 5.
        Return fifadbar(Math.Ceiling(HexToInt(x) / 4))
    End Function

    Private Function CountFits(ByVal count As Long, ByVal unitsize As Long, ByVal available As Long) As Boolean
        ' Checks a count read from the file before arrays are sized from it. The count passes only
        ' if it is not negative and count times unit size fits the bytes (or bits) available.
        ' Example: 3 directory entries of 8 bytes pass for any file of at least 24 bytes.
        Return count >= 0 AndAlso count * unitsize <= available
    End Function

    Public Sub xmltabellennamenlesen()
        ' The description file is found by replacing the last three characters of the database
        ' file name with "xml", so "data.abc" becomes "data.xml". A name shorter than three
        ' characters makes Substring throw.
        Dim xmlfile As String = Me.filename.Substring(0, Me.filename.Length - 3) & "xml"
        Dim root As XmlNode
        Dim XmlDoc As New XmlDocument
        Dim XmlChildNode As XmlNode
        Dim xmlchildchildnode As XmlNode
        Dim InnerText As String = ""
        Dim innertextfeld As String = ""
        Dim innertexttyp As String = ""
        Dim shortname As String = ""
        Dim hiddenfeldcode As Boolean = False
        Dim rangeLowcode As String = ""
        Dim rangeHighcode As String = ""
        Dim fieldname As String = ""
        Dim fieldcode As String = ""
        Dim fieldnummer As Integer = 0
        Dim tabellennummer As Integer = 0

        XmlDoc = New XmlDocument
        XmlDoc.Load(xmlfile)
        ' Each DatabaseImport element describes one table. Its Code is matched against the
        ' four-character shortname read from the binary file, and Name becomes the display name. A
        ' missing attribute keeps whatever value the previous element left in the variable.
        For Each root In XmlDoc.SelectNodes("//DatabaseImport")
            Try
                InnerText = root.Attributes("Name").Value
            Catch
            End Try
            Try
                shortname = root.Attributes("Code").Value
            Catch
            End Try
            fieldnummer = -1
            ' The search runs over display positions. fieldnummer therefore holds a sortorder
            ' position, and the field lookups below go through Me.sortorder(fieldnummer).
            For i As Integer = 0 To Me.tabanzahl - 1
                If Me.tbsettings(Me.sortorder(i)).shortname = shortname Then
                    Me.tbsettings(Me.sortorder(i)).name = InnerText
                    fieldnummer = i
                    Exit For
                End If
            Next
            ' A description of a table that the file does not hold names nothing.
            If fieldnummer = -1 Then Continue For
            For Each XmlChildNode In root.SelectNodes("Fields")
                Dim feldnummer As Integer = 0
                ' Each Field element is matched by its Code against a column shortname. Col
                ' becomes the display name, Hidden becomes key, Type becomes type, and the two
                ' range attributes become integers.
                For Each xmlchildchildnode In XmlChildNode.SelectNodes("Field")
                    Try
                        innertextfeld = xmlchildchildnode.Attributes("Col").Value
                    Catch
                    End Try
                    Try
                        fieldcode = xmlchildchildnode.Attributes("Code").Value
                    Catch
                    End Try
                    Try
                        ' Hidden is converted from text to Boolean. A missing attribute, or text
                        ' that does not convert, falls back to False.
                        hiddenfeldcode = xmlchildchildnode.Attributes("Hidden").Value
                    Catch
                        hiddenfeldcode = False
                    End Try
                    Try
                        innertexttyp = xmlchildchildnode.Attributes("Type").Value
                    Catch
                    End Try
                    Try
                        ' Missing range attributes default to "0", and a rangelow of 0 leaves
                        ' values unchanged in getelement and addentry. Range text that is not
                        ' numeric makes the CInt calls below throw, outside any Try.
                        rangeHighcode = xmlchildchildnode.Attributes("RangeHigh").Value
                    Catch
                        rangeHighcode = "0"
                    End Try
                    Try
                        rangeLowcode = xmlchildchildnode.Attributes("RangeLow").Value
                    Catch
                        rangeLowcode = "0"
                    End Try
                    ' Only the first column whose shortname matches is updated. A Field whose Code
                    ' matches no column changes nothing.
                    For i As Integer = 0 To Me.tbsettings(Me.sortorder(fieldnummer)).feldanzahl - 1
                        If Me.tbsettings(Me.sortorder(fieldnummer)).fields(Me.tbsettings(Me.sortorder(fieldnummer)).sortorder(i)).shortname = fieldcode Then
                            Me.tbsettings(Me.sortorder(fieldnummer)).fields(Me.tbsettings(Me.sortorder(fieldnummer)).sortorder(i)).name = innertextfeld
                            Me.tbsettings(Me.sortorder(fieldnummer)).fields(Me.tbsettings(Me.sortorder(fieldnummer)).sortorder(i)).key = hiddenfeldcode
                            Me.tbsettings(Me.sortorder(fieldnummer)).fields(Me.tbsettings(Me.sortorder(fieldnummer)).sortorder(i)).type = innertexttyp
                            Me.tbsettings(Me.sortorder(fieldnummer)).fields(Me.tbsettings(Me.sortorder(fieldnummer)).sortorder(i)).rangehigh = CInt(rangeHighcode)
                            Me.tbsettings(Me.sortorder(fieldnummer)).fields(Me.tbsettings(Me.sortorder(fieldnummer)).sortorder(i)).rangelow = CInt(rangeLowcode)
                            Exit For
                        End If
                    Next
                    feldnummer += 1
                Next
            Next
            tabellennummer += 1
        Next
        ' Both readers end here, so the main form is notified only after names, keys and ranges
        ' are in place.
        My.Forms.Main.doafterloading()
    End Sub

    Public Sub sortdbtables()
        Dim interimvalue As Integer
        ' Sorts the display order of tables by lower-cased name. After a swap, i is set to 0 and
        ' the loop increment resumes at 1, so scanning restarts from the top until a full pass
        ' finds no pair out of order. Only sortorder changes, so writefifadbfromstructure, which
        ' walks tbsettings directly, still writes tables in file order.
        For i As Integer = 1 To Me.tabanzahl - 1
            If (Me.tbsettings(Me.sortorder(i)).name.ToLower < Me.tbsettings(Me.sortorder(i - 1)).name.ToLower) Then
                interimvalue = Me.sortorder(i)
                Me.sortorder(i) = Me.sortorder(i - 1)
                Me.sortorder(i - 1) = interimvalue
                i = 0
            End If
        Next
        For i As Integer = 0 To Me.tabanzahl - 1
            ' Columns use the same restart-on-swap sort. A key column moves ahead of a non-key one
            ' before it, and a column moves ahead of a non-key column with a greater name. Nothing
            ' moves past an earlier key column, so key columns end up first in their existing
            ' order, followed by the rest sorted by name.
            For c As Integer = 1 To Me.tbsettings(Me.sortorder(i)).feldanzahl - 1
                If (Me.tbsettings(Me.sortorder(i)).fields(Me.tbsettings(Me.sortorder(i)).sortorder(c)).key And Not Me.tbsettings(Me.sortorder(i)).fields(Me.tbsettings(Me.sortorder(i)).sortorder(c - 1)).key) Or
                    (Me.tbsettings(Me.sortorder(i)).fields(Me.tbsettings(Me.sortorder(i)).sortorder(c)).name.ToLower < Me.tbsettings(Me.sortorder(i)).fields(Me.tbsettings(Me.sortorder(i)).sortorder(c - 1)).name.ToLower And Not Me.tbsettings(Me.sortorder(i)).fields(Me.tbsettings(Me.sortorder(i)).sortorder(c - 1)).key) Then
                    interimvalue = Me.tbsettings(Me.sortorder(i)).sortorder(c)
                    Me.tbsettings(Me.sortorder(i)).sortorder(c) = Me.tbsettings(Me.sortorder(i)).sortorder(c - 1)
                    Me.tbsettings(Me.sortorder(i)).sortorder(c - 1) = interimvalue
                    c = 0
                End If
            Next
        Next
    End Sub

    Public Sub readDB()
        ' Loads the file as 32-bit words. fifadbar(e) gets the little-endian Int32 at byte 4·e as
        ' unpadded lowercase hex, which fifadb later finds by byte address. The array is sized by
        ' the byte count, so slots past the last word stay empty.
        ReDim Me.fifadbar(My.Computer.FileSystem.GetFileInfo(Me.filename).Length)
        Dim readhexstring As Object
        Dim dbdateninzelpositionierung As Long
        Dim e As Integer
        Dim tabcodeoffset As Integer = 4
        Dim r = New System.IO.FileStream(Me.filename, IO.FileMode.Open, IO.FileAccess.Read)
        Dim reader As New System.IO.BinaryReader(r, System.Text.Encoding.UTF8)
        dbdateninzelpositionierung = 4
        e = 0
        Dim fehlerauslesen As Integer = 4
        Dim bitstartzugriff As Integer = 0
        ' Last word index: for a 16-byte file, (16 + 4) / 4 - 2 = 3, so words 0 to 3 are read. A
        ' read past the end stops the loop, so a trailing partial word is not stored.
        Dim maxengry = ((My.Computer.FileSystem.GetFileInfo(Me.filename).Length + 4) / 4) - 2
        For e = bitstartzugriff To maxengry
            Try
                readhexstring = IntToHex(reader.ReadInt32)
                Me.fifadbar(e) = readhexstring
            Catch ex As Exception
                Exit For
            End Try

        Next
        reader.Close()
        Me.savedbfilestarting = HexToInt(fifadb(0))
        ' Byte 0x10 (16) holds the table count. Directory entries follow in 8-byte steps, each a
        ' four-character name with its start offset four bytes later.
        Dim tabellentest As String = "00000010"
        Dim tabanzahl As Integer = 0
        Dim a As Integer
        Dim b As Integer = 0
        Dim element As String
        Dim ad As Integer
        Dim mainenty As Integer = 24
        Dim s, z, y, x, e_, u, l, h, c, m As Integer
        tabanzahl = HexToInt(fifadb(tabellentest))
        Dim dbbytes As Long = CLng(Me.fifadbar.Length) * 4
        ' Rejects a table count whose 8-byte directory entries could not fit, before any array is
        ' sized from it. The InvalidDataException reaches the caller.
        If Not CountFits(tabanzahl, 8, dbbytes) Then Throw New System.IO.InvalidDataException()
        My.Forms.Main.progressbarmaximum = tabanzahl
        My.Forms.Main.dobeforeloading()
        ReDim Me.tbsettings(tabanzahl)
        ReDim Me.sortorder(tabanzahl)
        For a = 0 To tabanzahl - 1
            Me.sortorder(a) = a
        Next
        Me.tabanzahl = tabanzahl
        For a = 0 To tabanzahl - 1
            ' The name word was read as a little-endian integer, so ReverseHex restores file byte
            ' order before HexToString makes four characters. The first name is at byte 24, the
            ' next at 32, and so on.
            element = HexToString(ReverseHex(fifadb(IntToHex(HexToInt(tabellentest) + 8))))
            Me.tbsettings(Me.sortorder(a)) = New DbTab
            Me.tbsettings(Me.sortorder(a)).name = element
            Me.tbsettings(Me.sortorder(a)).shortname = element
            tabellentest = IntToHex(HexToInt(tabellentest) + 8)
            ' The directory stores each table start relative to the table data. That data follows
            ' the 24-byte header, 8 bytes per directory entry and one 4-byte word. With 2 tables
            ' and a stored 0, the table begins at 0 + 24 + 16 + 4 = 44.
            ad = HexToInt(fifadb(IntToHex(HexToInt(tabellentest) + dbdateninzelpositionierung + 0))) + mainenty + (tabanzahl * 8) + tabcodeoffset
            Me.tbsettings(Me.sortorder(a)).startadresse = ad
            s = a
            ' The record count is the low 16 bits of the word at table offset 16, taken as its
            ' last four hex digits. Shorter words fall to the branches below, and an empty word
            ' gives 0.
            If fifadb(IntToHex(ad + 16)).Length >= 4 Then
                z = HexToInt(fifadb(IntToHex(ad + 16)).Substring(fifadb(IntToHex(ad + 16)).Length - 4, 4))
            Else
                If fifadb(IntToHex(ad + 16)).Length >= 2 Then
                    z = HexToInt(fifadb(IntToHex(ad + 16)).Substring(fifadb(IntToHex(ad + 16)).Length - 2, 1))
                Else
                    If fifadb(IntToHex(ad + 16)).Length >= 1 Then
                        z = HexToInt(fifadb(IntToHex(ad + 16)).Substring(fifadb(IntToHex(ad + 16)).Length - 1, 1))
                    Else
                        z = 0
                    End If
                End If

            End If
            Me.tbsettings(Me.sortorder(s)).inhaltanzahl = z
            ' Header words relative to ad: 0 readunknowninteger1, 4 recordsize, 8 eintragslength,
            ' 12 stringlength, 16 the record count, 20 readunknowninteger2, 24 feldanzahl, 28
            ' readunknowninteger3, 32 the header CRC word, 36 the first column descriptor. For the
            ' three readunknowninteger words only the low 16 bits are kept.
            Me.tbsettings(Me.sortorder(a)).readunknowninteger1 = HexToInt(fifadb(IntToHex(ad + 0)).PadLeft(8, "0").Substring(4, 4))
            Me.tbsettings(Me.sortorder(a)).recordsize = HexToInt(fifadb(IntToHex(ad + 4)))
            Me.tbsettings(Me.sortorder(a)).eintragslength = HexToInt(fifadb(IntToHex(ad + 8)))
            Me.tbsettings(Me.sortorder(a)).feldanzahl = HexToInt(fifadb(IntToHex(ad + 24)))
            ' Each column descriptor is 16 bytes, so a field count whose descriptors could not fit
            ' is rejected before arrays are sized from it.
            If Not CountFits(Me.tbsettings(Me.sortorder(a)).feldanzahl, 16, dbbytes) Then Throw New System.IO.InvalidDataException()
            Me.tbsettings(Me.sortorder(a)).crcheaderoffset = ad + 32
            Me.tbsettings(Me.sortorder(a)).stringlength = HexToInt(fifadb(IntToHex(ad + 12)))
            Me.tbsettings(Me.sortorder(a)).readunknowninteger2 = HexToInt(fifadb(IntToHex(ad + 20)).PadLeft(8, "0").Substring(4, 4))
            Me.tbsettings(Me.sortorder(a)).readunknowninteger3 = HexToInt(fifadb(IntToHex(ad + 28)).PadLeft(8, "0").Substring(4, 4))

            e_ = 0
            ' Pads the record length up to the next multiple of 32 bits: 70 becomes 70 + 26 = 96,
            ' while 64 stays 64. eintragsende is the padded length times the record count, which
            ' is the bit size of the record block.
            If Not (Me.tbsettings(Me.sortorder(a)).eintragslength / 32) Mod 1 = 0 Then e_ = ((Math.Floor(Me.tbsettings(Me.sortorder(a)).eintragslength / 32)) + 1) * 32 - Me.tbsettings(Me.sortorder(a)).eintragslength

            Me.tbsettings(Me.sortorder(a)).eintragsende = (Me.tbsettings(Me.sortorder(a)).eintragslength + e_) * Me.tbsettings(Me.sortorder(a)).inhaltanzahl
            ReDim Me.tbsettings(Me.sortorder(a)).fields(Me.tbsettings(Me.sortorder(a)).feldanzahl)

            ad = ad + 36
            ReDim Me.tbsettings(Me.sortorder(a)).sortorder(Me.tbsettings(Me.sortorder(a)).feldanzahl)

            For y = 0 To Me.tbsettings(Me.sortorder(a)).feldanzahl - 1
                Me.tbsettings(Me.sortorder(a)).sortorder(y) = y
            Next

            l = 0
            u = 0
            y = 0
            c = 0
            b = 0
            ' Walks the descriptors one word at a time, with l cycling 0 to 3 inside each 16-byte
            ' descriptor: type id, bit offset in the record, short name, bit width. The column
            ' object is created at the third word, so the width in the fourth goes to the column
            ' just created (u - 1).
            For x = 0 To (Me.tbsettings(Me.sortorder(a)).feldanzahl * 4 * 4) - 4 Step 4
                If l > 3 Then l = 0
                If l = 0 Then c = HexToInt(fifadb(IntToHex(ad + x)))
                If l = 1 Then m = HexToInt(fifadb(IntToHex(ad + x)))
                If l = 2 Then
                    Me.tbsettings(Me.sortorder(a)).fields(Me.tbsettings(Me.sortorder(a)).sortorder(u)) = New DbColumn
                    ReDim Me.tbsettings(Me.sortorder(a)).fields(Me.tbsettings(Me.sortorder(a)).sortorder(u)).inhalt(Me.tbsettings(Me.sortorder(a)).inhaltanzahl)
                    ' The short name word is byte-reversed to file order before it becomes four
                    ' characters, as with table names.
                    Me.tbsettings(Me.sortorder(a)).fields(Me.tbsettings(Me.sortorder(a)).sortorder(u)).shortname = HexToString(bitsumkehren(fifadb(IntToHex(ad + x))))
                    Me.tbsettings(Me.sortorder(a)).fields(Me.tbsettings(Me.sortorder(a)).sortorder(u)).name = HexToString(bitsumkehren(fifadb(IntToHex(ad + x))))
                    Me.tbsettings(Me.sortorder(a)).fields(Me.tbsettings(Me.sortorder(a)).sortorder(u)).nr = u
                    Me.tbsettings(Me.sortorder(a)).fields(Me.tbsettings(Me.sortorder(a)).sortorder(u)).typeid = c
                    Me.tbsettings(Me.sortorder(a)).fields(Me.tbsettings(Me.sortorder(a)).sortorder(u)).startwert = m
                    u += 1
                End If
                If l = 3 Then
                    Me.tbsettings(Me.sortorder(a)).fields(Me.tbsettings(Me.sortorder(a)).sortorder(u - 1)).depthid = HexToInt(fifadb(IntToHex(ad + x)))
                    Me.tbsettings(Me.sortorder(a)).fields(Me.tbsettings(Me.sortorder(a)).sortorder(u - 1)).depth = HexToInt(fifadb(IntToHex(ad + x)))
                    ' Type 13 columns take 32 bits in the record whatever width their descriptor
                    ' states.
                    If Me.tbsettings(Me.sortorder(a)).fields(Me.tbsettings(Me.sortorder(a)).sortorder(u - 1)).typeid = 13 Then Me.tbsettings(Me.sortorder(a)).fields(Me.tbsettings(Me.sortorder(a)).sortorder(u - 1)).depth = 32
                End If
                l += 1
            Next
            ' Reorders columns by bit offset with the same restart-on-swap sort. The loop over h
            ' below then meets columns in packing order, and n can simply add each width.
            For y = 1 To Me.tbsettings(Me.sortorder(a)).feldanzahl - 1
                If Me.tbsettings(Me.sortorder(a)).fields(Me.tbsettings(Me.sortorder(a)).sortorder(y)).startwert < Me.tbsettings(Me.sortorder(a)).fields(Me.tbsettings(Me.sortorder(a)).sortorder(y - 1)).startwert Then
                    e = Me.tbsettings(Me.sortorder(a)).sortorder(y)
                    Me.tbsettings(Me.sortorder(a)).sortorder(y) = Me.tbsettings(Me.sortorder(a)).sortorder(y - 1)
                    Me.tbsettings(Me.sortorder(a)).sortorder(y - 1) = e
                    y = 0
                End If
            Next
            ' Record data starts right after the descriptors. m is that start as a bit address,
            ' and fifadbschreiben reuses it through eintragsstartadresse.
            ad = ad + (Me.tbsettings(Me.sortorder(a)).feldanzahl * 16)
            h = ad
            m = (h * 8)
            Me.tbsettings(Me.sortorder(a)).eintragsstartadresse = m
            Dim eintragsbits As Integer = 0

            ' eintragsbits is the sum of column widths, the bits one record packs. carrybits
            ' rounds it up to whole bytes to bound the words read per record.
            For e_ = 0 To Me.tbsettings(Me.sortorder(a)).feldanzahl - 1
                eintragsbits += Me.tbsettings(Me.sortorder(a)).fields(Me.tbsettings(Me.sortorder(a)).sortorder(e_)).depth
            Next
            Me.tbsettings(Me.sortorder(a)).eintragsgesamtlaenge = eintragsbits
            Dim carrybits As Double = Math.Ceiling(eintragsbits / 8)
            Dim entryinhalt As String
            For c = 0 To z - 1
                entryinhalt = ""
                Dim bitreihefolge As String
                Dim bitreihenfolgezeichen As Integer = 0
                Dim addlength As Integer = 0
                Dim enteintstart As String = ""
                ' Records start on 32-bit boundaries: addlength lifts m to the next multiple of
                ' 32, and the words are read from byte (m + addlength) / 8.
                If Not (m / 32) Mod 1 = 0 Then addlength = ((Math.Floor(m / 32)) + 1) * 32 - m
                ' Each word is padded to eight digits, since the pair reversal needs whole words,
                ' and is byte-reversed so the hex runs in file byte order.
                For b = 0 To carrybits Step 4
                    bitreihenfolgezeichen = b
                    enteintstart = fifadb(IntToHex(Math.Ceiling((m + addlength) / 8) + b))
                    While enteintstart.Length < 8
                        enteintstart = "0" & enteintstart
                    End While
                    enteintstart = bitsumkehren(enteintstart)
                    entryinhalt += enteintstart
                Next
                bitreihefolge = ""
                ' Swaps the two digits of every byte. The next loops turn each digit into four
                ' bits and reverse each group. Together this reverses every byte, so the stream
                ' lists each byte least significant bit first. Example: byte 01 becomes "10", then
                ' "0001 0000", then "1000 0000".
                For y = 0 To entryinhalt.Length - 2 Step 2
                    bitreihefolge &= entryinhalt.Substring(y + 1, 1) & entryinhalt.Substring(y, 1)
                Next
                entryinhalt = bitreihefolge

                bitreihenfolgezeichen += 4
                Dim enteintbitsstart As String = ""
                Dim enteintbits As String = ""
                For l = 0 To entryinhalt.Length - 1
                    enteintbits = System.Convert.ToString(HexToInt(entryinhalt.Substring(l, 1)), 2)
                    While enteintbits.Length < 4
                        enteintbits = "0" & enteintbits
                    End While
                    For y = 0 To enteintbits.Length - 1
                        enteintbitsstart &= enteintbits.Substring(y, 1)
                    Next
                Next
                Dim n As Integer = 0
                Dim inhalt As String = ""
                Dim outstring As String = ""
                For y = 0 To enteintbitsstart.Length - 4 Step 4
                    outstring &= enteintbitsstart.Substring(y + 3, 1) & enteintbitsstart.Substring(y + 2, 1) & enteintbitsstart.Substring(y + 1, 1) & enteintbitsstart.Substring(y + 0, 1)
                Next
                enteintbitsstart = outstring

                'Reihenfolge der Bits umcodieren
                For h = 0 To Me.tbsettings(Me.sortorder(a)).feldanzahl - 1
                    entryinhalt = IntToHex(Math.Ceiling((m + addlength) / 8) + (4 * h))
                    ' n is the running bit offset from the record start and e the width, 32 for
                    ' type 13. Reversing the slice puts its most significant bit first for
                    ' BinaryToInt. For the first record the offset is kept as startposition, which
                    ' fifadbschreiben uses to find the column in any record.
                    e = Me.tbsettings(Me.sortorder(a)).fields(Me.tbsettings(Me.sortorder(a)).sortorder(h)).depth
                    If Me.tbsettings(Me.sortorder(a)).fields(Me.tbsettings(Me.sortorder(a)).sortorder(h)).typeid = 13 Then e = 32
                    enteintbits = enteintbitsstart.Substring(n, e)
                    bitreihefolge = ""
                    For y = enteintbits.Length - 1 To 0 Step -1
                        bitreihefolge &= enteintbits.Substring(y, 1)
                    Next
                    enteintbits = bitreihefolge
                    If c = 0 Then
                        Me.tbsettings(Me.sortorder(a)).fields(Me.tbsettings(Me.sortorder(a)).sortorder(h)).startposition = n
                    End If
                    n += e

                    ' The type id picks the decoding. Types 3, 4 and any unlisted type become
                    ' integers, type 0 is text stored inside the record, and types 13 and 14 point
                    ' into the string block after the records.
                    Select Case Me.tbsettings(Me.sortorder(a)).fields(Me.tbsettings(Me.sortorder(a)).sortorder(h)).typeid
                        Case 3
                            enteintbits = BinaryToInt(enteintbits)
                        Case 0
                            ' For type 0 the slice is reversed back, then the bits inside each
                            ' nibble and the nibbles inside each byte are reordered. Each byte
                            ' then reads most significant bit first, in file order.
                            bitreihefolge = ""
                            For y = enteintbits.Length - 1 To 0 Step -1
                                bitreihefolge &= enteintbits.Substring(y, 1)
                            Next
                            outstring = ""
                            For y = 0 To bitreihefolge.Length - 4 Step 4
                                outstring &= bitreihefolge.Substring(y + 3, 1) & bitreihefolge.Substring(y + 2, 1) & bitreihefolge.Substring(y + 1, 1) & bitreihefolge.Substring(y + 0, 1)
                            Next
                            bitreihefolge = ""
                            For y = 0 To outstring.Length - 8 Step 8
                                bitreihefolge &= outstring.Substring(y + 4, 4) & outstring.Substring(y, 4)
                            Next
                            enteintbits = bitreihefolge
                            Dim textinhalt As String = ""
                            inhalt = ""
                            ' Decodes byte by byte. A byte whose hex starts with "c" is joined
                            ' with the next byte so HexToString can decode a two-byte UTF-8
                            ' sequence. A byte below 16 has a one-digit hex form, which
                            ' HexToString turns into nothing, so zero padding disappears.
                            For y = 0 To enteintbits.Length - 8 Step 8
                                inhalt = IntToHex(BinaryToInt(enteintbits.Substring(y, 8)))
                                If inhalt.ToLower.Substring(0, 1) = "c" Then
                                    If enteintbits.Length > (y + 8) Then
                                        inhalt &= IntToHex(BinaryToInt(enteintbits.Substring(y + 8, 8)))
                                        y += 8
                                    End If
                                End If
                                textinhalt &= HexToString(inhalt)
                            Next
                            enteintbits = textinhalt
                        Case 4
                            enteintbits = BinaryToInt(enteintbits)
                        Case 13, 14
                            ' A zero value clears stringtypecompressed for the whole table. This
                            ' value and later string values of the table then take the
                            ' uncompressed branch.
                            If BinaryToInt(enteintbits) = 0 Then
                                Me.tbsettings(Me.sortorder(a)).stringtypecompressed = False
                            End If
                            If Me.tbsettings(Me.sortorder(a)).stringtypecompressed Then
                                ' The string block is read once per table, by the first string
                                ' value met; bintreecreated stops later values from reading it
                                ' again. The block starts right after the record block, at bit
                                ' address eintragsstartadresse + eintragsende.
                                If Me.tbsettings(Me.sortorder(a)).bintreecreated = False Then
                                    Me.tbsettings(Me.sortorder(a)).bintreecreated = True
                                    Me.tbsettings(Me.sortorder(a)).bintreestart = Me.tbsettings(Me.sortorder(a)).eintragsstartadresse + Me.tbsettings(Me.sortorder(a)).eintragsende
                                    ' The tree size is read from the word one padded record length
                                    ' past the start of the records and multiplied by 8 into bits.
                                    ' It is checked against the bit size of fifadbar before any
                                    ' array is sized from it.
                                    Me.tbsettings(Me.sortorder(a)).bintreelength = HexToInt(fifadb(IntToHex((Me.tbsettings(Me.sortorder(a)).eintragsstartadresse + (Me.tbsettings(Me.sortorder(a)).eintragsende / Me.tbsettings(Me.sortorder(a)).inhaltanzahl)) / 8))) * 8
                                    If Not CountFits(CLng(Me.tbsettings(Me.sortorder(a)).bintreelength), 1, dbbytes * 8) Then Throw New System.IO.InvalidDataException()
                                    ' Each node gets a branch array and a flag array, both indexed
                                    ' by the bit 0 or 1. A set flag means the branch is a value to
                                    ' emit; otherwise the branch is the index of the next node.
                                    Me.tbsettings(Me.sortorder(a)).bintreeeinzellaenge = (Me.tbsettings(Me.sortorder(a)).bintreelength + 1) / 16
                                    ReDim Me.tbsettings(Me.sortorder(a)).bintree(Me.tbsettings(Me.sortorder(a)).bintreeeinzellaenge)
                                    ReDim Me.tbsettings(Me.sortorder(a)).bintreetype(Me.tbsettings(Me.sortorder(a)).bintreeeinzellaenge)
                                    For e = 0 To Me.tbsettings(Me.sortorder(a)).bintreeeinzellaenge - 1
                                        ReDim Me.tbsettings(Me.sortorder(a)).bintree(e)(2)
                                        ReDim Me.tbsettings(Me.sortorder(a)).bintreetype(e)(2)
                                    Next
                                    Dim inhaltbintrstring(((Me.tbsettings(Me.sortorder(a)).bintreelength + 1) / 16)) As String
                                    Dim binaryzähler As Integer = 0
                                    ' Each 32-bit tree word is one node. Its low four hex digits
                                    ' become branch 0 and its high four branch 1.
                                    For e = 0 To Me.tbsettings(Me.sortorder(a)).bintreelength * 2 - 32 Step 32
                                        Me.tbsettings(Me.sortorder(a)).bintree(binaryzähler)(0) = fifadb(IntToHex((Me.tbsettings(Me.sortorder(a)).bintreestart + e) / 8)).PadLeft(8, "0").Substring(4, 4)
                                        Me.tbsettings(Me.sortorder(a)).bintree(binaryzähler)(1) = fifadb(IntToHex((Me.tbsettings(Me.sortorder(a)).bintreestart + e) / 8)).PadLeft(8, "0").Substring(0, 4)
                                        If Not Me.tbsettings(Me.sortorder(a)).bintree(binaryzähler)(0).Substring(0, 2) = "0x" Then
                                            Me.tbsettings(Me.sortorder(a)).bintreetype(binaryzähler)(0) = True
                                        Else
                                            Me.tbsettings(Me.sortorder(a)).bintree(binaryzähler)(0) = HexToInt(Me.tbsettings(Me.sortorder(a)).bintree(binaryzähler)(0)).ToString
                                            Me.tbsettings(Me.sortorder(a)).bintreetype(binaryzähler)(0) = False
                                        End If
                                        If Not Me.tbsettings(Me.sortorder(a)).bintree(binaryzähler)(1).Substring(0, 2) = "0x" Then
                                            Me.tbsettings(Me.sortorder(a)).bintreetype(binaryzähler)(1) = True
                                        Else
                                            Me.tbsettings(Me.sortorder(a)).bintree(binaryzähler)(1) = HexToInt(Me.tbsettings(Me.sortorder(a)).bintree(binaryzähler)(1)).ToString
                                            Me.tbsettings(Me.sortorder(a)).bintreetype(binaryzähler)(1) = False
                                        End If
                                        binaryzähler += 1
                                    Next
                                    e = Me.tbsettings(Me.sortorder(a)).bintreestart + Me.tbsettings(Me.sortorder(a)).bintreelength - 1
                                    e_ = 0
                                    ' The string area length is padded to a multiple of 32 bits,
                                    ' like the record length. stringend keeps its end as a byte
                                    ' address.
                                    If Me.tbsettings(Me.sortorder(a)).stringlength > 0 Then
                                        If Not Me.tbsettings(Me.sortorder(a)).stringlength / 32 Mod 1 = 0 Then
                                            e_ = ((Math.Floor(Me.tbsettings(Me.sortorder(a)).stringlength / 32)) + 1) * 32 - Me.tbsettings(Me.sortorder(a)).stringlength
                                        End If
                                    End If
                                    Dim stringende As Integer = Me.tbsettings(Me.sortorder(a)).bintreestart + ((Me.tbsettings(Me.sortorder(a)).stringlength + e_) * 8)
                                    Me.tbsettings(Me.sortorder(a)).stringend = stringende / 8
                                    ' Appends the string area as hex in file byte order, starting
                                    ' at the end of the tree. Each word is padded to eight digits
                                    ' and byte-reversed.
                                    For gh As Object = e To stringende Step 32
                                        Me.tbsettings(Me.sortorder(a)).bintreestrings &= fifadb(IntToHex(gh / 8)).PadLeft(8, "0").Substring(6, 2) & fifadb(IntToHex(gh / 8)).PadLeft(8, "0").Substring(4, 2) & fifadb(IntToHex(gh / 8)).PadLeft(8, "0").Substring(2, 2) & fifadb(IntToHex(gh / 8)).PadLeft(8, "0").Substring(0, 2)
                                    Next
                                End If
                                ' The value is a byte offset counted from the tree start.
                                ' Subtracting the tree size in bytes gives the position in
                                ' bintreestrings, doubled because each byte is two hex digits. The
                                ' byte there is the string length, and the compressed bits begin
                                ' with the next byte.
                                Dim lengthinvalue As Integer = BinaryToInt(enteintbits)
                                If lengthinvalue > 0 And ((c < z)) Then
                                    Dim measuringvalue As String = ""
                                    Dim bindigit As String = ""
                                    Dim digit As Integer = 0
                                    Dim bintree1 As Integer = 0
                                    Dim word As String = ""
                                    Dim oldbit As String = ""
                                    bintree1 = 0
                                    Dim compfehler As Boolean = False
                                    Dim wordlength As Integer = HexToInt(Me.tbsettings(Me.sortorder(a)).bintreestrings.Substring(((lengthinvalue - (Me.tbsettings(Me.sortorder(a)).bintreelength / 8))) * 2, 2))
                                    For digit = ((lengthinvalue - (Me.tbsettings(Me.sortorder(a)).bintreelength / 8))) * 2 + 2 To Me.tbsettings(Me.sortorder(a)).bintreestrings.Length - 2 Step 2
                                        Dim binaerebytezahl As Byte = HexToInt(Me.tbsettings(Me.sortorder(a)).bintreestrings.Substring(digit, 2))
                                        ' Bits are taken most significant first, and each bit
                                        ' picks a branch of the current node. A flagged branch
                                        ' appends its four-digit value to word and returns to node
                                        ' 0; any other branch moves to the node it names. Decoding
                                        ' stops once word holds more than wordlength units.
                                        For bit As Integer = 7 To 0 Step -1
                                            bindigit = (binaerebytezahl >> (bit And 7)) And 1
                                            oldbit &= bindigit.ToString
                                            measuringvalue = Me.tbsettings(Me.sortorder(a)).bintree(bintree1)(bindigit)
                                            If Me.tbsettings(Me.sortorder(a)).bintreetype(bintree1)(bindigit) Then
                                                word &= measuringvalue
                                                If word.Length / 4 > wordlength Then
                                                    compfehler = True
                                                    Dim hexstring As String = ""
                                                    Dim wordbuf As String = ""
                                                    ' Turns the units into text. A unit ending in "00"
                                                    ' keeps only its first byte, and a unit starting
                                                    ' with "c" takes the first byte of the next unit so
                                                    ' a two-byte UTF-8 sequence decodes as one
                                                    ' character. The loop stops one unit before the end,
                                                    ' so exactly wordlength units are converted.
                                                    For wortpos As Integer = 0 To word.Length - 5 Step 4
                                                        wordbuf = word.Substring(wortpos, 4)
                                                        If wordbuf.Substring(2, 2) = "00" Then
                                                            wordbuf = wordbuf.Substring(0, 2)
                                                        End If
                                                        If wordbuf.ToLower.Substring(0, 1) = "c" Then
                                                            If word.Length > (wortpos + 4) Then
                                                                wortpos += 4
                                                                wordbuf &= word.Substring(wortpos, 2)
                                                            End If
                                                        End If
                                                        hexstring &= HexToString(wordbuf)
                                                    Next
                                                    word = hexstring
                                                    Exit For
                                                Else
                                                    bintree1 = 0
                                                End If
                                            Else
                                                bintree1 = measuringvalue
                                            End If
                                        Next
                                        If compfehler Then
                                            Exit For
                                        End If
                                    Next
                                    enteintbits = word
                                Else
                                    enteintbits = ""
                                End If
                            Else
                                ' Uncompressed strings: bintreelength is set to 0 and the string
                                ' area is read starting at bintreestart itself.
                                Dim lengthinvalue As Integer = BinaryToInt(enteintbits)
                                If Me.tbsettings(Me.sortorder(a)).bintreecreated = False Then
                                    Me.tbsettings(Me.sortorder(a)).bintreecreated = True
                                    Me.tbsettings(Me.sortorder(a)).bintreestart = Me.tbsettings(Me.sortorder(a)).eintragsstartadresse + Me.tbsettings(Me.sortorder(a)).eintragsende
                                    Me.tbsettings(Me.sortorder(a)).bintreelength = 0
                                    Dim stringstart As Integer = Me.tbsettings(Me.sortorder(a)).bintreestart
                                    Dim stringende As Integer
                                    e_ = 0
                                    If Me.tbsettings(Me.sortorder(a)).stringlength > 0 Then
                                        If Not Me.tbsettings(Me.sortorder(a)).stringlength / 32 Mod 1 = 0 Then
                                            e_ = ((Math.Floor(Me.tbsettings(Me.sortorder(a)).stringlength / 32)) + 1) * 32 - Me.tbsettings(Me.sortorder(a)).stringlength
                                        End If
                                    End If
                                    Me.tbsettings(Me.sortorder(a)).stringend = (Me.tbsettings(Me.sortorder(a)).bintreestart + ((Me.tbsettings(Me.sortorder(a)).stringlength + e_) * 8)) / 8
                                    stringende = Me.tbsettings(Me.sortorder(a)).bintreestart + ((Me.tbsettings(Me.sortorder(a)).stringlength + e_) * 8)
                                    For gh As Object = stringstart To stringende Step 32
                                        Me.tbsettings(Me.sortorder(a)).bintreestrings &= fifadb(IntToHex(gh / 8)).PadLeft(8, "0").Substring(6, 2) & fifadb(IntToHex(gh / 8)).PadLeft(8, "0").Substring(4, 2) & fifadb(IntToHex(gh / 8)).PadLeft(8, "0").Substring(2, 2) & fifadb(IntToHex(gh / 8)).PadLeft(8, "0").Substring(0, 2)
                                    Next

                                End If
                                Dim key As String = Me.tbsettings(Me.sortorder(a)).bintreestrings.Substring(BinaryToInt(enteintbits) * 2, Me.tbsettings(Me.sortorder(a)).bintreestrings.Length - (BinaryToInt(enteintbits) * 2) - 1)
                                If key.Length > 2 Then
                                    Dim varwordcount As Integer = HexToInt(key.Substring(0, 2))
                                    Dim hexword As String = ""
                                    Dim z2 As Integer = 2
                                    ' Collects one byte more than the stated length, and the
                                    ' decoding loop stops one byte before the end. A length of 3
                                    ' therefore collects 4 bytes and decodes 3. Lead bytes
                                    ' starting with "c" are joined with the next byte, as for type
                                    ' 0.
                                    While hexword.Length / 2 <= varwordcount And z2 < key.Length - 2
                                        hexword &= key.Substring(z2, 2)
                                        z2 += 2
                                    End While
                                    Dim hexinput As String = hexword
                                    Dim word As String = ""
                                    Dim decoded As String = ""
                                    For letter As Integer = 0 To hexinput.Length - 3 Step 2
                                        word = hexinput.Substring(letter, 2)
                                        If word.ToLower.Substring(0, 1) = "c" Then
                                            If hexinput.Length > (letter + 2) Then
                                                letter += 2
                                                word &= hexinput.Substring(letter, 2)
                                            End If
                                        End If
                                        decoded &= HexToString(word)
                                    Next
                                    hexword = decoded
                                    enteintbits = hexword
                                End If
                            End If

                        Case Else
                            enteintbits = BinaryToInt(enteintbits)
                    End Select
                    Me.tbsettings(Me.sortorder(a)).fields(Me.tbsettings(Me.sortorder(a)).sortorder(h)).inhalt(c) = enteintbits
                Next

                ' Moves to the next record: the packed bits plus one, plus this record's padding,
                ' and the next pass pads again to 32 bits. Example: from bit 800 with 70 packed
                ' bits, m becomes 871 and is padded to 896. The next record is therefore read from
                ' byte 112, twelve bytes after byte 100.
                m = m + (eintragsbits + 1) + addlength
            Next
            My.Forms.Main.progressbartext = "DB Table: " & element
        Next
        xmltabellennamenlesen()
    End Sub

    Public Function getelement(ByVal TabIndex As Integer, ByVal fieldindex As Integer, ByVal inhaltindex As Integer)
        Dim a As Object
        Dim x As Object
        Dim d As Integer
        ' Stored values are offset by rangelow, and this adds it back for display: a stored 5 with
        ' rangelow 10 returns "15". With rangelow 0 the value comes back as text unchanged. A
        ' non-numeric value with a nonzero rangelow makes CInt throw.
        x = Me.tbsettings(Me.sortorder(TabIndex)).fields(Me.tbsettings(Me.sortorder(TabIndex)).sortorder(fieldindex)).inhalt(inhaltindex)
        If Not Me.tbsettings(Me.sortorder(TabIndex)).fields(Me.tbsettings(Me.sortorder(TabIndex)).sortorder(fieldindex)).rangelow = 0 Then
            d = CInt(x) + Me.tbsettings(Me.sortorder(TabIndex)).fields(Me.tbsettings(Me.sortorder(TabIndex)).sortorder(fieldindex)).rangelow
            x = d.ToString
        End If
        a = x.ToString
        Return a

    End Function
    Public Sub fifadblesen()
        ' Reads the same layout through a stream instead of hex words: header, directory, then per
        ' table a 32-byte header with its CRC word, 16-byte column descriptors, fixed-size
        ' records, an optional string block and a CRC word. BinaryReader reads little-endian, so
        ' no byte reversal is needed.
        Dim s As New System.IO.FileStream(Me.filename, IO.FileMode.Open, IO.FileAccess.Read)
        Dim reader As New System.IO.BinaryReader(s)
        Dim useutf8 As System.Text.Encoding
        ' Bytes 0 to 7 and 8 to 15, then the table count at 16. The word at 20 is skipped below;
        ' WriteAllCrcs stores the checksum of bytes 0 to 19 there.
        Me.savedbfilestarting = reader.ReadInt64
        Me.dbfilesize = reader.ReadInt64
        Me.tabanzahl = reader.ReadInt32
        If Not CountFits(Me.tabanzahl, 8, s.Length) Then
            reader.Close()
            s.Close()
            Throw New System.IO.InvalidDataException()
        End If
        My.Forms.Main.progressbarmaximum = Me.tabanzahl
        My.Forms.Main.dobeforeloading()
        ReDim Me.tbsettings(Me.tabanzahl)
        ReDim Me.sortorder(Me.tabanzahl)
        For a = 0 To tabanzahl - 1
            Me.sortorder(a) = a
        Next
        useutf8 = System.Text.Encoding.UTF8
        reader.ReadUInt32()
        ' Start of table data: 24 header bytes, 8 directory bytes per table and the directory's
        ' 4-byte checksum word. Table start addresses are relative to this point.
        Dim mainenty As Integer = 24 + Me.tabanzahl * 8 + 4
        Dim tabnamenposition, entryoffsetstart, feldnr, zwischenspeicher_integer, c, h_, tw, zwischenspeicher_integer2 As Integer
        Dim erwartungsphase1 As Long
        tabnamenposition = reader.BaseStream.Position
        ' The reader alternates between directory and table body. The directory position is saved
        ' after each entry and restored at the top of the next iteration.
        For tbnr = 0 To Me.tabanzahl - 1
            reader.BaseStream.Position = tabnamenposition
            Dim tbnamebuffer As String = New String(reader.ReadChars(4))
            Me.tbsettings(Me.sortorder(tbnr)) = New DbTab
            Me.tbsettings(Me.sortorder(tbnr)).name = tbnamebuffer
            Me.tbsettings(Me.sortorder(tbnr)).shortname = tbnamebuffer
            'tabellenstartposition wird auslesen
            Me.tbsettings(Me.sortorder(tbnr)).startadresse = reader.ReadUInt32()
            tabnamenposition = reader.BaseStream.Position 'Position für nächste Tabellen namen speichern
            reader.BaseStream.Position = mainenty + Me.tbsettings(Me.sortorder(tbnr)).startadresse ' Starposition von Tabelle einstellen
            Me.tbsettings(Me.sortorder(tbnr)).readunknowninteger1 = reader.ReadInt32
            Me.tbsettings(Me.sortorder(tbnr)).recordsize = reader.ReadInt32 'anzal bytes die der gesamte eintrag einnimt
            Me.tbsettings(Me.sortorder(tbnr)).eintragslength = reader.ReadUInt32 'anzahl bitos ein eintrag benötigt
            Me.tbsettings(Me.sortorder(tbnr)).stringlength = reader.ReadUInt32
            ' The word at table offset 16 is read as two 16-bit halves and the second overwrites
            ' the first, so the record count comes from bytes 18 and 19.
            Me.tbsettings(Me.sortorder(tbnr)).inhaltanzahl = reader.ReadUInt16
            Me.tbsettings(Me.sortorder(tbnr)).inhaltanzahl = reader.ReadUInt16
            Me.tbsettings(Me.sortorder(tbnr)).readunknowninteger2 = reader.ReadInt32
            Me.tbsettings(Me.sortorder(tbnr)).feldanzahl = reader.ReadInt32
            If Not CountFits(Me.tbsettings(Me.sortorder(tbnr)).feldanzahl, 16, s.Length) Then
                reader.Close()
                s.Close()
                Throw New System.IO.InvalidDataException()
            End If
            Me.tbsettings(Me.sortorder(tbnr)).readunknowninteger3 = reader.ReadInt32
            ' Absolute position of the header CRC word. WriteAllCrcs ends the table's first
            ' checksum region there.
            Me.tbsettings(Me.sortorder(tbnr)).crcheaderoffset = reader.BaseStream.Position
            reader.ReadUInt32()
            ReDim Me.tbsettings(Me.sortorder(tbnr)).fields(Me.tbsettings(Me.sortorder(tbnr)).feldanzahl)
            ReDim Me.tbsettings(Me.sortorder(tbnr)).sortorder(Me.tbsettings(Me.sortorder(tbnr)).feldanzahl)
            For c = 0 To Me.tbsettings(Me.sortorder(tbnr)).feldanzahl - 1
                Me.tbsettings(Me.sortorder(tbnr)).sortorder(c) = c
            Next
            My.Forms.Main.dowhileloading(tbnamebuffer)
            For feldnr = 0 To Me.tbsettings(Me.sortorder(tbnr)).feldanzahl - 1
                Me.tbsettings(Me.sortorder(tbnr)).fields(Me.tbsettings(Me.sortorder(tbnr)).sortorder(feldnr)) = New DbColumn
                ReDim Me.tbsettings(Me.sortorder(tbnr)).fields(Me.tbsettings(Me.sortorder(tbnr)).sortorder(feldnr)).inhalt(Me.tbsettings(Me.sortorder(tbnr)).inhaltanzahl)
                Me.tbsettings(Me.sortorder(tbnr)).fields(Me.tbsettings(Me.sortorder(tbnr)).sortorder(feldnr)).typeid = reader.ReadInt32                             'Type ID regelt das lesen und später das schreiben der daten
                Me.tbsettings(Me.sortorder(tbnr)).fields(Me.tbsettings(Me.sortorder(tbnr)).sortorder(feldnr)).startwert = reader.ReadInt32
                Me.tbsettings(Me.sortorder(tbnr)).fields(Me.tbsettings(Me.sortorder(tbnr)).sortorder(feldnr)).shortname = New String(reader.ReadChars(4))
                Me.tbsettings(Me.sortorder(tbnr)).fields(Me.tbsettings(Me.sortorder(tbnr)).sortorder(feldnr)).depthid = reader.ReadInt32 'node_length ID
                Me.tbsettings(Me.sortorder(tbnr)).fields(Me.tbsettings(Me.sortorder(tbnr)).sortorder(feldnr)).depth = Me.tbsettings(Me.sortorder(tbnr)).fields(Me.tbsettings(Me.sortorder(tbnr)).sortorder(feldnr)).depthid
                ' String columns hold a 32-bit offset in the record. Their column numbers are
                ' collected in compresstefelder, in descriptor order, for the string pass below.
                If Me.tbsettings(Me.sortorder(tbnr)).fields(Me.tbsettings(Me.sortorder(tbnr)).sortorder(feldnr)).typeid = 13 Or Me.tbsettings(Me.sortorder(tbnr)).fields(Me.tbsettings(Me.sortorder(tbnr)).sortorder(feldnr)).typeid = 14 Then
                    Me.tbsettings(Me.sortorder(tbnr)).fields(Me.tbsettings(Me.sortorder(tbnr)).sortorder(feldnr)).depth = 32
                    ReDim Preserve Me.tbsettings(Me.sortorder(tbnr)).compresstefelder(Me.tbsettings(Me.sortorder(tbnr)).compresstefelder.Length + 1)
                    Me.tbsettings(Me.sortorder(tbnr)).compresstefelder(Me.tbsettings(Me.sortorder(tbnr)).anzahlstringfields) = feldnr
                    Me.tbsettings(Me.sortorder(tbnr)).anzahlstringfields += 1
                End If
            Next

            Dim bintreebegin As Boolean = False
            Dim stringstarten As Boolean = False
            For zähl = 0 To Me.tbsettings(Me.sortorder(tbnr)).inhaltanzahl - 1
                ' erwartungsphase1 marks the record start. Each column seeks from it by its bit
                ' offset divided by 8, and after all columns the reader jumps to start +
                ' recordsize, so column order does not matter.
                erwartungsphase1 = reader.BaseStream.Position
                For feldnr = 0 To Me.tbsettings(Me.sortorder(tbnr)).feldanzahl - 1
                    entryoffsetstart = Math.Floor(Me.tbsettings(Me.sortorder(tbnr)).fields(Me.tbsettings(Me.sortorder(tbnr)).sortorder(feldnr)).startwert / 8)
                    Select Case Me.tbsettings(Me.sortorder(tbnr)).fields(Me.tbsettings(Me.sortorder(tbnr)).sortorder(feldnr)).typeid
                        Case 3
                            reader.BaseStream.Position = erwartungsphase1 + entryoffsetstart
                            zwischenspeicher_integer = reader.ReadByte
                            ' Reads depthid bits least significant first, starting at bit
                            ' startwert mod 8 and moving into the next byte after bit 7. Example:
                            ' offset 13 with width 5 reads bits 5 to 7 of byte 1, then bits 0 and
                            ' 1 of byte 2; the k-th bit read becomes bit k of the result.
                            c = Me.tbsettings(Me.sortorder(tbnr)).fields(Me.tbsettings(Me.sortorder(tbnr)).sortorder(feldnr)).startwert Mod 8
                            h_ = 0
                            tw = 0
                            zwischenspeicher_integer2 = 0
                            While tw < Me.tbsettings(Me.sortorder(tbnr)).fields(Me.tbsettings(Me.sortorder(tbnr)).sortorder(feldnr)).depthid
                                zwischenspeicher_integer2 = 1
                                If (zwischenspeicher_integer And 1 << c) = 0 Then zwischenspeicher_integer2 = 0
                                h_ += zwischenspeicher_integer2 << tw
                                c += 1
                                If c = 8 Then
                                    zwischenspeicher_integer = reader.ReadByte
                                    c = 0
                                End If
                                tw += 1
                            End While

                            Me.tbsettings(Me.sortorder(tbnr)).fields(Me.tbsettings(Me.sortorder(tbnr)).sortorder(feldnr)).inhalt(zähl) = h_
                        Case 4
                            reader.BaseStream.Position = erwartungsphase1 + entryoffsetstart
                            Me.tbsettings(Me.sortorder(tbnr)).fields(Me.tbsettings(Me.sortorder(tbnr)).sortorder(feldnr)).inhalt(zähl) = reader.ReadSingle
                        Case 0
                            reader.BaseStream.Position = erwartungsphase1 + entryoffsetstart
                            ' Fixed-width text takes depthid / 8 bytes, cut at the first zero byte
                            ' and decoded as UTF-8. With no zero byte the whole width is used.
                            Dim stringbyte As Integer = Math.Floor(Me.tbsettings(Me.sortorder(tbnr)).fields(Me.tbsettings(Me.sortorder(tbnr)).sortorder(feldnr)).depthid / 8)
                            Dim data() As Byte = reader.ReadBytes(stringbyte)
                            Dim checklauf As Integer = 0
                            For checklauf = 0 To stringbyte - 1
                                If data(checklauf) = 0 Then Exit For
                            Next
                            Me.tbsettings(Me.sortorder(tbnr)).fields(Me.tbsettings(Me.sortorder(tbnr)).sortorder(feldnr)).inhalt(zähl) = useutf8.GetString(data, 0, checklauf)
                        Case 13, 14
                            bintreebegin = True
                            reader.BaseStream.Position = erwartungsphase1 + entryoffsetstart
                            Me.tbsettings(Me.sortorder(tbnr)).fields(Me.tbsettings(Me.sortorder(tbnr)).sortorder(feldnr)).inhalt(zähl) = reader.ReadInt32
                            ' -1 means the record has no string. When the first record holds -1
                            ' and the second does not, the second record's value becomes
                            ' bintreelength; this is the only place the method sets it.
                            If Me.tbsettings(Me.sortorder(tbnr)).fields(Me.tbsettings(Me.sortorder(tbnr)).sortorder(feldnr)).inhalt(zähl) = -1 And zähl = 0 Then stringstarten = True
                            If Me.tbsettings(Me.sortorder(tbnr)).fields(Me.tbsettings(Me.sortorder(tbnr)).sortorder(feldnr)).inhalt(zähl) <> -1 And zähl = 1 And stringstarten Then
                                Me.tbsettings(Me.sortorder(tbnr)).bintreelength = Me.tbsettings(Me.sortorder(tbnr)).fields(Me.tbsettings(Me.sortorder(tbnr)).sortorder(feldnr)).inhalt(zähl)
                            End If
                        Case Else
                    End Select
                Next
                reader.BaseStream.Position = erwartungsphase1 + Me.tbsettings(Me.sortorder(tbnr)).recordsize
            Next
            'ab hier string auslesen

            If Me.tbsettings(Me.sortorder(tbnr)).inhaltanzahl > 0 And Me.tbsettings(Me.sortorder(tbnr)).anzahlstringfields > 0 Then
                ' temprer is the start of the string block right after the last record. String
                ' offsets in the records count from here.
                Dim temprer As Long = reader.BaseStream.Position
                If Not CountFits(CLng(Me.tbsettings(Me.sortorder(tbnr)).bintreelength), 1, s.Length - temprer) Then
                    reader.Close()
                    s.Close()
                    Throw New System.IO.InvalidDataException()
                End If
                ReDim Me.tbsettings(Me.sortorder(tbnr)).bintree(Me.tbsettings(Me.sortorder(tbnr)).bintreelength)
                ReDim Me.tbsettings(Me.sortorder(tbnr)).bintreetype(Me.tbsettings(Me.sortorder(tbnr)).bintreelength)
                ' Reads bintreelength / 2 nodes of two 16-bit values each. Every value is kept as
                ' four hex digits and flagged in bintreetype: a flagged branch yields an output
                ' byte, an unflagged one names the next node.
                For bintreepos As Double = 0 To Me.tbsettings(Me.sortorder(tbnr)).bintreelength / 2 - 1
                    ReDim Me.tbsettings(Me.sortorder(tbnr)).bintree(bintreepos)(2)
                    ReDim Me.tbsettings(Me.sortorder(tbnr)).bintreetype(bintreepos)(2)
                    Me.tbsettings(Me.sortorder(tbnr)).bintree(bintreepos)(0) = IntToHex(reader.ReadUInt16).PadLeft(4, "0")
                    Me.tbsettings(Me.sortorder(tbnr)).bintree(bintreepos)(1) = IntToHex(reader.ReadUInt16).PadLeft(4, "0")
                    If Not Me.tbsettings(Me.sortorder(tbnr)).bintree(bintreepos)(0).Substring(0, 2) = "0x" Then
                        Me.tbsettings(Me.sortorder(tbnr)).bintreetype(bintreepos)(0) = True
                    Else
                        Me.tbsettings(Me.sortorder(tbnr)).bintree(bintreepos)(0) = HexToInt(Me.tbsettings(Me.sortorder(tbnr)).bintree(bintreepos)(0))
                        Me.tbsettings(Me.sortorder(tbnr)).bintreetype(bintreepos)(0) = False
                    End If
                    If Not Me.tbsettings(Me.sortorder(tbnr)).bintree(bintreepos)(1).Substring(0, 2) = "0x" Then
                        Me.tbsettings(Me.sortorder(tbnr)).bintreetype(bintreepos)(1) = True
                    Else
                        Me.tbsettings(Me.sortorder(tbnr)).bintree(bintreepos)(1) = HexToInt(Me.tbsettings(Me.sortorder(tbnr)).bintree(bintreepos)(1))
                        Me.tbsettings(Me.sortorder(tbnr)).bintreetype(bintreepos)(1) = False
                    End If
                Next
                ' For each string column, these arrays keep per record the decoded text and the
                ' bit string it was decoded from.
                For c = 0 To Me.tbsettings(Me.sortorder(tbnr)).anzahlstringfields - 1
                    ReDim Me.tbsettings(Me.sortorder(tbnr)).fields(Me.tbsettings(Me.sortorder(tbnr)).compresstefelder(c)).oldcompressedstring(Me.tbsettings(Me.sortorder(tbnr)).inhaltanzahl)
                    ReDim Me.tbsettings(Me.sortorder(tbnr)).fields(Me.tbsettings(Me.sortorder(tbnr)).compresstefelder(c)).oldcompressedstringbits(Me.tbsettings(Me.sortorder(tbnr)).inhaltanzahl)
                Next
                For zähl = 0 To Me.tbsettings(Me.sortorder(tbnr)).inhaltanzahl - 1
                    reader.BaseStream.Position = temprer
                    Dim zwischenspeicher_laenge As Long = reader.BaseStream.Position
                    Dim bytearraylaenge As Integer = 0
                    For feldnr = 0 To Me.tbsettings(Me.sortorder(tbnr)).anzahlstringfields - 1
                        Dim c_feld As Integer = Me.tbsettings(Me.sortorder(tbnr)).compresstefelder(feldnr)
                        bytearraylaenge = 0
                        ' An offset of -1 leaves the length at 0, which gives an empty value.
                        ' Otherwise the first byte at the offset is the string length in bytes.
                        If Not CInt(Me.tbsettings(Me.sortorder(tbnr)).fields(Me.tbsettings(Me.sortorder(tbnr)).sortorder(c_feld)).inhalt(zähl)) = -1 Then
                            reader.BaseStream.Position = zwischenspeicher_laenge + Me.tbsettings(Me.sortorder(tbnr)).fields(Me.tbsettings(Me.sortorder(tbnr)).sortorder(c_feld)).inhalt(zähl)
                            Select Case Me.tbsettings(Me.sortorder(tbnr)).fields(Me.tbsettings(Me.sortorder(tbnr)).sortorder(c_feld)).typeid
                                Case 13, 14                                           'TYPE 13 and 14: a length byte, as saveentry writes it
                                    bytearraylaenge = reader.ReadByte
                            End Select
                        End If
                        Dim word As Byte()
                        ' Without a tree the bytes follow the length byte as they are. Otherwise
                        ' they are decoded bit by bit.
                        If Me.tbsettings(Me.sortorder(tbnr)).bintreelength = 0 Then
                            Me.tbsettings(Me.sortorder(tbnr)).stringtypecompressed = False
                            word = reader.ReadBytes(bytearraylaenge)
                        Else
                            ReDim word(bytearraylaenge - 1)
                            Dim string_zähler As Integer = 0
                            Dim bintree1 As Integer = 0
                            If Me.tbsettings(Me.sortorder(tbnr)).fields(Me.tbsettings(Me.sortorder(tbnr)).sortorder(c_feld)).inhalt(zähl) <> -1 Then
                                Dim bit As String = ""
                                Do
                                    Dim buchstabe As Byte = reader.ReadByte
                                    ' Bits are taken most significant first, and each picks a
                                    ' branch of the current node. A flagged branch emits one byte,
                                    ' taken from the node value with its two byte halves swapped,
                                    ' and returns to node 0. Decoding ends as soon as the declared
                                    ' byte count is reached, even in the middle of a byte.
                                    For i As Integer = 7 To 0 Step -1
                                        Dim bit2 As Integer = ((buchstabe >> (i And 7)) And 1)
                                        bit &= bit2.ToString
                                        If Me.tbsettings(Me.sortorder(tbnr)).bintreetype(bintree1)(bit2) Then
                                            word(string_zähler) = HexToInt(Me.tbsettings(Me.sortorder(tbnr)).bintree(bintree1)(bit2).Substring(2, 2) & Me.tbsettings(Me.sortorder(tbnr)).bintree(bintree1)(bit2).Substring(0, 2))
                                            string_zähler += 1
                                            If string_zähler = bytearraylaenge Then
                                                Exit For
                                            End If
                                            bintree1 = 0
                                        Else
                                            bintree1 = Me.tbsettings(Me.sortorder(tbnr)).bintree(bintree1)(bit2)
                                        End If
                                    Next
                                Loop While string_zähler < bytearraylaenge
                                Me.tbsettings(Me.sortorder(tbnr)).fields(Me.tbsettings(Me.sortorder(tbnr)).sortorder(c_feld)).oldcompressedstringbits(zähl) = bit
                                Me.tbsettings(Me.sortorder(tbnr)).fields(Me.tbsettings(Me.sortorder(tbnr)).sortorder(c_feld)).oldcompressedstring(zähl) = useutf8.GetString(word)
                            End If
                        End If
                        ' The text replaces the offset in inhalt, so after loading, string columns
                        ' hold text rather than offsets.
                        Me.tbsettings(Me.sortorder(tbnr)).fields(Me.tbsettings(Me.sortorder(tbnr)).sortorder(c_feld)).inhalt(zähl) = useutf8.GetString(word)
                    Next
                Next
                ' The entry CRC word is taken to follow bintreelength bytes after the string block
                ' start. The string texts themselves are reached only by seeking from temprer.
                reader.BaseStream.Position = Me.tbsettings(Me.sortorder(tbnr)).bintreelength + temprer
            End If


            Me.tbsettings(Me.sortorder(tbnr)).crcentryoffset = reader.BaseStream.Position
            reader.ReadUInt32()
            Dim nexttabtablestartpositionzähler As Long
            Try
                reader.BaseStream.Position = tabnamenposition
                reader.ReadUInt32()
                ' The next directory entry's start, made absolute, less four bytes; for the last
                ' table, the file length less four. saveCompleteTable receives this table's words
                ' from its start up to that point. Any exception here is swallowed, and loading
                ' continues with the next table.
                nexttabtablestartpositionzähler = reader.ReadUInt32() + (mainenty - 4)
                If tbnr = Me.tabanzahl - 1 Then nexttabtablestartpositionzähler = s.Length - 4
                reader.BaseStream.Position = mainenty + Me.tbsettings(Me.sortorder(tbnr)).startadresse
                ReDim Me.tbsettings(Me.sortorder(tbnr)).saveCompleteTable(((nexttabtablestartpositionzähler - reader.BaseStream.Position) / 4))
                Dim a0 As Integer = 0
                Do While reader.BaseStream.Position < nexttabtablestartpositionzähler
                    Me.tbsettings(Me.sortorder(tbnr)).saveCompleteTable(a0) = reader.ReadUInt32
                    a0 += 1
                Loop
                reader.BaseStream.Position = nexttabtablestartpositionzähler
            Catch ex As Exception

            End Try
        Next
        reader.Close()
        s.Close()
        xmltabellennamenlesen()
    End Sub
    Public Sub fifadbschreiben(ByVal tableid As Integer, ByVal entryid As Integer, ByVal columnid As Integer, ByVal inhalt As String)
        Dim entrylength As Integer = Me.tbsettings(Me.sortorder(tableid)).eintragsgesamtlaenge
        Dim n As Integer
        Dim u As String
        Dim q As String
        Dim i_command As Integer
        Dim xstring As String
        Dim outstring As String
        Dim byteanzahl_entry As Double = Math.Ceiling(Me.tbsettings(Me.sortorder(tableid)).fields(Me.tbsettings(Me.sortorder(tableid)).sortorder(columnid)).depth / 8)
        ' Bit address of the column in record entryid: the record block start, plus the column's
        ' startposition, plus entryid times the record length rounded up past the next 32-bit
        ' boundary. Example: start 800, startposition 10, entry 2 and 70 bits (stride 96) give 800
        ' + 10 + 192 = 1002.
        Dim entryadresse As Double = Me.tbsettings(Me.sortorder(tableid)).eintragsstartadresse + (Me.tbsettings(Me.sortorder(tableid)).fields(Me.tbsettings(Me.sortorder(tableid)).sortorder(columnid)).startposition) + ((entryid) * (Me.tbsettings(Me.sortorder(tableid)).eintragsgesamtlaenge + ((Math.Floor(Me.tbsettings(Me.sortorder(tableid)).eintragsgesamtlaenge / 32) + 1) * 32 - Me.tbsettings(Me.sortorder(tableid)).eintragsgesamtlaenge)))
        ' The column's bit position inside its byte, which is startposition mod 8.
        Dim anfangsofset As Double = Me.tbsettings(Me.sortorder(tableid)).fields(Me.tbsettings(Me.sortorder(tableid)).sortorder(columnid)).startposition - Math.Floor((Me.tbsettings(Me.sortorder(tableid)).fields(Me.tbsettings(Me.sortorder(tableid)).sortorder(columnid)).startposition / 8)) * 8
        Dim bitstrombereich As String = ""
        u = ""
        n = 0
        Dim n_pos As Integer = 0
        ' Lifts the address to the next 32-bit boundary, as readDB does for record starts. Words
        ' are then read from byte (entryadresse + n_pos) / 8, rounded up.
        If Not (entryadresse / 32) Mod 1 = 0 Then
            n_pos = ((Math.Floor(entryadresse / 32)) + 1) * 32 - entryadresse
        End If
        ' Gathers the words covering the column width. Each is padded to eight digits and
        ' byte-reversed into file order; the loop below then turns every hex digit into four bits,
        ' most significant first.
        For i_command = 0 To byteanzahl_entry Step 4
            n = i_command
            u = fifadb(IntToHex(Math.Ceiling((entryadresse + n_pos) / 8) + i_command))
            While u.Length < 8
                u = "0" & u
            End While
            u = bitsumkehren(u)
            bitstrombereich &= u
        Next
        Dim word As String = ""
        n += 4
        Dim bit2 As String = ""
        Dim bit As String = ""

        For i = 0 To bitstrombereich.Length - 1
            bit = System.Convert.ToString(HexToInt(bitstrombereich.Substring(i, 1)), 2)
            While bit.Length < 4
                bit = "0" & bit
            End While
            For b = 0 To bit.Length - 1
                bit2 &= bit.Substring(b, 1)
            Next
        Next
        q = ""
        xstring = ""
        ' The column's current bits: width depth, starting at anfangsofset, reversed.
        q = bit2.Substring(anfangsofset, Me.tbsettings(Me.sortorder(tableid)).fields(Me.tbsettings(Me.sortorder(tableid)).sortorder(columnid)).depth)
        outstring = ""
        For c = q.Length - 1 To 0 Step -1
            outstring &= q.Substring(c, 1)
        Next
        q = outstring

        Select Case Me.tbsettings(Me.sortorder(tableid)).fields(Me.tbsettings(Me.sortorder(tableid)).sortorder(columnid)).typeid
            ' Type 3: the new value is written as binary, padded to at least 8 digits, into bit2
            ' at anfangsofset. It replaces as many bits as the binary text has and keeps the rest.
            ' Example: value 5 at offset 3 puts "00000101" into bits 3 to 10.
            Case 3
                outstring = ""
                bit = ""
                bit = System.Convert.ToString(CInt(Val(inhalt)), 2)
                While bit.Length < 8
                    bit = "0" & bit
                End While
                outstring = bit
                bit2 = bit2.Substring(0, anfangsofset) & outstring & bit2.Substring(anfangsofset + outstring.Length, bit2.Length - bit2.Substring(0, anfangsofset).Length - outstring.Length)
            Case 0
                outstring = ""
                For c = q.Length - 1 To 0 Step -1
                    outstring &= q.Substring(c, 1)
                Next
                xstring = ""
                For c = 0 To outstring.Length - 5 Step 4
                    xstring &= outstring.Substring(c + 3, 1) & outstring.Substring(c + 2, 1) & outstring.Substring(c + 1, 1) & outstring.Substring(c + 0, 1)
                Next
                outstring = ""
                For c = 0 To xstring.Length - 9 Step 8
                    outstring &= xstring.Substring(c + 4, 4) & xstring.Substring(c, 4)
                Next


                q = outstring

                Dim string1 As String = ""
                Dim string2 As String = ""
                For x = 0 To q.Length - 17 Step 16
                    string2 = IntToHex(BinaryToInt(q.Substring(x, 16)))
                    string1 &= htsutf8(string2)
                Next
                q = string1
            Case 4
                q = BinaryToInt(q)
            Case Else
                q = BinaryToInt(q)
        End Select
        ' Packs the bits back into hex, four at a time, with Hex. Hex gives uppercase digits,
        ' which HexToInt reads just as well.
        bitstrombereich = bit2
        word = ""
        For c = 0 To bitstrombereich.Length - 4 Step 4
            word &= Hex(BinaryToInt(bitstrombereich.Substring(c, 4)))
        Next
        bitstrombereich = word
        ' Each step of 8 hex digits is one word. Its bytes are reversed back to the little-endian
        ' hex readDB stores, and it goes to the fifadbar slot for byte (entryadresse + n_pos) / 8
        ' + w, rounded up, divided by 4 and rounded up again.
        For w As Double = 0 To (Math.Ceiling(Me.tbsettings(Me.sortorder(tableid)).fields(Me.tbsettings(Me.sortorder(tableid)).sortorder(columnid)).depth / 8)) / 8 Step 8
            n = w
            u = bitstrombereich.Substring(w, 8)
            word = ""
            For wx = u.Length - 2 To 0 Step -2
                word &= u.Substring(wx, 2)
            Next
            u = word
            fifadbar(Math.Ceiling(HexToInt(IntToHex(Math.Ceiling((entryadresse + n_pos) / 8) + w)) / 4)) = u
        Next

    End Sub
    Public Sub savedb()
        ' Keeps a single backup: an existing .old file is deleted and the current file is renamed
        ' to .old. A failed rename is ignored and the write still goes ahead.
        If Not Dir(Me.filename & ".old") = "" Then Kill(Me.filename & ".old")
        Try
            Rename(Me.filename, Me.filename & ".old")
        Catch
        End Try
        My.Forms.Main.progressbarmaximum = Me.tabanzahl
        My.Forms.Main.dobeforesaving()
        writefifadbfromstructure()
        My.Forms.Main.doaftersaving()
    End Sub

    Public Sub writefifadbfromstructure()
        Dim z, f As Integer
        Dim tabstartadrlength As Long
        ' Rebuilds the file from tbsettings. It writes the header, then the directory with zero
        ' start placeholders, then each table through its own save. It then patches the size and
        ' the starts, and computes the checksums on the closed file last.
        If Not Dir(Me.filename) = "" Then Kill(Me.filename)
        Dim fs As New System.IO.FileStream(Me.filename, IO.FileMode.Create, IO.FileAccess.ReadWrite)
        Dim br As New System.IO.BinaryWriter(fs)
        br.Write(Me.savedbfilestarting)
        tabstartadrlength = br.BaseStream.Position
        ' Size placeholder, patched once every table is written.
        br.Write(Convert.ToInt64(0))
        br.Write(Convert.ToInt32(Me.tabanzahl))
        br.Write(Convert.ToInt32(0))
        ' Position of the first directory start field: the first name takes bytes 24 to 27, so its
        ' start goes at 28, and each later start 8 bytes on.
        Dim tabellenstartposadr As Long = br.BaseStream.Position + 4
        ' Entries are written in storage order so they match the bodies below. The layout depends
        ' on each shortname being four bytes long; any other length shifts every later entry.
        For z = 0 To Me.tabanzahl - 1
            br.Write(Me.tbsettings(z).shortname.ToCharArray)
            br.Write((Convert.ToInt32(0)))
        Next
        ' Slot for the directory checksum, filled by WriteAllCrcs. Table data starts right after
        ' it, at tabndbstart.
        br.Write(Convert.ToInt32(0))
        Dim tabndbstart As Long = br.BaseStream.Position
        For f = 0 To Me.tabanzahl - 1
            My.Forms.Main.dowhilesaving(Me.tbsettings(f).name)
            ' Starts are stored relative to tabndbstart, matching how both readers add mainenty.
            Me.tbsettings(f).startadresse = br.BaseStream.Position - tabndbstart
            Me.tbsettings(f).save(br, f, Me)
        Next
        Me.dbfilesize = br.BaseStream.Position
        br.BaseStream.Position = tabstartadrlength
        br.Write(Convert.ToInt64(Me.dbfilesize))
        br.BaseStream.Position = tabellenstartposadr
        ' Writes each start into its directory entry. The 4-byte skip steps over the next entry's
        ' name.
        For f = 0 To Me.tabanzahl - 1
            br.Write(Convert.ToInt32(Me.tbsettings(f).startadresse))
            br.BaseStream.Position += 4

        Next
        br.Close()
        fs.Close()
        ' Runs after the writer is closed, because WriteAllCrcs opens the file again itself.
        WriteAllCrcs()
    End Sub
    Public Function WriteAllCrcs() As Boolean
        Dim x As Integer
        ' Checksum regions run back to back, and each checksum goes in the four bytes right after
        ' its region. First bytes 0 to 19 with the CRC at 20, then the directory from 24 with its
        ' CRC just before the table data. Then, per table, the header up to crcheaderoffset and
        ' the rest up to crcentryoffset. Each table must start right after the previous entry CRC,
        ' and both offsets must be absolute positions in this file.
        Dim schreibadresse_tab As Long = HexToInt("0x10") + 4
        Dim tabstartadr As Long = (schreibadresse_tab) + 4 + (Me.tabanzahl * 8)
        Dim addlength As Long = 0
        If Dir(filename) = "" Then
            Return False
        End If
        Dim fs As New System.IO.FileStream(filename, IO.FileMode.Open, IO.FileAccess.ReadWrite, IO.FileShare.None)
        WriteCrc(fs, 0, schreibadresse_tab)
        addlength = schreibadresse_tab + 4
        x = tabstartadr - addlength
        WriteCrc(fs, addlength, x)
        For i As Integer = 0 To Me.tabanzahl - 1
            ' Example with 2 tables: the directory region is bytes 24 to 39 with its checksum at
            ' 40, so the first header region starts at 44.
            addlength += x + 4
            ' x is the length from addlength up to the CRC word, which the region leaves out.
            x = Me.tbsettings(i).crcheaderoffset - addlength
            WriteCrc(fs, addlength, x)
            addlength += x + 4
            x = Me.tbsettings(i).crcentryoffset - addlength
            WriteCrc(fs, addlength, x)
        Next

        fs.Close()
        Return True
    End Function
    Public Function WriteCrc(ByVal fs As System.IO.FileStream, ByVal offset As Long, ByVal count As Integer) As Integer
        ' Reads count bytes at offset and computes a 32-bit CRC most significant bit first. The
        ' register starts at all ones, and each byte is XORed into its top eight bits. For each of
        ' the byte's 8 bits the register shifts left, XORing in the polynomial constant when the
        ' top bit was set. No final inversion is applied.
        Dim crc32bytes(count - 1) As Byte

        fs.Seek(offset, IO.SeekOrigin.Begin)
        fs.Read(crc32bytes, 0, count)

        Dim crc32int1 As Integer = -1
        For j As UInt32 = 0 To crc32bytes.Length - 1
            Dim i As Integer = 7
            crc32int1 = crc32int1 Xor (CInt(crc32bytes(j)) << 24)
            Do
                ' A negative register means its top bit is set, which is why the sign is tested
                ' instead of a mask.
                If crc32int1 >= 0 Then
                    crc32int1 <<= 1
                Else
                    crc32int1 <<= 1
                    crc32int1 = crc32int1 Xor &H4C11DB7
                End If
                i -= 1
            Loop While i >= 0
        Next

        ' Write the crc32 bytes back into the FileStream
        Dim crcbytes As Byte() = New Byte(3) {}
        Dim j2 As Integer = 0
        For j2 = 0 To 3
            ' The checksum is stored least significant byte first. Writing at the current
            ' position, which after the read is offset + count, places it right after its region.
            crcbytes(j2) = CByte((crc32int1 >> (8 * j2)) And &HFF)
        Next
        fs.Write(crcbytes, 0, 4)
        Return crc32int1
    End Function
    Public Sub addentry(ByVal entry As Object, ByVal tabindex As Integer, ByVal fieldindex As Integer, ByVal entryindex As Integer)
        Dim b As Integer
        ' Marks the table as edited. With a nonzero rangelow the value is stored as entry minus
        ' rangelow, the inverse of getelement. Text that Val cannot read counts as 0, and a
        ' conversion failure keeps the entry as given.
        Me.tbsettings(Me.sortorder(tabindex)).tableChanged = True
        If Not Me.tbsettings(Me.sortorder(tabindex)).fields(Me.tbsettings(Me.sortorder(tabindex)).sortorder(fieldindex)).rangelow = 0 Then
            Try
                b = CInt(Val(entry)) - Me.tbsettings(Me.sortorder(tabindex)).fields(Me.tbsettings(Me.sortorder(tabindex)).sortorder(fieldindex)).rangelow
                entry = b.ToString
            Catch

            End Try

        End If
        ' A write at or past the count appends one record. The count grows by one, every column
        ' array is resized with the new count as upper bound, and each column's value at
        ' entryindex is cleared to "". Only one record is added per call, so entryindex can exceed
        ' the old count by at most one.
        If entryindex >= Me.tbsettings(Me.sortorder(tabindex)).inhaltanzahl Then
            Me.tbsettings(Me.sortorder(tabindex)).inhaltanzahl += 1
            For i = 0 To Me.tbsettings(Me.sortorder(tabindex)).feldanzahl - 1
                ReDim Preserve Me.tbsettings(Me.sortorder(tabindex)).fields(Me.tbsettings(Me.sortorder(tabindex)).sortorder(i)).inhalt(Me.tbsettings(Me.sortorder(tabindex)).inhaltanzahl)
                Me.tbsettings(Me.sortorder(tabindex)).fields(Me.tbsettings(Me.sortorder(tabindex)).sortorder(i)).inhalt(entryindex) = ""
            Next
        End If
        Me.tbsettings(Me.sortorder(tabindex)).fields(Me.tbsettings(Me.sortorder(tabindex)).sortorder(fieldindex)).inhalt(entryindex) = entry

    End Sub

    Public Sub addentry(ByVal entry As Object, ByVal tabname As String, ByVal fieldname As String, ByVal entryindex As Integer)
    End Sub

    Public Sub deleterow(ByVal tabindex As Integer, ByVal rowindex As Integer)
        Me.tbsettings(Me.sortorder(tabindex)).tableChanged = True
        ' Moves every later record one slot down in each column, so deleting row 1 of 5 moves rows
        ' 2 to 4 to 1 to 3. Each array then shrinks by one element and the count drops by one.
        For a = 0 To Me.tbsettings(Me.sortorder(tabindex)).feldanzahl - 1
            For b = rowindex To Me.tbsettings(Me.sortorder(tabindex)).inhaltanzahl - 2
                Me.tbsettings(Me.sortorder(tabindex)).fields(Me.tbsettings(Me.sortorder(tabindex)).sortorder(a)).inhalt(b) = Me.tbsettings(Me.sortorder(tabindex)).fields(Me.tbsettings(Me.sortorder(tabindex)).sortorder(a)).inhalt(b + 1)
            Next
            ReDim Preserve Me.tbsettings(Me.sortorder(tabindex)).fields(Me.tbsettings(Me.sortorder(tabindex)).sortorder(a)).inhalt(Me.tbsettings(Me.sortorder(tabindex)).fields(Me.tbsettings(Me.sortorder(tabindex)).sortorder(a)).inhalt.Length - 2)
        Next
        Me.tbsettings(Me.sortorder(tabindex)).inhaltanzahl -= 1
    End Sub
    Public Function getidfromtablename(ByVal tablename As String) As Integer
        ' Returns the display position of the first table whose name matches exactly, or 9999 when
        ' none does. The name is the description file's Name when a match was found there,
        ' otherwise the four-character code.
        For i As Integer = 0 To Me.tabanzahl - 1
            If Me.tbsettings(Me.sortorder(i)).name = tablename Then
                Return i
            End If
        Next
        Return 9999
    End Function
    Public Function getidfromfieldname(ByVal tableid As Integer, ByVal fieldname As String) As Integer
        ' Same search over a table's columns; it returns a column display position or 9999.
        For i As Integer = 0 To Me.tbsettings(Me.sortorder(tableid)).feldanzahl - 1
            If Me.tbsettings(Me.sortorder(tableid)).fields(Me.tbsettings(Me.sortorder(tableid)).sortorder(i)).name = fieldname Then
                Return i
            End If
        Next
        Return 9999
    End Function
    Public Function getpositionfromid(ByVal positionid As Integer) As String
        ' Ids outside 0 to 27 come back as their number in text.
        Select Case positionid
            Case 0
                Return "Goal-Keeper"
            Case 1
                Return "Sweeper"
            Case 2
                Return "Defender"
            Case 3
                Return "Left Fullback"
            Case 4
                Return "Right Fullback"
            Case 5
                Return "Windback"
            Case 6
                Return "Defensive Midfielder"
            Case 7
                Return "Left Midfielder"
            Case 8
                Return "Right Midfielder"
            Case 9
                Return "Attacking Midfielder"
            Case 10
                Return "Midfielder"
            Case 11
                Return "Left Winger"
            Case 12
                Return "Right Winger"
            Case 13
                Return "Forward"
            Case 14
                Return "Striker"
            Case 15
                Return "Keeper"
            Case 16
                Return "Right Centerback"
            Case 17
                Return "Left Centerback"
            Case 18
                Return "Right Defender"
            Case 19
                Return "Left Defender"
            Case 20
                Return "Right Midfielder"
            Case 21
                Return "Central Midfielder"
            Case 22
                Return "Left Midfielder"
            Case 23
                Return "Supporting Forward"
            Case 24
                Return "Target Forward"
            Case 25
                Return "Right Forward"
            Case 26
                Return "Left Forward"
            Case 27
                Return "Attacking Midfielder"
            Case Else
                Return positionid.ToString
        End Select
    End Function

    Public Function getindexfromentry(ByVal tabid As Integer, ByVal fieldid As Integer, ByVal entry As Object) As Integer
        Dim index As Integer = -1
        Dim found As Boolean = False
        ' Linear search comparing entry with each value as getelement shows it, with rangelow
        ' applied. It returns the first matching record index, or -1. A shown value that is not
        ' numeric makes CInt throw.
        For index = 0 To Me.tbsettings(Me.sortorder(tabid)).inhaltanzahl - 1
            If entry = CInt(getelement(tabid, fieldid, index)) Then
                found = True
                Exit For
            End If
        Next
        If Not found Then index = -1
        Return index
    End Function
End Class
