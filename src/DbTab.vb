''' <summary>
''' Holds one database table's layout, field descriptors, record contents and string tree, and
''' writes the table to a BinaryWriter. When tableChanged is set, save writes a header and the field
''' descriptors, then calls saveentry once per record. Each call fills one fixed-size record and
''' appends that record's strings to an area that begins after all records, returning the running
''' offset into that area. save then writes the final size into the header's length slot, writes the
''' bit tree at the start of the string area, and leaves zero slots whose positions it keeps in
''' crcheaderoffset and crcentryoffset. An unchanged table is copied back from saveCompleteTable
''' instead.
''' </summary>
Public Class DbTab
    Public nr As Integer = 0
    Public name As String = ""
    Public shortname As String = ""
    Public updateshortname As String = ""
    Public insertshortname As String = ""
    Public deleteshortname As String = ""
    Public maxupdate As Integer = 0
    Public maxinsert As Integer = 0
    Public maxdelete As Integer = 0
    Public difflistproperty As String = ""
    Public savegroups As String = ""
    Public fields() As DbColumn
    Public feldanzahl As Integer = 0
    Public inhaltanzahl As Integer = 0
    Public startadresse As Integer = 0
    Public eintragslength As Integer = 0
    Public recordsize As Integer = 0
    Public sortorder() As Integer
    Public eintragsstartadresse As Integer = 0
    Public eintragsgesamtlaenge As Integer = 0
    Public eintragsende As Integer = 0
    ''' <summary>
    ''' Set by save to the stream positions of the placeholder slots it writes; nothing in this
    ''' class fills those slots afterwards.
    ''' </summary>
    Public crcheaderoffset As Long = 0
    Public crcentryoffset As Long = 0
    ''' <summary>
    ''' Only compared with zero here: nonzero means the table has a string area, so save reserves
    ''' room for the tree and writes -1 in the length slot until the real size is known.
    ''' </summary>
    Public stringlength As Integer = 0
    Public stringend As Integer = 0
    Public readunknowninteger1 As Integer = 0
    Public readunknowninteger2 As Integer = 0
    Public readunknowninteger3 As Integer = 0
    Public bintreecreated = False
    ''' <summary>
    ''' Pairs of entries indexed as [pair][slot], with pair 0 as the root. Slot 0 yields bit 0 and
    ''' slot 1 yields bit 1 when saveentry walks the tree. An entry is a decimal pair index when its
    ''' bintreetype flag is False and a hex leaf value when it is True.
    ''' </summary>
    Public bintree()() As String
    Public bintreeeinzellaenge As Integer
    Public bintreetype()() As Boolean
    Public bintreestart As Integer = 0
    ''' <summary>
    ''' Bytes reserved for the tree at the start of the string area; bintreelength / 2 is also used
    ''' as the number of pairs.
    ''' </summary>
    Public bintreelength As Integer = 0
    Public bintreestrings As String = ""
    Public anzahlstringfields As Integer = 0
    Public compresstefelder(0) As Integer
    ''' <summary>
    ''' Selects how type 13 and 14 fields are written: as tree-coded bits when True, or as a length
    ''' byte followed by raw characters when False.
    ''' </summary>
    Public stringtypecompressed As Boolean = True
    ''' <summary>
    ''' Integers written back as they are when tableChanged is False; the last element is not
    ''' copied.
    ''' </summary>
    Public saveCompleteTable() As Integer
    Public tableChanged As Boolean = False

    Public Sub save(w As System.IO.BinaryWriter, tabindex As Integer, aktdb As Database)
        If tableChanged Then
            w.Write(readunknowninteger1)
            w.Write(recordsize)
            w.Write(eintragslength)

            ' Remembered so the real string-area size can be written here once all records are
            ' done.
            Dim lengthheaderposition As Long = w.BaseStream.Position
            If (stringlength = 0) Then
                w.Write(0)
            Else
                w.Write(-1)
            End If
            w.Write(CType(inhaltanzahl, UInt16))
            w.Write(CType(inhaltanzahl, UInt16))
            w.Write(readunknowninteger2)
            w.Write(feldanzahl)
            w.Write(readunknowninteger3)
            ' Position of the zero placeholder written on the next line.
            crcheaderoffset = w.BaseStream.Position
            w.Write(0)

            ' Each descriptor is typeid, startwert, the short name's characters and depthid, in
            ' that order, using the writer's overload for each type.
            For i As Integer = 0 To feldanzahl - 1
                w.Write(fields(i).typeid)
                w.Write(fields(i).startwert)
                w.Write(fields(i).shortname.ToCharArray)
                w.Write(fields(i).depthid)
            Next

            ' The string area starts after all fixed-size records, so 10 records of 24 bytes put
            ' it 240 bytes past the descriptors. The tree fills its first bintreelength bytes, so
            ' string offsets start after it.
            Dim saveentryposition As Long = w.BaseStream.Position + (inhaltanzahl * recordsize)
            Dim compressedStringOffset As Integer = 0
            If (stringlength <> 0) Then
                compressedStringOffset = bintreelength
            End If
            If (inhaltanzahl > 0) Then
                For x As Integer = 0 To inhaltanzahl - 1
                    ' saveentry leaves the writer at the end of the record it wrote, so records
                    ' follow one another, and the returned offset carries string placement into
                    ' the next call.
                    compressedStringOffset = saveentry(w, saveentryposition, compressedStringOffset, x)
                Next

                If (stringlength <> 0) Then
                    ' Overwrites the -1 placeholder with the string-area size, tree included.
                    w.BaseStream.Position = lengthheaderposition
                    w.Write(compressedStringOffset)
                    w.BaseStream.Position = (saveentryposition + compressedStringOffset)
                    ' A zero UInt16 closes the string data.
                    w.Write(CType(0, UInt16))
                    compressedStringOffset += 2
                    w.BaseStream.Position = saveentryposition
                    ' Writes the tree pairwise at the area start: entries flagged False are
                    ' written as decimal numbers, and entries flagged True are converted from hex
                    ' by aktdb.HexToInt.
                    For x As Integer = 0 To ((bintreelength / 2) - 1)
                        For y As Integer = 0 To 1
                            If (bintreetype(x)(y) = False) Then
                                w.Write(CType(bintree(x)(y), UInt16))
                            Else
                                Dim i As UInt16 = aktdb.HexToInt(bintree(x)(y))
                                w.Write(i)
                            End If
                        Next
                    Next
                End If

                ' Rounds up to a multiple of 4, so 37 becomes 40 and 40 stays 40, which keeps the
                ' trailing slot aligned within the string area.
                compressedStringOffset = ((compressedStringOffset + 3) And &HFFFFFFFC)
                crcentryoffset = (saveentryposition + compressedStringOffset)
                w.BaseStream.Position = crcentryoffset
                w.Write(0)
            Else
                ' Without records there is no string area, so the slot follows the descriptors
                ' directly.
                crcentryoffset = w.BaseStream.Position
                w.Write(0)
            End If
        Else
            ' The header is written first only to compute crcheaderoffset; the writer then
            ' rewinds, and the stored integers overwrite it from the table start.
            Dim tableStartPosition As Long = w.BaseStream.Position
            w.Write(readunknowninteger1)
            w.Write(recordsize)
            w.Write(eintragslength)

            Dim lengthheaderposition As Long = w.BaseStream.Position
            If (stringlength = 0) Then
                w.Write(0)
            Else
                w.Write(-1)
            End If
            w.Write(CType(inhaltanzahl, UInt16))
            w.Write(CType(inhaltanzahl, UInt16))
            w.Write(readunknowninteger2)
            w.Write(feldanzahl)
            w.Write(readunknowninteger3)
            crcheaderoffset = w.BaseStream.Position

            w.BaseStream.Position = tableStartPosition
            For i As Integer = 0 To saveCompleteTable.Length - 2
                w.Write(saveCompleteTable(i))
            Next

            crcentryoffset = w.BaseStream.Position
            ' Written where the last stored integer would have gone.
            w.Write(1)
        End If
    End Sub
    ''' <summary>
    ''' Writes record inhaltsnummer at the writer's current position and returns the string-area
    ''' offset after any strings it appended. Each field is placed startwert / 8 bytes into the
    ''' record, and typeids other than 0, 3, 4, 13 and 14 write nothing.
    ''' </summary>
    Public Function saveentry(w As System.IO.BinaryWriter, compressedStringBasePosition As Long, compressedStringOffset As Integer, inhaltsnummer As Integer) As Integer
        Dim crccounter As Integer = 0
        Dim stringVarCounter As Integer = 0


        Dim dbStartPosition As Long = w.BaseStream.Position
        Dim dbEntryEndPosition As Long = dbStartPosition + recordsize
        ' The reader shares the writer's stream, so bit fields can keep the bits already stored in
        ' a byte.
        Dim Reader As New System.IO.BinaryReader(w.BaseStream)

        Dim tdb As New Database
        For m As Integer = 0 To feldanzahl - 1
            Dim bytebase As Integer = Math.Floor(fields(m).startwert / 8)
            Select Case fields(m).typeid
                Case 0
                    w.BaseStream.Position = dbStartPosition + bytebase
                    ' Type 0 is a fixed-width UTF-8 field of depth / 8 bytes, truncated or
                    ' zero-padded: with depth 64, "abc" becomes 3 bytes plus 5 zero bytes.
                    Dim maxstringlength As Integer = Math.Floor(fields(m).depth / 8)
                    Dim thisstringobject As Object = fields(m).inhalt(inhaltsnummer)
                    Dim utf As System.Text.Encoding = System.Text.Encoding.UTF8
                    Dim thisstringarray() As Byte = utf.GetBytes(thisstringobject)
                    If (thisstringarray.Length > maxstringlength) Then
                        w.Write(thisstringarray, 0, maxstringlength)
                    Else
                        w.Write(thisstringarray)
                        For i As Integer = thisstringarray.Length To maxstringlength - 1
                            w.Write(CType(0, Byte))
                        Next
                    End If
                Case 3
                    w.BaseStream.Position = dbStartPosition + bytebase
                    Dim rbyte As Integer = 0
                    ' Reading at the end of the stream is skipped and leaves 0; after a read the
                    ' position steps back so the write lands on the same byte.
                    If Reader.BaseStream.Position < Reader.BaseStream.Length Then
                        rbyte = Reader.ReadByte
                        Reader.BaseStream.Position -= 1
                    End If
                    ' Bits are written least significant first, starting at bit startwert Mod 8.
                    ' For example, startwert 13, depthid 4 and value 9 set bits 5, 6 and 7 of
                    ' record byte 1 to 1, 0 and 0, write that byte, then set bit 0 of byte 2 to 1.
                    Dim b As Integer = fields(m).startwert Mod 8
                    ' Val reads the leading number of the text, giving 0 when there is none.
                    Dim m2 As Integer = Val(fields(m).inhalt(inhaltsnummer))
                    crccounter += 1
                    For i As Integer = 0 To fields(m).depthid - 1
                        Dim bit As Integer = m2 And 1 << i
                        Dim bit2 As Integer = 1 << b
                        If bit = 0 Then
                            rbyte = rbyte And Not bit2
                        Else
                            rbyte = rbyte Or bit2
                        End If
                        b += 1
                        If b = 8 Then
                            Dim bsave As Byte = rbyte
                            w.Write(bsave)
                            b = 0
                            rbyte = 0
                            If Reader.BaseStream.Position < Reader.BaseStream.Length Then
                                rbyte = Reader.ReadByte
                                Reader.BaseStream.Position -= 1
                            End If
                        End If
                    Next
                    ' A partly filled last byte is still written, with its other bits kept from
                    ' the read.
                    If Not b = 0 Then
                        Dim bsave As Byte = rbyte
                        w.Write(bsave)
                    End If
                Case 4
                    w.BaseStream.Position = dbStartPosition + bytebase
                    ' Type 4 is a 4-byte Single.
                    w.Write(CType(fields(m).inhalt(inhaltsnummer), Single))
                Case 13, 14
                    If (stringtypecompressed) Then
                        w.BaseStream.Position = dbStartPosition + bytebase
                        ' An empty string is stored only as a -1 pointer and takes no space in the
                        ' string area.
                        If (fields(m).inhalt(inhaltsnummer) = "") Then
                            w.Write(CType(-1, Int32))
                        Else
                            Dim hexstringpointerposition As Long = w.BaseStream.Position
                            ' Placeholder, replaced with the string's offset once its size is
                            ' known.
                            w.Write(CType(-1, Int32))
                            w.BaseStream.Position = compressedStringBasePosition + compressedStringOffset
                            Dim hexstring As String = tdb.StringToHex(fields(m).inhalt(inhaltsnummer)).ToUpper
                            Dim putstring As String = ""
                            ' Unchanged text reuses its stored bit string instead of walking the
                            ' tree again.
                            If fields(m).inhalt(inhaltsnummer) <> fields(m).oldcompressedstring(inhaltsnummer) Then
                                Dim actputbyte As String = ""
                                Dim actputbytebyte As Byte = 0
                                Dim actputbytestring As String = ""
                                Dim actputbytevalue As Integer = 0
                                For k As Integer = 0 To hexstring.Length - 2 Step 2
                                    actputbytebyte = 0
                                    ' Each byte becomes a leaf key such as "4100" for hex 41.
                                    actputbyte = hexstring.Substring(k, 2) & "00"
                                    Dim s As String = actputbyte
                                    Dim foundindex As Boolean = False
                                    actputbytestring = ""

                                    ' Walks from leaf to root. The first match must be a hex entry
                                    ' and later matches must be decimal pair indices, which the
                                    ' two-sided condition enforces. Each step prepends 0 for slot
                                    ' 0 or 1 for slot 1, so the result reads from the root. For
                                    ' example, "4100" in pair 5 slot 1, "5" in pair 2 slot 0 and
                                    ' "2" in pair 0 slot 1 give "101".
                                    While Not (String.Compare(s, "0") = 0)
                                        Dim bl2 As Integer = 0
                                        Dim bl3 As Integer = 0
                                        For bl2 = 0 To (bintreelength / 2) - 1
                                            If (String.Compare(s, bintree(bl2)(0)) = 0) And (foundindex Or bintreetype(bl2)(0)) And (Not foundindex Or Not bintreetype(bl2)(0)) Then
                                                actputbytevalue = 0
                                                foundindex = True
                                                Exit For
                                            End If
                                            If (String.Compare(s, bintree(bl2)(1)) = 0) And (foundindex Or bintreetype(bl2)(1)) And (Not foundindex Or Not bintreetype(bl2)(1)) Then
                                                actputbytevalue = 1
                                                foundindex = True
                                                Exit For
                                            End If
                                        Next
                                        ' The walk ends at the root, node 0, or where no entry leads on.
                                        If bl2 >= bintreelength / 2 Then
                                            bl2 = 0
                                        End If
                                        s = bl2.ToString
                                        actputbytestring = actputbytevalue.ToString & actputbytestring
                                    End While
                                    putstring = putstring & actputbytestring
                                Next
                            Else
                                putstring = fields(m).oldcompressedstringbits(inhaltsnummer)
                            End If
                            ' A 1 marks the end of the bits, then zeros pad to whole bytes. The
                            ' target is recomputed on each pass, so 11 bits grow to 16 and 8 bits
                            ' stay 8.
                            putstring = putstring & "1"
                            While putstring.Length < ((putstring.Length + 7) And &HFFFFFFF8)
                                putstring = putstring & "0"
                            End While
                            Dim bytepointer As Long = w.BaseStream.Position
                            ' The first byte is half the hex string's length; a value above 255
                            ' makes the conversion to Byte raise an OverflowException.
                            w.Write(CType(hexstring.Length / 2, Byte))
                            ' putstring is a multiple of 8 long, so every group of eight
                            ' characters becomes exactly one byte.
                            For l As Integer = 0 To putstring.Length - 7 Step 8
                                Dim tdbbyte As Integer = tdb.BinaryToInt(putstring.Substring(l, 8))
                                w.Write(CType(tdbbyte, Byte))
                            Next
                            Dim addtostringoffset As Integer = w.BaseStream.Position - bytepointer
                            stringVarCounter += 1
                            w.BaseStream.Position = hexstringpointerposition
                            ' The record's pointer holds the offset relative to the start of the
                            ' string area, not an absolute stream position.
                            w.Write(compressedStringOffset)
                            compressedStringOffset += addtostringoffset
                        End If
                    Else
                        ' Uncompressed strings get a length byte of half the hex length, followed
                        ' by the characters as the writer encodes them.
                        Dim println As String = tdb.StringToHex(fields(m).inhalt(inhaltsnummer)).ToUpper
                        w.BaseStream.Position = dbStartPosition + bytebase
                        Dim StringPointerPosition As Long = w.BaseStream.Position
                        w.Write(CType(-1, Int32))
                        w.BaseStream.Position = compressedStringBasePosition + compressedStringOffset
                        Dim stringPositionPosition As Long = w.BaseStream.Position
                        w.Write(CType(println.Length / 2, Byte)) 'Direkt stringlänge schreiben
                        w.Write(fields(m).inhalt(inhaltsnummer).ToCharArray)
                        Dim writtenStringLength As Integer = w.BaseStream.Position - stringPositionPosition
                        stringVarCounter += 1
                        w.BaseStream.Position = StringPointerPosition
                        w.Write(compressedStringOffset)
                        compressedStringOffset += writtenStringLength
                    End If
            End Select
        Next
        ' Returns to the record's end wherever string writing left the stream, so the caller's
        ' next record starts right after this one.
        w.BaseStream.Position = dbEntryEndPosition

        Return compressedStringOffset
    End Function
End Class
