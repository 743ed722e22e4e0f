Imports System.IO
Imports System.IO.Compression
Imports System.Text.RegularExpressions
Imports System.Globalization

Public Class BhClass

    ''' <summary>
    ''' Prompt text for the folder picker. It is built when the instance is created, so building it
    ''' reads `fifaversion` from `My.Forms.Main`. `getfifapfad` replaces it with a second prompt if
    ''' the first picker call throws.
    ''' </summary>
    Dim fpSucheText As String = "Suche nach dem FIFA-" & My.Forms.Main.fifaversion & " Pfad, einen Moment bitte..."
    ''' <summary>
    ''' `fifapfad` is the game root that the user chooses in `getfifapfad`. `FifaCommonPath` is
    ''' derived from it as root &amp; "\data\Win32". Both stay empty until the constructor has run
    ''' the picker.
    ''' </summary>
    Public fifapfad, FifaCommonPath As String
    ''' <summary>
    ''' All three are derived in `getfifapfad` after any ".tmp" rename. `bigTempOrdner` is the
    ''' extraction folder that every export, list and batch method works in.
    ''' </summary>
    Dim bigTempOrdner, laufwerk, sprachOrdner As String

#Region "Public Functions"


    ''' <summary>
    ''' Fields are reset to empty first so they are never Nothing if the picker fails before
    ''' assigning them. The folder must be known before the temp folder can be scanned.
    ''' </summary>
    Sub New()
        fifapfad = ""
        FifaCommonPath = ""
        bigTempOrdner = ""
        laufwerk = ""
        sprachOrdner = ""

        getfifapfad()
        Dim DiBhordner As New System.IO.DirectoryInfo(bigTempOrdner)
        ' If the temp folder does not exist yet, an empty array is used so the loop below simply
        ' does nothing.
        Dim Datein As System.IO.FileInfo() = If(DiBhordner.Exists, DiBhordner.GetFiles, New FileInfo() {})
        For Each Bigdatei As FileInfo In Datein
            ' Only names that contain both ".bh" and ".tmp" anywhere are unlocked. For example
            ' "data0.bh.tmp" matches, but "data0.bh" does not.
            If Bigdatei.Name.IndexOf(".bh", 0, Bigdatei.Name.Length) <> -1 And Bigdatei.Name.IndexOf(".tmp", 0, Bigdatei.Name.Length) <> -1 Then
                RemoveWriteProtection(bigTempOrdner & "\" & Bigdatei.Name)
            End If
        Next


    End Sub

#Region "BhFunktion"

    ''' <summary>
    ''' Rebuilds a .bh from its matching .big, with hash 0 for every entry named in `blacklist`. Any
    ''' exception inside `saveAsBh` becomes False rather than propagating.
    ''' </summary>
    Function generateBh(ByVal bhfilename As String, ByVal blacklist() As String) As Boolean
        Dim returnb As Boolean

        Try
            If (saveAsBh(bhfilename, True, blacklist) = True) Then
                returnb = True
            Else
                returnb = False
            End If
        Catch ex As Exception
            returnb = False
        End Try

        Return returnb
    End Function

    ''' <summary>
    ''' The blacklist is every file currently extracted under the temp folder, as relative names
    ''' with ".tmp" removed and "/" separators. Those entries get hash 0 in the rebuilt .bh, and all
    ''' others keep their computed hash.
    ''' </summary>
    Function generateBhExtern(ByVal bhfilename As String) As Boolean
        Dim returnb As Boolean

        Try

            Dim blacklist() As String = getFileList(New System.IO.DirectoryInfo(bigTempOrdner), bigTempOrdner, New List(Of String))

            If (saveAsBh(bhfilename, True, blacklist) = True) Then
                returnb = True
            Else
                returnb = False
            End If
        Catch ex As Exception
            returnb = False
        End Try

        Return returnb
    End Function

    ''' <summary>
    ''' An empty blacklist means every entry of the .big is written with its computed name hash.
    ''' </summary>
    Function generateBhIntern(ByVal bhfilename As String) As Boolean
        Dim returnb As Boolean

        Try
            Dim blacklist(-1) As String
            If (saveAsBh(bhfilename, True, blacklist) = True) Then
                returnb = True
            Else
                returnb = False
            End If
        Catch ex As Exception
            returnb = False
        End Try

        Return returnb
    End Function

    ''' <summary>
    ''' Applies the external blacklist to every .bh-like file in the temp folder. Per-file results
    ''' from `saveAsBh` are ignored. An exception on any file stops the loop and returns False,
    ''' leaving earlier files already rewritten.
    ''' </summary>
    Function generateAllBhsExtern() As Boolean

        Try
            Dim blacklist() As String = getFileList(New System.IO.DirectoryInfo(bigTempOrdner), bigTempOrdner, New List(Of String))

            Dim DiBhordner As New System.IO.DirectoryInfo(bigTempOrdner)
            Dim Datein As System.IO.FileInfo() = DiBhordner.GetFiles
            For Each SuchDatei As FileInfo In Datein
                ' The pattern accepts names ending in ".bh" followed by any number of "~". For
                ' example, both "data0.bh" and "data0.bh~" match. The unescaped leading dot
                ' matches any character.
                If Regex.IsMatch(SuchDatei.Name, ".bh([~]*)$") Then
                    saveAsBh(bigTempOrdner & "\" & SuchDatei.Name, True, blacklist)
                End If
            Next

            Return True
        Catch ex As Exception

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same loop as `generateAllBhsExtern`, but with an empty blacklist, so each matched .bh is
    ''' rebuilt with every hash present.
    ''' </summary>
    Function generateAllBhsIntern() As Boolean

        Try
            Dim blacklist(-1) As String


            Dim DiBhordner As New System.IO.DirectoryInfo(bigTempOrdner)
            Dim Datein As System.IO.FileInfo() = DiBhordner.GetFiles
            For Each SuchDatei As FileInfo In Datein
                If Regex.IsMatch(SuchDatei.Name, ".bh([~]*)$") Then
                    saveAsBh(bigTempOrdner & "\" & SuchDatei.Name, True, blacklist)
                End If
            Next


            Return True
        Catch ex As Exception

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Unlike `generateBh`, this rewrites the existing .bh from its own records rather than from
    ''' the .big. Stored hashes are kept except those matching a blacklisted name, which become 0.
    ''' </summary>
    Function deactivateFromBh(ByVal bhfilename As String, ByVal blacklist() As String) As Boolean
        Dim returnb As Boolean

        Try
            If (saveAsBh(bhfilename, False, blacklist) = True) Then
                returnb = True
            Else
                returnb = False
            End If
        Catch ex As Exception
            returnb = False
        End Try

        Return returnb
    End Function


    ''' <summary>
    ''' Reports, for each file listed in the .big next to the .bh, whether its name hash is present
    ''' in the .bh. Matching uses `Contains`, so the two files need not list entries in the same
    ''' order. Entries zeroed by a blacklist report False.
    ''' </summary>
    Function getFilesFromBH(ByVal bhdatei As String) As BhStatusfile()
        Dim arrayBHGames As UInt64()
        Dim getFilesNames As Bigfile
        Dim arrayGameFromGameDB As UInt64()

        arrayBHGames = readFromBh(bhdatei).hashwert
        getFilesNames = readBig(bhdatei.Replace(".bh", ".big"))
        arrayGameFromGameDB = getHashes(getFilesNames.name)


        Dim getFileFromBhStatus As BhStatusfile()

        ' The result is sized by the file count, although the `readBig` arrays have one extra
        ' trailing slot.
        getFileFromBhStatus = New BhStatusfile(getFilesNames.anzahl - 1) {}

        For index As Integer = 0 To getFilesNames.anzahl - 1
            getFileFromBhStatus(index) = New BhStatusfile()
            getFileFromBhStatus(index).name = getFilesNames.name(index)
            getFileFromBhStatus(index).status = arrayBHGames.Contains(arrayGameFromGameDB(index))
        Next

        Return getFileFromBhStatus
    End Function


    ''' <summary>
    ''' The return value reflects only the extraction. Decompression runs only when requested and
    ''' when the target path resolves inside the temp folder. Its result is not returned.
    ''' </summary>
    Function exportFileFromBig(ByVal bigdatei As String, ByVal filename As String, ByVal Decompress As Boolean) As Boolean
        Dim returnb As Boolean

        returnb = getFileFromBigfile(bigdatei, filename)
        Dim zielDatei As String = bigTempOrdner & "\" & filename.Replace("/", "\")
        If (Decompress = True) AndAlso liegtImOrdner(bigTempOrdner, zielDatei) Then
            decompressFile(zielDatei)
        End If

        Return returnb
    End Function

    Function decompressFile(ByVal fileName As String) As Boolean
        Return decompressChunkzip(fileName)
    End Function

#End Region

#End Region

#Region "Private Functions"

    ''' <summary>
    ''' Parses a .big directory. The header is 8 skipped bytes, a big-endian file count, and 4 more
    ''' skipped bytes. Each entry then holds a big-endian offset, a big-endian size and a
    ''' zero-terminated name. `Application.DoEvents` keeps the UI responsive during long reads.
    ''' </summary>
    Private Function readBig(ByVal bigPfad As String) As Bigfile
        Dim bigInfo As New Bigfile

        Dim dateiStream As New FileStream(bigPfad, FileMode.Open, FileAccess.Read)
        Dim leser As New BinaryReader(dateiStream, System.Text.Encoding.UTF8)

        '8 Byte Überspringen
        leser.ReadInt64()


        'Dateianzahl lesen
        bigInfo.anzahl = swapInt32(leser.ReadInt32)
        'EOD lesen
        leser.ReadInt32()

        ' `bigsizes` holds the length of the whole .big file on disk, not of any single entry.
        bigInfo.bigsizes = My.Computer.FileSystem.GetFileInfo(bigPfad).Length

        'Arrays Initalisieren
        ReDim bigInfo.name(bigInfo.anzahl)
        ' `ReDim` takes an upper bound, so each array has count + 1 slots. The last slot stays
        ' Nothing or 0.
        ReDim bigInfo.hashwert(bigInfo.anzahl)
        ReDim bigInfo.size(bigInfo.anzahl)
        ReDim bigInfo.uncsize(bigInfo.anzahl)
        ReDim bigInfo.offset(bigInfo.anzahl)

        Dim bytecontainer As Byte = 0
        Application.DoEvents()

        For index As Integer = 0 To bigInfo.anzahl - 1
            Application.DoEvents()

            'Lesen von offset -> size
            bigInfo.offset(index) = swapInt32(leser.ReadInt32)
            bigInfo.size(index) = swapInt32(leser.ReadInt32)


            'Lesen der Dateiennamen
            Do
                ' Names are built one byte per character. The loop also stops if the reader
                ' reports end of stream, so a final name without a terminator is still kept.
                bytecontainer = leser.ReadByte
                If leser.PeekChar = -1 Then Exit Do
                If bytecontainer <> 0 Then bigInfo.name(index) = bigInfo.name(index) & ChrW(bytecontainer)
            Loop Until bytecontainer = 0


            Application.DoEvents()
            ' The directory position is saved so the entry's data header can be peeked and the
            ' directory read resumed afterwards.
            Dim fposition As Int64 = leser.BaseStream.Position
            leser.BaseStream.Position = bigInfo.offset(index)
            Dim inbytearr() As Byte = leser.ReadBytes(5)

            ' A data block starting with 10 FB carries its uncompressed size in the next three
            ' bytes, big-endian. For example, 10 FB 01 00 00 gives 65536. Any other start records
            ' 0.
            If inbytearr(0) = &H10 And inbytearr(1) = &HFB Then
                bigInfo.uncsize(index) = (inbytearr(2) * 65536) + (inbytearr(3) * 256) + inbytearr(4)
            Else
                bigInfo.uncsize(index) = 0
            End If
            leser.BaseStream.Position = fposition

            Application.DoEvents()
        Next

        Application.DoEvents()

        leser.Close()
        dateiStream.Close()

        Return bigInfo
    End Function

    ''' <summary>
    ''' Reads a .bh back into the same `Bigfile` structure. The header layout matches .big, but each
    ''' record is a fixed 20 bytes: offset, size and uncompressed size as big-endian 32-bit values,
    ''' then a big-endian 64-bit hash. Names are not stored, so `name` stays empty.
    ''' </summary>
    Private Function readFromBh(ByVal bhPfad As String) As Bigfile
        Dim bigInfo As New Bigfile

        Dim dateiStream As New FileStream(bhPfad, FileMode.Open, FileAccess.Read)
        Dim leser As New BinaryReader(dateiStream, System.Text.Encoding.UTF8)

        '8 Byte Überspringen
        leser.ReadInt64()

        'Dateianzahl lesen
        bigInfo.anzahl = swapInt32(leser.ReadInt32)
        'EOD lesen
        leser.ReadInt32()

        ' Marks the hashes as already present, so `saveAsBh` copies them instead of recomputing
        ' them from names.
        bigInfo.hashsave = True

        'Arrays Initalisieren
        ReDim bigInfo.name(bigInfo.anzahl)
        ReDim bigInfo.hashwert(bigInfo.anzahl)
        ReDim bigInfo.size(bigInfo.anzahl)
        ReDim bigInfo.uncsize(bigInfo.anzahl)
        ReDim bigInfo.offset(bigInfo.anzahl)

        Application.DoEvents()
        For index As Integer = 0 To bigInfo.anzahl - 1
            Application.DoEvents()
            'Lesen von offset -> size -> unc_size -> hash
            bigInfo.offset(index) = swapInt32(leser.ReadInt32)
            bigInfo.size(index) = swapInt32(leser.ReadInt32)
            bigInfo.uncsize(index) = swapInt32(leser.ReadInt32)
            bigInfo.hashwert(index) = swapUInt64(leser.ReadUInt64)

        Next

        Application.DoEvents()

        leser.Close()
        dateiStream.Close()

        Return bigInfo
    End Function

    ''' <summary>
    ''' Writes a .bh from either the .big directory (`ausBig` True) or an existing .bh. The source
    ''' is read before the target is deleted, so a .bh can be rewritten from itself. Returns True
    ''' whenever no exception occurs.
    ''' </summary>
    Private Function saveAsBh(ByVal bhPfad As String, ByVal ausBig As Boolean, ByVal blacklist As String()) As Boolean
        Dim hashblacklist As UInt64()
        ' `getHashes` returns one extra trailing slot holding 0, so a hash of 0 always counts as
        ' blacklisted. Hashes already zeroed therefore stay 0.
        hashblacklist = getHashes(blacklist)


        Dim originalbigdatei As Bigfile
        If ausBig = True Then
            originalbigdatei = readBig(bhPfad.Replace(".bh", ".big"))
        Else
            originalbigdatei = readFromBh(bhPfad)
        End If


        ' The old file is removed before `FileMode.Create` reopens the path.
        If Not Dir(bhPfad) = "" Then Kill(bhPfad)
        'Die Datei erstellen
        Dim dateiStream As New FileStream(bhPfad, FileMode.Create, FileAccess.ReadWrite)
        Dim schreiber As New BinaryWriter(dateiStream)
        Application.DoEvents()

        'Identifier schreiben
        schreiber.Write(CByte(&H56)) 'V
        schreiber.Write(CByte(&H69)) 'i
        schreiber.Write(CByte(&H56)) 'V
        schreiber.Write(CByte(&H34)) '4

        'unbekantCodeSchreiben
        schreiber.Write((originalbigdatei.anzahl * 20) + 16 + 16 + 4)
        schreiber.Write(swapInt32(originalbigdatei.anzahl))
        schreiber.Write(swapInt32((originalbigdatei.anzahl * 20) + 16 + 16 + 4))

        Application.DoEvents()

        For index As Integer = 0 To originalbigdatei.anzahl - 1
            Application.DoEvents()

            'Schreiben von offset -> size -> unc_size
            schreiber.Write(swapInt32(originalbigdatei.offset(index)))
            schreiber.Write(swapInt32(originalbigdatei.size(index)))

            schreiber.Write(swapInt32(originalbigdatei.uncsize(index)))

            'Schreiben der Hash
            If originalbigdatei.hashsave = True Then
                If hashblacklist.Contains(originalbigdatei.hashwert(index)) Then
                    schreiber.Write(CULng(0))
                Else
                    schreiber.Write(swapUInt64(originalbigdatei.hashwert(index)))
                End If
            Else
                If blacklist.Contains(originalbigdatei.name(index)) Then
                    schreiber.Write(CULng(0))
                Else
                    schreiber.Write(swapUInt64(getHash(originalbigdatei.name(index))))
                End If
            End If
        Next


        Application.DoEvents()
        schreiber.Close()
        dateiStream.Close()

        Return True
    End Function

    ''' <summary>
    ''' Decompresses a block-compressed file in place. It checks an 8-byte signature, then a version
    ''' of at most 2, then reads the block size and block count. Each block is inflated and appended
    ''' to a side file that replaces the original only after every block succeeds.
    ''' </summary>
    Private Function decompressChunkzip(ByVal dateiname As String) As Boolean
        Dim Datei As FileStream = Nothing

        Try
            ' `appendDecompressed` appends, so a leftover side file from an earlier run must go
            ' first or its contents would be duplicated.
            If File.Exists(dateiname & ".ziptmp") Then
                File.Delete(dateiname & ".ziptmp")
            End If


            Datei = File.Open(dateiname, FileMode.Open, FileAccess.Read, IO.FileShare.None)
            ' `puffer` has nine slots, but only eight bytes are read into it each time.
            Dim puffer(8) As Byte
            Dim ident(7) As Byte
            ident(0) = &H63
            ident(1) = &H68
            ident(2) = &H75
            ident(3) = &H6E
            ident(4) = &H6B
            ident(5) = &H7A
            ident(6) = &H69
            ident(7) = &H70
            Datei.Read(puffer, 0, 8)
            For zaehl As Byte = 0 To 7
                If puffer(zaehl) <> ident(zaehl) Then Datei.Close() : GoTo fehler
            Next
            Datei.Read(puffer, 0, 8)
            If GetInt(puffer, 0) > &H2 Then Datei.Close() : GoTo fehler
            ' Used only as the initial capacity of each block's `MemoryStream`.
            Dim blockgröße As Integer = GetInt(puffer, 4)
            Datei.Read(puffer, 0, 8)
            Dim dataanzahl As Integer = GetInt(puffer, 0)
            ' The declared output size is read but not used to check the result.
            Dim dateiausgabegröße As Integer = GetInt(puffer, 4)
            ' Two further 8-byte groups are skipped, so block data starts after a 40-byte header.
            Datei.Read(puffer, 0, 8)
            Datei.Read(puffer, 0, 8)

            Dim leseposition As Integer = Datei.Position

            For block As Integer = 1 To dataanzahl
                Dim blockStream As New MemoryStream(blockgröße)


                ' Block headers start 8 bytes past a 16-byte boundary. For example, position 41
                ' rounds up to 48, and 48 mod 16 = 0, so the position moves on to 56.
                leseposition = Math.Ceiling(leseposition / 8) * 8
                While CInt(leseposition Mod 16) <> 8
                    leseposition += 8
                End While

                Datei.Position = leseposition
                Datei.Read(puffer, 0, 8)
                ' The first four bytes of the block header give the compressed length that follows
                ' the 8-byte header.
                Dim blocklänge As Integer = GetInt(puffer, 0)
                leseposition = Datei.Position
                CopyStreamContents(Datei, blockStream, leseposition, blocklänge)
                leseposition += blocklänge
                appendDecompressed(blockStream, dateiname & ".ziptmp")
                blockStream.Flush()
            Next

            Datei.Close()
        Catch ex As Exception
            If Not Datei Is Nothing Then Datei.Close()
            Return False
        End Try

        Try
            ' The original is deleted and the side file renamed only after all blocks decoded, so
            ' a failed run leaves the original file untouched.
            Kill(dateiname)
            Rename(dateiname & ".ziptmp", dateiname)
        Catch
            Return False
        End Try

        Return True
fehler:
        Return False
    End Function

#Region "Dateifunktionen"

    ''' <summary>
    ''' Copies in 1024-byte chunks until `Read` returns 0. An empty seekable input returns at once.
    ''' </summary>
    Public Sub CopyStreamContents(ByVal objInput As Stream, ByVal objOutput As Stream)
        If objInput Is Nothing Then Throw New ArgumentNullException("objInput")
        If objOutput Is Nothing Then Throw New ArgumentNullException("objOutput")
        If Not objInput.CanRead Then Throw New ArgumentException("objInput must be readable.")
        If objInput.CanSeek AndAlso objInput.Length = 0 Then Return
        Dim objBytes As Byte() = New Byte(1023) {}
        Dim intCount As Integer = objBytes.Length
        Do
            intCount = objInput.Read(objBytes, 0, intCount)
            If intCount = 0 Then Exit Do
            objOutput.Write(objBytes, 0, intCount)
        Loop
    End Sub

    ''' <summary>
    ''' Seeks the input to `offset` and copies at most `length` bytes. The last read is capped to
    ''' what remains, and copying stops early at end of input.
    ''' </summary>
    Public Sub CopyStreamContents(ByVal objInput As Stream, ByVal objOutput As Stream, ByVal offset As Integer, ByVal length As Integer)
        If objInput Is Nothing Then Throw New ArgumentNullException("objInput")
        If objOutput Is Nothing Then Throw New ArgumentNullException("objOutput")
        If Not objInput.CanRead Then Throw New ArgumentException("objInput must be readable.")
        If Not objOutput.CanWrite Then Throw New ArgumentException("objOutput must be writeable.")
        If objInput.CanSeek AndAlso objInput.Length = 0 Then Return
        Dim objBytes As Byte() = New Byte(1023) {}
        Dim intCount As Integer = objBytes.Length
        objInput.Position = offset
        Do While length <> 0
            If length < objBytes.Length Then intCount = length
            intCount = objInput.Read(objBytes, 0, intCount)
            If intCount = 0 Then Exit Do
            objOutput.Write(objBytes, 0, intCount)
            length -= intCount
        Loop
    End Sub


    ''' <summary>
    ''' Writes a raw deflate copy to name + ".tmp" next to the source. Hidden files and files
    ''' already ending in ".tmp" are skipped. The source stream is disposed in every case.
    ''' </summary>
    Private Sub compressFile(ByVal quelle As FileInfo)
        Dim sFrom As FileStream = quelle.OpenRead
        Try
            If Not (File.GetAttributes(quelle.FullName) And FileAttributes.Hidden) = FileAttributes.Hidden And Not quelle.Extension = ".tmp" Then
                Using sTo As FileStream = File.Create(quelle.FullName & ".tmp")
                    Using objDfStr As New DeflateStream(sTo, CompressionMode.Compress)
                        CopyStreamContents(sFrom, objDfStr)
                    End Using
                End Using
            End If
        Finally
            If Not sFrom Is Nothing Then DirectCast(sFrom, IDisposable).Dispose()
        End Try
    End Sub


#Region "decomp"
    ''' <summary>
    ''' Rewinds the block buffer so inflating starts at its first byte. The first block creates the
    ''' target file, and later blocks append to its end.
    ''' </summary>
    Private Sub appendDecompressed(ByVal sFrom As Stream, ByVal dto As String)
        sFrom.Position = 0
        Dim abloaden As FileStream
        If Dir(dto) = "" Then
            abloaden = File.Create(dto)
        Else
            abloaden = File.Open(dto, FileMode.Append)
            abloaden.Position = abloaden.Length

        End If

        Try
            Using objDfStr As New DeflateStream(sFrom, CompressionMode.Decompress)
                CopyStreamContents(objDfStr, abloaden)
            End Using
        Finally
            abloaden.Close()
        End Try
    End Sub

#End Region

#End Region

    ''' <summary>
    ''' Builds a big-endian 32-bit value from four bytes at `offset`. For example, bytes 00 01 00 00
    ''' give 65536.
    ''' </summary>
    Public Function GetInt(ByVal bytearr As Byte(), ByVal offset As Byte) As Integer
        Dim ergebnis As Integer = 0
        For it As Byte = 0 To 3
            ergebnis = ergebnis + (2 ^ ((3 - it) * 8) * bytearr(it + offset))
        Next
        Return ergebnis
    End Function

    ''' <summary>
    ''' Walks the .big directory until an entry name equals `dateiname` exactly, then copies that
    ''' entry's `size` raw bytes into the temp folder, keeping its subfolders. Returns False when no
    ''' entry matches, the target lies outside the temp folder, or any I/O error occurs.
    ''' </summary>
    Private Function getFileFromBigfile(ByVal bigdatei As String, ByVal dateiname As String) As Boolean
        Dim state As Boolean = False

        Try
            Dim originalbigdatei As New Bigfile

            Dim dateiStream As New FileStream(bigdatei, FileMode.Open, FileAccess.Read)
            Dim leser As New BinaryReader(dateiStream, System.Text.Encoding.UTF8)
            '8 Byte Überspringen
            leser.ReadInt64()
            'Dateianzahl lesen
            originalbigdatei.anzahl = swapInt32(leser.ReadInt32)
            'EOD lesen
            leser.ReadInt32()

            originalbigdatei.bigsizes = My.Computer.FileSystem.GetFileInfo(bigdatei).Length
            'Arrays Initalisieren
            ReDim originalbigdatei.name(originalbigdatei.anzahl)
            ReDim originalbigdatei.hashwert(originalbigdatei.anzahl)
            ReDim originalbigdatei.size(originalbigdatei.anzahl)
            ReDim originalbigdatei.uncsize(originalbigdatei.anzahl)
            ReDim originalbigdatei.offset(originalbigdatei.anzahl)

            Dim bytecontainer As Byte = 0


            For index As Integer = 0 To originalbigdatei.anzahl - 1

                'Lesen von offset -> size
                originalbigdatei.offset(index) = swapInt32(leser.ReadInt32)
                originalbigdatei.size(index) = swapInt32(leser.ReadInt32)

                'Lesen der Dateiennamen
                Do
                    bytecontainer = leser.ReadByte
                    If leser.PeekChar = -1 Then Exit Do
                    If bytecontainer <> 0 Then originalbigdatei.name(index) = originalbigdatei.name(index) & ChrW(bytecontainer)
                Loop Until bytecontainer = 0

                'Dateiname vergleich
                If originalbigdatei.name(index) = dateiname Then
                    ' Seeking to the data is safe here because directory parsing ends once the
                    ' entry is found.
                    leser.BaseStream.Position = originalbigdatei.offset(index)

                    Dim zielDatei As String = bigTempOrdner & "\" & dateiname.Replace("/", "\")
                    ' Entry names containing ".." or rooted paths can resolve outside the temp
                    ' folder. Such entries are not written.
                    If Not liegtImOrdner(bigTempOrdner, zielDatei) Then GoTo fertig
                    If Not Dir(zielDatei) = "" Then Kill(zielDatei)
                    ' Missing parent folders of the target are created so nested entry names can
                    ' be written.
                    If zielDatei.IndexOf("\") <> -1 Then
                        Dim wegerstellen As String = zielDatei.Substring(0, zielDatei.LastIndexOf("\"))
                        If Not Directory.Exists(wegerstellen) Then Directory.CreateDirectory(wegerstellen)
                    End If

                    Dim zielStream As New FileStream(zielDatei, FileMode.Create, FileAccess.ReadWrite)
                    Dim zielSchreiber As New BinaryWriter(zielStream)
                    zielSchreiber.Write(leser.ReadBytes(originalbigdatei.size(index)))

                    zielSchreiber.Close()
                    zielStream.Close()

                    state = True
                    GoTo fertig
                End If


            Next

fertig:
            leser.Close()
            dateiStream.Close()

        Catch ex As Exception
            Return False
        End Try

        Return state
    End Function


    ''' <summary>
    ''' Both paths are resolved to full form, and the base gets exactly one trailing backslash. This
    ''' way "C:\tmp2\x" is not treated as inside "C:\tmp". Unresolvable paths return False.
    ''' </summary>
    Private Function liegtImOrdner(ByVal basis As String, ByVal pfad As String) As Boolean
        Try
            Dim basisVoll As String = Path.GetFullPath(basis).TrimEnd("\"c) & "\"
            Dim pfadVoll As String = Path.GetFullPath(pfad)
            Return pfadVoll.StartsWith(basisVoll, StringComparison.OrdinalIgnoreCase)
        Catch
            Return False
        End Try
    End Function

#Region "Helper"
    ''' <summary>
    ''' Reverses the byte order of a 32-bit value. For example, &amp;H12345678 becomes
    ''' &amp;H78563412, after which the four bytes are taken in turn from the low end.
    ''' </summary>
    Private Function swapInt32(ByVal wert As Integer) As Integer
        Dim ergebnis As Integer = wert And &HFF
        For index As Integer = 0 To 2
            wert = wert >> 8
            ergebnis = ergebnis * 256 + (wert And &HFF)
        Next
        Return ergebnis
    End Function

    ''' <summary>
    ''' Same byte reversal over eight bytes, converting between big-endian file order and native
    ''' order.
    ''' </summary>
    Private Function swapUInt64(ByVal wert As ULong) As ULong
        Dim ergebnis As ULong = wert And &HFFUL
        For index As Integer = 0 To 6
            wert = wert >> 8
            ergebnis = ergebnis * 256UL + (wert And &HFFUL)
        Next
        Return ergebnis
    End Function

    ''' <summary>
    ''' Parses a hex string, such as "1F" giving 31. Any parse failure yields 0.
    ''' </summary>
    Private Function hexToInt(ByVal hexwert As String) As Integer
        Try
            Return Integer.Parse(hexwert, NumberStyles.HexNumber)
        Catch
            Return 0
        End Try
    End Function


    ''' <summary>
    ''' Each character updates the hash as hash*33 + code, because `ergebnis` is added to
    ''' `ergebnis*32`. For "a" the result is 5381*33 + 97 = 177670.
    ''' </summary>
    Private Function getHash(ByVal text As String) As ULong
        Dim ergebnis As ULong = 5381

        Dim zeichen As Char() = text.ToCharArray()
        For i As Integer = 0 To text.Length() - 1
            Dim c As Integer = Asc(zeichen(i))
            ergebnis += ergebnis * 32UL + CULng(c)

        Next

        Return ergebnis
    End Function

    ''' <summary>
    ''' The result has one more slot than the input, and that slot stays 0. Empty or Nothing names
    ''' also leave 0 in their slot.
    ''' </summary>
    Private Function getHashes(ByVal namen() As String) As ULong()
        Dim ergebnis(namen.Length) As ULong

        For i As Integer = 0 To namen.Length - 1
            If Not namen(i) = "" Then
                ergebnis(i) = getHash(namen(i))
            End If
        Next

        Return ergebnis
    End Function

#End Region

    ''' <summary>
    ''' Recursively collects files below `ordner` as paths relative to `basisPfad`. For base
    ''' "C:\F\bigfilestmp", the file "C:\F\bigfilestmp\data\a.dat.tmp" becomes "\data\a.dat.tmp",
    ''' then "data/a.dat". Results accumulate in the shared `filelist`.
    ''' </summary>
    Private Function getFileList(ByVal ordner As System.IO.DirectoryInfo, ByVal basisPfad As String, ByVal filelist As List(Of String)) As String()
        Try
            For Each Datei As FileInfo In ordner.GetFiles()
                filelist.Add((Datei.DirectoryName.Replace(basisPfad, "") & "\" & Datei.Name).Substring(1).Replace(".tmp", "").Replace("\", "/"))
            Next

            For Each eineUnterordner As DirectoryInfo In ordner.GetDirectories()
                getFileList(eineUnterordner, basisPfad, filelist)
            Next
            Return filelist.ToArray
        Catch
            ' On error the caller receives an empty array. Names already added to `filelist`
            ' remain for an outer recursive call.
            Return New String(-1) {}
        End Try
    End Function


    ''' <summary>
    ''' Asks the user for the game root through the Shell folder picker. If the late-bound call
    ''' throws, for instance when no folder is returned, it asks once more with a different prompt.
    ''' </summary>
    Sub getfifapfad()

        Dim shell As Object
        Try

            shell = CreateObject("Shell.Application")

            fifapfad = shell.BrowseForFolder(0, fpSucheText, 0).Self.Path

        Catch ex As Exception
            fpSucheText = "Bitte wählen Sie den FIFA-" & My.Forms.Main.fifaversion & " Dateistamm aus"
            shell = CreateObject("Shell.Application")

            fifapfad = shell.BrowseForFolder(0, fpSucheText, 0).Self.Path

        End Try
        ' This must run before the paths below are derived, so they use the renamed folder.
        checkTmpOrdner()


        FifaCommonPath = fifapfad & "\data\Win32"
        sprachOrdner = FifaCommonPath & "\Languages"
        bigTempOrdner = fifapfad & "\bigfilestmp"
        ' Keeps only the first character of the common path, which is the drive letter for a
        ' normal drive path.
        laufwerk = FifaCommonPath.Substring(0, 1)

    End Sub

    ''' <summary>
    ''' If the chosen path contains ".tmp", the folder is renamed without it, the picker is shown
    ''' again at the new location with its result discarded, and the path is updated. Errors are
    ''' ignored, leaving `fifapfad` unchanged.
    ''' </summary>
    Private Sub checkTmpOrdner()

        Try
            If Not fifapfad.IndexOf(".tmp") = -1 Then
                Rename(fifapfad, fifapfad.Replace(".tmp", ""))

                Dim shell As Object
                shell = CreateObject("Shell.Application")
                shell.BrowseForFolder(0, fpSucheText, 0, fifapfad.Replace(".tmp", ""))
                fifapfad = fifapfad.Replace(".tmp", "")
            End If
        Catch

        End Try

    End Sub
#End Region

    ''' <summary>
    ''' Clears the read-only attribute only when it is set, so the `Xor` never turns it on. Returns
    ''' False for a missing file or when the attribute change throws.
    ''' </summary>
    Public Function RemoveWriteProtection(ByVal sFile As String) As Boolean
        Try
            Dim erfolg As Boolean = True
            If Not File.Exists(sFile) Then
                erfolg = False
            Else
                With New FileInfo(sFile)
                    Try
                        If (.Attributes And FileAttributes.ReadOnly) <> 0 Then
                            .Attributes = .Attributes Xor FileAttributes.ReadOnly
                        End If
                    Catch
                        erfolg = False
                    End Try
                End With
            End If
            Return erfolg
        Catch
            Return False
        End Try
    End Function

End Class
