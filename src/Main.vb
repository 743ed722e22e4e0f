' Provides a Windows form that opens an exported game database, shows two chosen teams' players
' side by side, and edits their team assignments, jersey numbers and lineup slots before saving.
' On load it finds the game folder. Opening reads the database file under Temp\Export, rebuilding
' it from the data archive first when it is absent, then corrects the stored table and field
' positions by name and fills both team dropdowns. Dropdown index 0 is a pool of players no Lizenz
' row refers to, and every other index maps through ids to a team id. Each action button writes
' straight into the shared fifadb object and rebuilds the affected grids from it; only the save
' button calls fifadb.savedb.
Imports System.IO
Imports System.Net

Public Class Main
    Public Const programmversion As String = "3.0.0.0"
    Public Const debugversion As String = "3.0.0.0"
    Public Const debugname As String = "MELVIFEN-Transfer-Manager"
    Public Const debugcopyright As String = "Copyright © Alex - http://www.league-portal.example"
    Public Const debugbeschreibung As String = "MELVIFEN-Transfer-Manager by league-portal.example"
    Public Const debugfirma As String = "MyMELVIFEN-Editing"
    Public Const debugprodukt As String = "MELVIFEN-Transfer-Manager"

    ''' <summary>
    ''' fifaversion must be declared before dbpath, because field initializers run in declaration
    ''' order and dbpath is built from it, giving a folder ending in FIFA 09\.
    ''' </summary>
    Public fifaversion As String = "09"
    ''' <summary>
    ''' Read by emptyprogressbar and changevalueprogressbar: each step adds progressbaraddvalue, so
    ''' with 10 and 1 the bar is full after ten steps.
    ''' </summary>
    Public progressbarmaximum As Integer = 10
    Public progressbaraddvalue As Integer = 1
    Public progressbartext As String = ""
    ''' <summary>
    ''' Single in-memory database shared by every handler; all edits change this object, and nothing
    ''' reaches disk until savedb runs.
    ''' </summary>
    Private fifadb As New Database
    ''' <summary>
    ''' Game folder, normally with a trailing backslash; set in Main_Load and used as the base of
    ''' every file path in opening and importing.
    ''' </summary>
    Private bigfilepath As String = ""
    Private dbpath As String = "C:\Program Files\EA SPORTS\FIFA " + fifaversion + "\"
    Private lastpath As String = ""

    ''' <summary>
    ''' First-guess table and field positions. changevaribles compares each with the name stored at
    ''' that position after loading and replaces it with the looked-up position when the name
    ''' differs.
    ''' </summary>
    Private tbspielerid As Integer = 21
    Private fldspielerid As Integer = 21
    Private fldltrikotnr As Integer = 36

    ''' <summary>
    ''' Lizenz table positions. As the handlers use them, each row links a Teams key (Laktion) to a
    ''' team (Lteam_ID), with its own key Lspieler_ID, a jersey Lereignis and a slot value Lminute.
    ''' </summary>
    Private tblizenz As Integer = 20
    Private fldlereignis As Integer = 0
    Private fldlminute As Integer = 1
    Private fldlspielerid As Integer = 2
    Private fldlteamid As Integer = 3
    Private fldlaktion As Integer = 4
    Private tbldstindex1 As Integer = 13

    ''' <summary>
    ''' Fields of the tbldstindex1 lookup table: rows are matched on fldtname and display fldtid.
    ''' </summary>
    Private fldtname As Integer = 0
    Private fldtid As Integer = 1

    ''' <summary>
    ''' Teams fields read per row by the list builders: two name keys (fldtliederid, fldtstadionid),
    ''' an override key (fldttrainerid) and a value passed to getpositionfromid (fldtligaid).
    ''' </summary>
    Private tbteams As Integer = 14
    Private fldtliederid As Integer = 32
    Private fldtstadionid As Integer = 49
    Private fldttrainerid As Integer = 89
    Private fldtligaid As Integer = 41

    ''' <summary>
    ''' Although grouped with the stadium fields, fldtstadien is checked and read as a field of
    ''' tbteams; its value is the key Lizenz rows store in Laktion.
    ''' </summary>
    Private fldtstadien As Integer = 77
    ''' <summary>
    ''' tbstadiennummer has one row per team, found through fldstadionsitz; the eleven fields from
    ''' fldstadioneinweihung through fldtrakt3taktik are the lineup targets read in
    ''' regenerateFormationsbutton_Click.
    ''' </summary>
    Private tbstadiennummer As Integer = 4
    Private fldstadionname As Integer = 10
    Private fldstadionsitz As Integer = 59
    Private fldstadioneinweihung As Integer = 79
    Private fldstadionkapazität As Integer = 82
    Private fldstadionauslastung As Integer = 60

    ''' <summary>
    ''' These seven continue the eleven targets; changevaribles resolves them in tbstadiennummer,
    ''' not in a separate table.
    ''' </summary>
    Private fldtrainer As Integer = 75
    Private fldtrid As Integer = 71
    Private fldtrnachname As Integer = 38
    Private fldtramplua As Integer = 14
    Private fldtrakt1taktik As Integer = 81
    Private fldtrampla1v1 As Integer = 20
    Private fldtrakt2taktik As Integer = 80
    Private fldtrakt3taktik As Integer = 4

    ''' <summary>
    ''' Parallel arrays built by fillarrays: team1contenttext(k) is the text at dropdown index k and
    ''' ids(k) its id, with index 0 the pool (id 0). Both dropdowns get the same list, so either
    ''' SelectedIndex indexes ids directly.
    ''' </summary>
    Private team1contenttext() As String
    Private ids() As Integer

#Region "Werbung"
    Private Sub Main_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The panel covers the form until a database opens, and all editing controls are locked;
        ' only the open button stays usable.
        Werbungpanel.BringToFront()
        Werbungpanel.Visible = True
        changebuttonstatus(False)
        opendbbutton.Enabled = True

        Dim FileObject As Object
        Dim FileObject2 As Object
        ' If the game folder is missing, the fallback is the folder named on the first line of
        ' path.fhltm. When that file is missing too, bigfilepath stays empty.
        Try
            FileObject = CreateObject("Scripting.FileSystemObject")
            ' GetFolder throws when the folder does not exist, which is what moves control into
            ' the fallback branch.
            bigfilepath = FileObject.GetFolder(dbpath).Path
        Catch
            dbpath = "C:\Dokumente und Einstellungen\" + fifaversion + "\Lokale Einstellungen\Anwendungsdaten\MELVIFEN-Transfer-Manager\path.fhltm"
            FileObject2 = CreateObject("Scripting.FileSystemObject")
            Try
                ' If reading fails, bigfilepath is still empty and the next step turns it into a
                ' single backslash, so opening then looks for \Temp\Export\database.
                bigfilepath = FileObject2.OpenTextFile(dbpath).ReadLine
            Catch
            End Try
        End Try
        ' Appends a backslash unless the path ends in the character 8; a folder path ending in
        ' FIFA 09 therefore gains one here.
        If Not bigfilepath.EndsWith("8") Then
            bigfilepath += "\"
        End If
        ' The items are Integers 1 to 99, so selecting one needs an Integer value, which is why
        ' the list builders convert the jersey column with CInt.
        For i As Integer = 1 To 99
            team1jerseynumbersdropdown.Items.Add(i)
            team2jerseynumbersdropdown.Items.Add(i)
        Next
    End Sub
#End Region


#Region "Progressbar Functions"
    ''' <summary>
    ''' The before and after hooks only reset the bar; the during hooks advance it one step each
    ''' with a fixed loading or saving text.
    ''' </summary>
    Public Sub dobeforeloading()
        emptyprogressbar()

    End Sub
    Public Sub dowhileloading(ByVal text As String)
        changevalueprogressbar("Loading database...")
    End Sub
    Public Sub doafterloading()
        emptyprogressbar()

    End Sub
    Public Sub dobeforesaving()
        emptyprogressbar()

    End Sub
    Public Sub dowhilesaving(ByVal text As String)
        changevalueprogressbar("Saving database...")
    End Sub
    Public Sub doaftersaving()
        emptyprogressbar()

    End Sub
    ''' <summary>
    ''' Clears the label and restarts the bar at zero under the current progressbarmaximum, so every
    ''' load or save starts from an empty bar.
    ''' </summary>
    Private Sub emptyprogressbar()
        ProgressbarTextLabel.Text = ""
        ProgressBar.Maximum = progressbarmaximum
        ProgressBar.Value = 0
    End Sub


    ''' <summary>
    ''' Raising Value past Maximum throws ArgumentOutOfRangeException before the label is set; the
    ''' catch swallows it, so with maximum 10 and step 1 the eleventh call changes neither bar nor
    ''' label.
    ''' </summary>
    Private Sub changevalueprogressbar(ByVal statustext As String)
        Try
            ProgressBar.Value += progressbaraddvalue
            ProgressbarTextLabel.Text = statustext
            ProgressbarTextLabel.Refresh()
        Catch
            'do nothing
        End Try

    End Sub
#End Region

#Region "Online-Links"

    ''' <summary>
    ''' Opens the help page in the default browser; any failure to start the browser is ignored.
    ''' </summary>
    Private Sub helpbutton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles helpbutton.Click
        Try
            System.Diagnostics.Process.Start("http://www.league-portal.example/phpBB3/viewtopic.php?f=5&t=2121")
        Catch
            'do nothing
        End Try
    End Sub
    ''' <summary>
    ''' Opens the community page the same way, with any failure ignored.
    ''' </summary>
    Private Sub Myfhleditingbutton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles myfhleditingbutton.Click
        Try
            System.Diagnostics.Process.Start("http://www.league-portal.example/phpBB3/mods.php?mode=view&mod_fid=3&phpbb_autologin=AUTOLOGIN_TOKEN_PLACEHOLDER")
        Catch
            'do nothing
        End Try
    End Sub

#End Region

#Region "Opendatabase"
    ''' <summary>
    ''' Locates the database file, rebuilds it from the archive when it is missing, then loads it
    ''' and unlocks the team dropdowns only after a successful read. Any other exception is
    ''' swallowed by the outer catch.
    ''' </summary>
    Private Sub opendatabase_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles opendbbutton.Click
        Try
            ' Same path importfifadatabase exports to (Temp\Export\ plus database.bf without its
            ' extension), so a rebuilt file is found here.
            Dim fileToOpen As String = bigfilepath + "Temp\Export\database"
            Dim pathbackup As String = bigfilepath
            Dim opendb As Boolean = True

            ' Dir returns an empty string when no file matches, which serves as the missing-file
            ' test.
            If Dir(fileToOpen, FileAttribute.Normal) = "" Then
                Try
                    MsgBox("Your big-file is missing! It has to be in the directory C:\Program Files\EA SPORTS\FIFA 2010\.")

                    ' Any exception from the rebuild lands in the catch below, which cancels
                    ' opening by clearing opendb.
                    importfifadatabase()
                    MsgBox("The missing bigfile was successwillfy recreated! Now the original fifadatbase will be opened.")
                Catch
                    MsgBox("Database could not be rebuild due the fact that you have not enough place for backups! 1 GB is needed to run the whole operation!")
                    opendb = False
                End Try
            End If
            ' Restores the game folder to its value from before the rebuild attempt.
            bigfilepath = pathbackup

            If opendb = True Then
                Dim opendbreal As Boolean = True

                fifadb.filename = fileToOpen
                ' Controls stay locked during the read, so no handler can reach a half-loaded
                ' database.
                changebuttonstatus(False)
                Try
                    fifadb.fifadblesen()
                Catch
                    doafterloading()
                    opendbreal = False
                    MsgBox("Programm werde beenden")
                End Try
                ' fillarrays runs only after a successful read, because it resolves positions from
                ' the loaded table settings.
                If opendbreal = True Then
                    fillarrays()
                    team1dropdown.Enabled = True
                    team2dropdown.Enabled = True
                    ' Opening is one-shot: the open button is disabled and saving enabled; the
                    ' action buttons stay locked until a team selection re-enables them.
                    opendbbutton.Enabled = False
                    savedbbutton.Enabled = True
                    Werbungpanel.Visible = False
                End If

            End If
        Catch
            'do nothing
        End Try
    End Sub


#End Region

#Region "Save Datenbank"

    ''' <summary>
    ''' Switches every editing control at once; Main_Load and opendatabase_Click pass False to lock
    ''' the form, and the selection handlers later re-enable single buttons.
    ''' </summary>
    Private Sub changebuttonstatus(ByVal status As Boolean)
        savedbbutton.Enabled = status
        team1dropdown.Enabled = status
        team1transferbutton.Enabled = status
        team1nominatebutton.Enabled = status
        team1dismissbutton.Enabled = status
        team1jerseynumbersdropdown.Enabled = status
        team2dropdown.Enabled = status
        team2transferbutton.Enabled = status
        team2nominatebutton.Enabled = status
        team2dismissbutton.Enabled = status
        team2jerseynumbersdropdown.Enabled = status
    End Sub

#End Region

#Region "import fifadatabase"

    ''' <summary>
    ''' Returns a whole number from minimum to maximum inclusive. Rnd gives a value in [0, 1) and
    ''' CInt rounds, so the raw result can reach maximum + 1: for GetRandom(1, 99), Rnd 0.995 gives
    ''' 1 + 99 × 0.995 = 99.505, which rounds to 100 and is drawn again. Any exception returns
    ''' minimum.
    ''' </summary>
    Public Function GetRandom(ByVal minimum As Integer, ByVal maximum As Integer) As Integer
        Try
            ' Randomize reseeds from the system timer before every draw, including each retry.
            Randomize()
            Dim generatedvalue As Integer = CInt(minimum + (maximum - minimum + 1) * Rnd())

            While generatedvalue < minimum OrElse generatedvalue > maximum
                Randomize()
                generatedvalue = CInt(minimum + (maximum - minimum + 1) * Rnd())
            End While
            Return generatedvalue
        Catch ex As Exception
            Return minimum
        End Try

    End Function



    ''' <summary>
    ''' Re-resolves every cached table and field position against the loaded database. A table check
    ''' reads the name at fifadb.sortorder(table); a field check reads the name at that table's own
    ''' sortorder(field). On a mismatch getidfromtablename or getidfromfieldname supplies the
    ''' position by name. Each table is checked before its fields, because the field checks index
    ''' through the corrected table position.
    ''' </summary>
    Private Sub changevaribles()
        If fifadb.tbsettings(fifadb.sortorder(tbspielerid)).name <> "Spieler" Then
            tbspielerid = fifadb.getidfromtablename("Spieler")
        End If

        ' Field names are compared exactly; a renamed field is looked up afresh by name.
        If fifadb.tbsettings(fifadb.sortorder(tbspielerid)).fields(fifadb.tbsettings(fifadb.sortorder(tbspielerid)).sortorder(fldspielerid)).name <> "ID" Then
            fldspielerid = fifadb.getidfromfieldname(tbspielerid, "ID")
        End If

        If fifadb.tbsettings(fifadb.sortorder(tbspielerid)).fields(fifadb.tbsettings(fifadb.sortorder(tbspielerid)).sortorder(fldltrikotnr)).name <> "LTrikotnr" Then
            fldltrikotnr = fifadb.getidfromfieldname(tbspielerid, "LTrikotnr")
        End If

        If fifadb.tbsettings(fifadb.sortorder(tblizenz)).name <> "Lizenz" Then
            tblizenz = fifadb.getidfromtablename("Lizenz")
        End If

        If fifadb.tbsettings(fifadb.sortorder(tblizenz)).fields(fifadb.tbsettings(fifadb.sortorder(tblizenz)).sortorder(fldlereignis)).name <> "Lereignis" Then
            fldlereignis = fifadb.getidfromfieldname(tblizenz, "Lereignis")
        End If

        If fifadb.tbsettings(fifadb.sortorder(tblizenz)).fields(fifadb.tbsettings(fifadb.sortorder(tblizenz)).sortorder(fldlminute)).name <> "Lminute" Then
            fldlminute = fifadb.getidfromfieldname(tblizenz, "Lminute")
        End If

        If fifadb.tbsettings(fifadb.sortorder(tblizenz)).fields(fifadb.tbsettings(fifadb.sortorder(tblizenz)).sortorder(fldlspielerid)).name <> "Lspieler_ID" Then
            fldlspielerid = fifadb.getidfromfieldname(tblizenz, "Lspieler_ID")
        End If

        If fifadb.tbsettings(fifadb.sortorder(tblizenz)).fields(fifadb.tbsettings(fifadb.sortorder(tblizenz)).sortorder(fldlteamid)).name <> "Lteam_ID" Then
            fldlteamid = fifadb.getidfromfieldname(tblizenz, "Lteam_ID")
        End If

        If fifadb.tbsettings(fifadb.sortorder(tblizenz)).fields(fifadb.tbsettings(fifadb.sortorder(tblizenz)).sortorder(fldlaktion)).name <> "Laktion" Then
            fldlaktion = fifadb.getidfromfieldname(tblizenz, "Laktion")
        End If

        ' The lookup table whose TNAME and TID pairs turn name keys into display text in both list
        ' builders.
        If fifadb.tbsettings(fifadb.sortorder(tbldstindex1)).name <> "Ldstindex1" Then
            tbldstindex1 = fifadb.getidfromtablename("Ldstindex1")
        End If

        If fifadb.tbsettings(fifadb.sortorder(tbldstindex1)).fields(fifadb.tbsettings(fifadb.sortorder(tbldstindex1)).sortorder(fldtname)).name <> "TNAME" Then
            fldtname = fifadb.getidfromfieldname(tbldstindex1, "TNAME")
        End If

        If fifadb.tbsettings(fifadb.sortorder(tbldstindex1)).fields(fifadb.tbsettings(fifadb.sortorder(tbldstindex1)).sortorder(fldtid)).name <> "TID" Then
            fldtid = fifadb.getidfromfieldname(tbldstindex1, "TID")
        End If

        If fifadb.tbsettings(fifadb.sortorder(tbteams)).name <> "Teams" Then
            tbteams = fifadb.getidfromtablename("Teams")
        End If

        If fifadb.tbsettings(fifadb.sortorder(tbteams)).fields(fifadb.tbsettings(fifadb.sortorder(tbteams)).sortorder(fldtliederid)).name <> "TLIEDERID" Then
            fldtliederid = fifadb.getidfromfieldname(tbteams, "TLIEDERID")
        End If

        If fifadb.tbsettings(fifadb.sortorder(tbteams)).fields(fifadb.tbsettings(fifadb.sortorder(tbteams)).sortorder(fldtstadionid)).name <> "TSTADIONID" Then
            fldtstadionid = fifadb.getidfromfieldname(tbteams, "TSTADIONID")
        End If

        If fifadb.tbsettings(fifadb.sortorder(tbteams)).fields(fifadb.tbsettings(fifadb.sortorder(tbteams)).sortorder(fldtligaid)).name <> "Tliga_ID" Then
            fldtligaid = fifadb.getidfromfieldname(tbteams, "Tliga_ID")
        End If

        ' Stadien is resolved in tbteams, matching how both list builders and the pool test read
        ' fldtstadien.
        If fifadb.tbsettings(fifadb.sortorder(tbteams)).fields(fifadb.tbsettings(fifadb.sortorder(tbteams)).sortorder(fldtstadien)).name <> "Stadien" Then
            fldtstadien = fifadb.getidfromfieldname(tbteams, "Stadien")
        End If

        If fifadb.tbsettings(fifadb.sortorder(tbteams)).fields(fifadb.tbsettings(fifadb.sortorder(tbteams)).sortorder(fldttrainerid)).name <> "Ttrainer_ID" Then
            fldttrainerid = fifadb.getidfromfieldname(tbteams, "Ttrainer_ID")
        End If

        ' From here on every field is resolved in tbstadiennummer: SSITZ as the team key, SNAME,
        ' and the eleven lineup targets, including those named Trainer and ID.
        If fifadb.tbsettings(fifadb.sortorder(tbstadiennummer)).name <> "SNUMMER" Then
            tbstadiennummer = fifadb.getidfromtablename("SNUMMER")
        End If

        If fifadb.tbsettings(fifadb.sortorder(tbstadiennummer)).fields(fifadb.tbsettings(fifadb.sortorder(tbstadiennummer)).sortorder(fldstadionname)).name <> "SNAME" Then
            fldstadionname = fifadb.getidfromfieldname(tbstadiennummer, "SNAME")
        End If

        If fifadb.tbsettings(fifadb.sortorder(tbstadiennummer)).fields(fifadb.tbsettings(fifadb.sortorder(tbstadiennummer)).sortorder(fldstadionsitz)).name <> "SSITZ" Then
            fldstadionsitz = fifadb.getidfromfieldname(tbstadiennummer, "SSITZ")
        End If

        If fifadb.tbsettings(fifadb.sortorder(tbstadiennummer)).fields(fifadb.tbsettings(fifadb.sortorder(tbstadiennummer)).sortorder(fldstadioneinweihung)).name <> "SEINWEIHUNG" Then
            fldstadioneinweihung = fifadb.getidfromfieldname(tbstadiennummer, "SEINWEIHUNG")
        End If

        If fifadb.tbsettings(fifadb.sortorder(tbstadiennummer)).fields(fifadb.tbsettings(fifadb.sortorder(tbstadiennummer)).sortorder(fldstadionkapazität)).name <> "SKAPAZITAET" Then
            fldstadionkapazität = fifadb.getidfromfieldname(tbstadiennummer, "SKAPAZITAET")
        End If

        If fifadb.tbsettings(fifadb.sortorder(tbstadiennummer)).fields(fifadb.tbsettings(fifadb.sortorder(tbstadiennummer)).sortorder(fldstadionauslastung)).name <> "SAUSLASTUNG" Then
            fldstadionauslastung = fifadb.getidfromfieldname(tbstadiennummer, "SAUSLASTUNG")
        End If

        If fifadb.tbsettings(fifadb.sortorder(tbstadiennummer)).fields(fifadb.tbsettings(fifadb.sortorder(tbstadiennummer)).sortorder(fldtrainer)).name <> "Trainer" Then
            fldtrainer = fifadb.getidfromfieldname(tbstadiennummer, "Trainer")
        End If

        If fifadb.tbsettings(fifadb.sortorder(tbstadiennummer)).fields(fifadb.tbsettings(fifadb.sortorder(tbstadiennummer)).sortorder(fldtrid)).name <> "ID" Then
            fldtrid = fifadb.getidfromfieldname(tbstadiennummer, "ID")
        End If

        If fifadb.tbsettings(fifadb.sortorder(tbstadiennummer)).fields(fifadb.tbsettings(fifadb.sortorder(tbstadiennummer)).sortorder(fldtrnachname)).name <> "TRNACHNAME" Then
            fldtrnachname = fifadb.getidfromfieldname(tbstadiennummer, "TRNACHNAME")
        End If

        If fifadb.tbsettings(fifadb.sortorder(tbstadiennummer)).fields(fifadb.tbsettings(fifadb.sortorder(tbstadiennummer)).sortorder(fldtramplua)).name <> "TRAMPLUA" Then
            fldtramplua = fifadb.getidfromfieldname(tbstadiennummer, "TRAMPLUA")
        End If

        If fifadb.tbsettings(fifadb.sortorder(tbstadiennummer)).fields(fifadb.tbsettings(fifadb.sortorder(tbstadiennummer)).sortorder(fldtrakt1taktik)).name <> "TRAKT1TAKTIK" Then
            fldtrakt1taktik = fifadb.getidfromfieldname(tbstadiennummer, "TRAKT1TAKTIK")
        End If

        If fifadb.tbsettings(fifadb.sortorder(tbstadiennummer)).fields(fifadb.tbsettings(fifadb.sortorder(tbstadiennummer)).sortorder(fldtrampla1v1)).name <> "TRAMPLA1V1" Then
            fldtrampla1v1 = fifadb.getidfromfieldname(tbstadiennummer, "TRAMPLA1V1")
        End If

        If fifadb.tbsettings(fifadb.sortorder(tbstadiennummer)).fields(fifadb.tbsettings(fifadb.sortorder(tbstadiennummer)).sortorder(fldtrakt2taktik)).name <> "TRAKT2TAKTIK" Then
            fldtrakt2taktik = fifadb.getidfromfieldname(tbstadiennummer, "TRAKT2TAKTIK")
        End If

        If fifadb.tbsettings(fifadb.sortorder(tbstadiennummer)).fields(fifadb.tbsettings(fifadb.sortorder(tbstadiennummer)).sortorder(fldtrakt3taktik)).name <> "TRAKT3TAKTIK" Then
            fldtrakt3taktik = fifadb.getidfromfieldname(tbstadiennummer, "TRAKT3TAKTIK")
        End If
    End Sub
#End Region

#Region "Lists"
    ''' <summary>
    ''' Fills both team dropdowns from the player table after the positions are corrected. Entry 0
    ''' is the pool placeholder, and entries 1 onward pair the displayed field with its ID in ids,
    ''' sorted by the displayed text.
    ''' </summary>
    Private Sub fillarrays()

        changevaribles()
        ' ReDim takes the upper bound, so with n rows each array has n + 2 slots; slots 0 to n are
        ' used.
        ReDim team1contenttext(fifadb.tbsettings(fifadb.sortorder(tbspielerid)).inhaltanzahl + 1)
        ReDim ids(fifadb.tbsettings(fifadb.sortorder(tbspielerid)).inhaltanzahl + 1)
        team1contenttext(0) = "Keine Anfangself"
        ids(0) = 0

        ' Row i goes to slot i + 1, keeping slot 0 for the placeholder.
        For i As Integer = 0 To fifadb.tbsettings(fifadb.sortorder(tbspielerid)).inhaltanzahl - 1
            team1contenttext(i + 1) = fifadb.getelement(tbspielerid, fldltrikotnr, i)
            ids(i + 1) = fifadb.getelement(tbspielerid, fldspielerid, i)
        Next


        ' Exchange sort on the text, swapping ids in step so the pairs stay aligned. Setting j = 1
        ' makes Next continue at 2, restarting the scan after every swap. Starting at 2 never
        ' compares slot 1 with slot 0, so the placeholder stays first. Values compare as strings,
        ' so "10" sorts before "9".
        Dim cache As String = ""
        Dim idcache As Integer = 0
        For j As Integer = 2 To fifadb.tbsettings(fifadb.sortorder(tbspielerid)).inhaltanzahl
            If team1contenttext(j) < team1contenttext(j - 1) Then
                cache = team1contenttext(j)
                team1contenttext(j) = team1contenttext(j - 1)
                team1contenttext(j - 1) = cache

                idcache = ids(j)
                ids(j) = ids(j - 1)
                ids(j - 1) = idcache

                j = 1
            End If
        Next


        ' Adds slots 0 to n to both dropdowns, so each dropdown index equals the matching ids
        ' index.
        For i As Integer = 0 To fifadb.tbsettings(fifadb.sortorder(tbspielerid)).inhaltanzahl
            team1dropdown.Items.Add(team1contenttext(i))
            team2dropdown.Items.Add(team1contenttext(i))

        Next

    End Sub
#End Region

#Region "save Database"

    ''' <summary>
    ''' Writes the in-memory database to disk through fifadb.savedb; on failure the bar is reset and
    ''' a message is shown.
    ''' </summary>
    Private Sub savedb(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles savedbbutton.Click
        Try


            Try
                fifadb.savedb()
                MsgBox("Datenbank gespeichert")
            Catch
                doaftersaving()
                MsgBox("Database could not be saved because the erkannt filename has not benn found")
            End Try

        Catch
            'do nothing
        End Try

    End Sub

#End Region

#Region "List1"
    ''' <summary>
    ''' Lists one team's players. It takes every Lizenz row whose Lteam_ID matches the selected
    ''' team. Each row is joined to the Teams row whose fldtstadien value equals the row's Laktion,
    ''' for the name parts and position.
    ''' </summary>
    Private Sub emptylist(ByVal playerlist As DataGridView, ByVal teamdropdown As ComboBox)
        ' Each entry is a seven-slot row: 0 jersey (Lereignis), 1 display name, 2 position, 3
        ' Lspieler_ID, 4 Lminute, 5 Laktion; slot 6 stays empty. The action handlers read cells 0,
        ' 3, 4 and 5 back from the grid.
        Dim contenttextList()() As String
        playerlist.Rows.Clear()
        Dim counter As Integer
        Dim found As Short
        Dim temp3 As String
        Dim temp As String
        Dim firstname As String = ""
        Dim temp2 As String
        Dim familyname As String = ""
        temp = ""
        temp2 = ""
        temp3 = ""
        Dim temp4 As String = ""
        found = 0
        counter = 0
        Dim tmp() As String

        For index As Integer = 0 To fifadb.tbsettings(fifadb.sortorder(tblizenz)).inhaltanzahl - 1
            firstname = ""
            familyname = ""
            temp = ""
            temp2 = ""
            temp3 = ""
            temp4 = ""
            ' ids maps the dropdown index to the team id; the selection handlers call this method
            ' only for indexes above 0.
            If fifadb.getelement(tblizenz, fldlteamid, index) = ids(teamdropdown.SelectedIndex) Then
                For index2 As Integer = 0 To fifadb.tbsettings(fifadb.sortorder(tbteams)).inhaltanzahl - 1
                    ' Nested-scan join costing one pass over Teams per matching Lizenz row; the
                    ' first matching Teams row wins.
                    If fifadb.getelement(tblizenz, fldlaktion, index) = fifadb.getelement(tbteams, fldtstadien, index2) Then
                        firstname = fifadb.getelement(tbteams, fldtliederid, index2)
                        familyname = fifadb.getelement(tbteams, fldtstadionid, index2)
                        temp3 = fifadb.getelement(tbteams, fldttrainerid, index2)
                        temp4 = fifadb.getpositionfromid(fifadb.getelement(tbteams, fldtligaid, index2))
                        ' A positive override key replaces familyname, and if it equals firstname,
                        ' firstname becomes 0, so the same key is not used for both name parts.
                        If CInt(temp3) > 0 Then
                            familyname = temp3
                            If temp3 = firstname Then
                                firstname = 0
                            End If
                        End If
                        Exit For
                    End If
                Next

                found = 0
                ' The name parts are keys into tbldstindex1, and the text shown is its fldtid
                ' value. The scan stops once two matches are counted.
                For index2 As Integer = 0 To fifadb.tbsettings(fifadb.sortorder(tbldstindex1)).inhaltanzahl - 1
                    If fifadb.getelement(tbldstindex1, fldtname, index2) = firstname Then
                        temp = fifadb.getelement(tbldstindex1, fldtid, index2)
                        found += 1S
                    End If

                    If fifadb.getelement(tbldstindex1, fldtname, index2) = familyname Then
                        temp2 = fifadb.getelement(tbldstindex1, fldtid, index2)
                        found += 1S
                    End If
                    If found > 1 Then
                        Exit For
                    End If
                Next
                ' Grows the array by one row per match, with upper bound counter + 1 keeping one
                ' spare slot. When no row matches, the array is never allocated, but the loops
                ' below then run zero times.
                ReDim Preserve contenttextList(counter + 1)
                contenttextList(counter) = New String(6) {}
                contenttextList(counter)(0) = fifadb.getelement(tblizenz, fldlereignis, index).ToString
                contenttextList(counter)(1) = temp2
                ' The display name is the family text, then the first text: texts F and G give "F
                ' G"; with no first text, only the family text shows.
                If temp <> "" Then
                    contenttextList(counter)(1) += " " + temp
                End If

                contenttextList(counter)(2) = temp4
                contenttextList(counter)(3) = fifadb.getelement(tblizenz, fldlspielerid, index).ToString
                contenttextList(counter)(4) = fifadb.getelement(tblizenz, fldlminute, index).ToString
                contenttextList(counter)(5) = fifadb.getelement(tblizenz, fldlaktion, index).ToString
                counter = counter + 1
            End If

        Next
        ' Exchange sort by display name: setting i = 0 makes Next resume at 1, restarting the scan
        ' after each swap.
        For i As Integer = 1 To counter - 1
            If contenttextList(i)(1) < contenttextList(i - 1)(1) Then
                tmp = contenttextList(i)
                contenttextList(i) = contenttextList(i - 1)
                contenttextList(i - 1) = tmp
                i = 0
            End If

        Next

        For i As Integer = 0 To counter - 1
            ' Column 0 becomes an Integer so it equals the Integer items of the jersey dropdown
            ' when a row is selected.
            playerlist.Rows.Add(CInt(contenttextList(i)(0)), contenttextList(i)(1), contenttextList(i)(2), contenttextList(i)(3), contenttextList(i)(4), contenttextList(i)(5))
        Next


    End Sub

    ''' <summary>
    ''' Lists the free-agent pool: every Teams row whose fldtstadien value is not the Laktion of any
    ''' Lizenz row.
    ''' </summary>
    Private Sub Emptylist2(ByVal playerlist As DataGridView, ByVal teamdropdown As ComboBox)
        Dim contenttextList()() As String
        playerlist.Rows.Clear()
        Dim counter As Integer
        Dim found As Short
        Dim trikotnumbertrue As Boolean
        Dim vome As String
        Dim firstname As String
        Dim temp As String = ""
        Dim trikotnr As Integer
        Dim familyname As String
        Dim temp2 As String = ""
        firstname = ""
        familyname = ""
        vome = ""
        Dim temp4 As String = ""
        found = 0
        counter = 0
        trikotnr = 0
        trikotnumbertrue = True
        ' Caches every Laktion value once, so the per-row test below needs no database reads. The
        ' bound inhaltanzahl gives one extra slot that is never read.
        Dim counter1(fifadb.tbsettings(fifadb.sortorder(tblizenz)).inhaltanzahl) As Integer
        Dim tmp() As String

        For i As Integer = 0 To fifadb.tbsettings(fifadb.sortorder(tblizenz)).inhaltanzahl - 1
            counter1(i) = fifadb.getelement(tblizenz, fldlaktion, i)
        Next

        For index As Integer = 0 To fifadb.tbsettings(fifadb.sortorder(tbteams)).inhaltanzahl - 1
            temp = ""
            temp2 = ""
            firstname = ""
            familyname = ""
            vome = ""
            temp4 = ""
            ' trikotnr holds this Teams row's fldtstadien key, the value a Lizenz row would store
            ' in Laktion.
            trikotnr = fifadb.getelement(tbteams, fldtstadien, index)
            trikotnumbertrue = True
            ' The row is listed only when no Lizenz row refers to its key.
            For i As Integer = 0 To fifadb.tbsettings(fifadb.sortorder(tblizenz)).inhaltanzahl - 1
                If counter1(i) = trikotnr Then
                    trikotnumbertrue = False
                    Exit For
                End If
            Next
            If trikotnumbertrue Then
                ' Same name rules as emptylist, but here temp is the first-name key and temp2 the
                ' family key.
                temp = fifadb.getelement(tbteams, fldtliederid, index)
                temp2 = fifadb.getelement(tbteams, fldtstadionid, index)
                vome = fifadb.getelement(tbteams, fldttrainerid, index)
                temp4 = fifadb.getpositionfromid(fifadb.getelement(tbteams, fldtligaid, index))
                If CInt(vome) > 0 Then
                    temp2 = vome
                    If vome = temp Then
                        temp = 0
                    End If
                End If
                found = 0
                ' Lookup by TNAME that stops after two counted matches, as in emptylist.
                For index2 As Integer = 0 To fifadb.tbsettings(fifadb.sortorder(tbldstindex1)).inhaltanzahl - 1
                    If fifadb.getelement(tbldstindex1, fldtname, index2) = temp Then
                        firstname = fifadb.getelement(tbldstindex1, fldtid, index2)
                        found += 1S
                    End If

                    If fifadb.getelement(tbldstindex1, fldtname, index2) = temp2 Then
                        familyname = fifadb.getelement(tbldstindex1, fldtid, index2)
                        found += 1S
                    End If
                    If found > 1 Then
                        Exit For
                    End If
                Next

                ReDim Preserve contenttextList(counter + 1)
                contenttextList(counter) = New String(6) {}

                ' With no Lizenz row holding a jersey, a random number from 1 to 99 is shown; a
                ' transfer or nomination copies it into Lereignis.
                contenttextList(counter)(0) = GetRandom(1, 99).ToString
                contenttextList(counter)(1) = familyname
                If firstname <> "" Then
                    contenttextList(counter)(1) += " " + firstname
                End If
                contenttextList(counter)(2) = temp4
                ' A free agent has no Lizenz row, so slot 3 holds no player key and slot 4 is empty.
                contenttextList(counter)(3) = ""
                contenttextList(counter)(4) = ""
                ' Slot 5 carries the Teams key so that a transfer or nomination can store it as
                ' the new row's Laktion.
                contenttextList(counter)(5) = trikotnr.ToString
                counter = counter + 1
            End If


        Next
        For i As Integer = 1 To counter - 1
            If contenttextList(i)(1) < contenttextList(i - 1)(1) Then
                tmp = contenttextList(i)
                contenttextList(i) = contenttextList(i - 1)
                contenttextList(i - 1) = tmp
                i = 0
            End If

        Next

        For i As Integer = 0 To counter - 1
            playerlist.Rows.Add(CInt(contenttextList(i)(0)), contenttextList(i)(1), contenttextList(i)(2), contenttextList(i)(3), contenttextList(i)(4), contenttextList(i)(5))
        Next


    End Sub

#End Region

#Region "Team 1"


    ''' <summary>
    ''' Rebuilds team 1's grid (the pool for index 0), then sets the buttons from both selections. A
    ''' pool on either side disables nominate and jersey on both sides, dismiss on the pool side and
    ''' transfer on the other side, leaving only transfer from the pool into a team. The same
    ''' selection on both sides disables transfer and nominate.
    ''' </summary>
    Private Sub changestatus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles team1dropdown.SelectedIndexChanged
        Try
            If team1dropdown.SelectedIndex = 0 Then
                Emptylist2(playerlist1, team1dropdown)
            Else
                emptylist(playerlist1, team1dropdown)
            End If
            team1transferbutton.Enabled = True
            team1nominatebutton.Enabled = True
            team1dismissbutton.Enabled = True
            team1jerseynumbersdropdown.Enabled = True

            team2nominatebutton.Enabled = True
            team2transferbutton.Enabled = True
            team2jerseynumbersdropdown.Enabled = True

            If team1dropdown.SelectedIndex = 0 Then
                team1nominatebutton.Enabled = False
                team1dismissbutton.Enabled = False
                team1jerseynumbersdropdown.Enabled = False
                team2nominatebutton.Enabled = False
                team2transferbutton.Enabled = False
                team2jerseynumbersdropdown.Enabled = False

            End If

            If team2dropdown.SelectedIndex = 0 Then
                team2nominatebutton.Enabled = False
                team2dismissbutton.Enabled = False
                team2jerseynumbersdropdown.Enabled = False
                team1nominatebutton.Enabled = False
                team1transferbutton.Enabled = False
                team1jerseynumbersdropdown.Enabled = False
            End If

            ' Moving or copying a player onto his own team is blocked; dismiss stays available.
            If team1dropdown.SelectedIndex = team2dropdown.SelectedIndex Then
                team1transferbutton.Enabled = False
                team1nominatebutton.Enabled = False
                team2transferbutton.Enabled = False
                team2nominatebutton.Enabled = False

            End If

        Catch
            'do nothing
        End Try
    End Sub
    ''' <summary>
    ''' Applies the same rules as changestatus after rebuilding team 2's grid, with the sides
    ''' swapped.
    ''' </summary>
    Private Sub changestatus2(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles team2dropdown.SelectedIndexChanged
        Try
            If team2dropdown.SelectedIndex = 0 Then
                Emptylist2(playerlist2, team2dropdown)
            Else
                emptylist(playerlist2, team2dropdown)
            End If

            team2transferbutton.Enabled = True
            team2nominatebutton.Enabled = True
            team2dismissbutton.Enabled = True
            team2jerseynumbersdropdown.Enabled = True

            team1nominatebutton.Enabled = True
            team1transferbutton.Enabled = True
            team1jerseynumbersdropdown.Enabled = True

            If team2dropdown.SelectedIndex = 0 Then
                team2nominatebutton.Enabled = False
                team2dismissbutton.Enabled = False
                team2jerseynumbersdropdown.Enabled = False
                team1nominatebutton.Enabled = False
                team1transferbutton.Enabled = False
                team1jerseynumbersdropdown.Enabled = False


            End If

            If team1dropdown.SelectedIndex = 0 Then
                team1nominatebutton.Enabled = False
                team1dismissbutton.Enabled = False
                team1jerseynumbersdropdown.Enabled = False
                team2nominatebutton.Enabled = False
                team2transferbutton.Enabled = False
                team2jerseynumbersdropdown.Enabled = False
            End If

            If team1dropdown.SelectedIndex = team2dropdown.SelectedIndex Then
                team1transferbutton.Enabled = False
                team1nominatebutton.Enabled = False
                team2transferbutton.Enabled = False
                team2nominatebutton.Enabled = False
            End If
        Catch
            'do nothing
        End Try
    End Sub
    ''' <summary>
    ''' Shows the selected player's jersey in the dropdown. When this changes the selected item,
    ''' SelectedIndexChanged fires and changenumber writes the same number back to the player's
    ''' Lizenz row.
    ''' </summary>
    Private Sub playerlist1_SelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles playerlist1.SelectionChanged
        If playerlist1.SelectedRows.Count > 0 Then
            team1jerseynumbersdropdown.SelectedItem = playerlist1.Rows(playerlist1.SelectedRows(0).Index).Cells(0).Value
        End If
    End Sub


    Private Sub playerlist2_SelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles playerlist2.SelectionChanged
        If playerlist2.SelectedRows.Count > 0 Then
            team2jerseynumbersdropdown.SelectedItem = playerlist2.Rows(playerlist2.SelectedRows(0).Index).Cells(0).Value
        End If
    End Sub


#End Region

#Region "change active trikotnumber"

    ''' <summary>
    ''' Writes the chosen jersey into Lereignis of the Lizenz row whose Lspieler_ID is the selected
    ''' row's cell 3, then updates the grid cell. With no selected row, SelectedRows(0) throws and
    ''' the catch drops the change.
    ''' </summary>
    Private Sub changenumber(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles team1jerseynumbersdropdown.SelectedIndexChanged
        Try
            fifadb.addentry(team1jerseynumbersdropdown.SelectedItem.ToString, tblizenz, fldlereignis, fifadb.getindexfromentry(tblizenz, fldlspielerid, playerlist1.Rows(playerlist1.SelectedRows(0).Index).Cells(3).Value))

            playerlist1.Rows(playerlist1.SelectedRows(0).Index).Cells(0).Value = CInt(team1jerseynumbersdropdown.SelectedItem)
        Catch
            'do nothing
        End Try
    End Sub


#End Region

#Region "Actions Team 1"

    ''' <summary>
    ''' Moves the selected team 1 player to team 2. From the pool it writes a new Lizenz row; from a
    ''' team it reassigns the existing row after handing the player's slot to a teammate. Both grids
    ''' are rebuilt afterwards.
    ''' </summary>
    Private Sub ok_button_click(ByVal sender As Object, ByVal e As System.EventArgs) Handles team1transferbutton.Click
        Try
            Dim i As Integer


            'team1
            If team1dropdown.SelectedIndex = 0 Then

                ' spielermax is the current row count, used as the row index for every field
                ' written below, one past the last existing row.
                Dim spielermax As Integer = fifadb.tbsettings(fifadb.sortorder(tblizenz)).inhaltanzahl


                i = 0
                Dim counter As String = ""

                ' The new key is one above the largest Lspieler_ID: keys 12, 40 and 7 give 41, and
                ' with no rows, or none above 0, it is 1.
                For counter22 As Integer = 0 To fifadb.tbsettings(fifadb.sortorder(tblizenz)).inhaltanzahl - 1
                    counter = fifadb.getelement(tblizenz, fldlspielerid, counter22)
                    If CInt(counter) > i Then
                        i = CInt(counter)
                    End If
                Next
                i = i + 1
                fifadb.addentry(i.ToString, tblizenz, fldlspielerid, spielermax)


                fifadb.addentry(playerlist1.Rows(playerlist1.SelectedRows(0).Index).Cells(0).Value.ToString, tblizenz, fldlereignis, spielermax)

                ' New rows start at Lminute 29, the value the slot handoff and the regeneration
                ' routine treat as free to reassign.
                fifadb.addentry("29", tblizenz, fldlminute, spielermax)

                fifadb.addentry(ids(team2dropdown.SelectedIndex).ToString, tblizenz, fldlteamid, spielermax)


                ' Cell 5 holds the Teams key from Emptylist2, stored as the new row's Laktion.
                fifadb.addentry(playerlist1.Rows(playerlist1.SelectedRows(0).Index).Cells(5).Value.ToString, tblizenz, fldlaktion, spielermax)
            Else


                ' A team must list more than 18 rows to give one up, so this button never takes a
                ' team below 18 listed players.
                If playerlist1.RowCount > 18 Then
                    ' If the leaver's Lminute is not 29, the first row at 29 takes it over, or
                    ' else the first row at 28. A leaver at 5 with teammates at 29 and 28 leaves
                    ' the 29 row holding 5, in the grid and in the database.
                    If CInt(playerlist1.Rows(playerlist1.SelectedRows(0).Index).Cells(4).Value) <> 29 Then

                        Dim changed As Boolean = False
                        For counter22 As Integer = 0 To playerlist1.RowCount - 1

                            If CInt(playerlist1.Rows(counter22).Cells(4).Value) = 29 Then
                                playerlist1.Rows(counter22).Cells(4).Value = playerlist1.Rows(playerlist1.SelectedRows(0).Index).Cells(4).Value

                                fifadb.addentry(playerlist1.Rows(counter22).Cells(4).Value.ToString, tblizenz, fldlminute, fifadb.getindexfromentry(tblizenz, fldlspielerid, playerlist1.Rows(counter22).Cells(3).Value))
                                changed = True
                                Exit For

                            End If

                        Next
                        If Not changed = True Then
                            For counter22 As Integer = 0 To playerlist1.RowCount - 1

                                If CInt(playerlist1.Rows(counter22).Cells(4).Value) = 28 Then
                                    playerlist1.Rows(counter22).Cells(4).Value = playerlist1.Rows(playerlist1.SelectedRows(0).Index).Cells(4).Value

                                    fifadb.addentry(playerlist1.Rows(counter22).Cells(4).Value.ToString, tblizenz, fldlminute, fifadb.getindexfromentry(tblizenz, fldlspielerid, playerlist1.Rows(counter22).Cells(3).Value))
                                    Exit For

                                End If

                            Next

                        End If
                    End If

                    ' Then the row itself moves: Lteam_ID becomes team 2's id and Lminute is set
                    ' to -2.
                    fifadb.addentry(ids(team2dropdown.SelectedIndex).ToString, tblizenz, fldlteamid, fifadb.getindexfromentry(tblizenz, fldlspielerid, playerlist1.Rows(playerlist1.SelectedRows(0).Index).Cells(3).Value))
                    fifadb.addentry("-2", tblizenz, fldlminute, fifadb.getindexfromentry(tblizenz, fldlspielerid, playerlist1.Rows(playerlist1.SelectedRows(0).Index).Cells(3).Value))

                Else
                    MsgBox("You cant transfer this player because there are only 18 players in your list")

                End If
            End If
            ' Team 2 is always refreshed as a team, because changestatus disables this button
            ' whenever team 2 shows the pool.
            If team1dropdown.SelectedIndex = 0 Then Emptylist2(playerlist1, team1dropdown) Else emptylist(playerlist1, team1dropdown)
            emptylist(playerlist2, team2dropdown)
        Catch
            'do nothing
        End Try
    End Sub


    ''' <summary>
    ''' Adds a second Lizenz row for the selected player in team 2, with a fresh key, jersey from
    ''' cell 0, Laktion from cell 5 and Lminute 29. The player's team 1 row is left as it is, so
    ''' only team 2's grid is rebuilt.
    ''' </summary>
    Private Sub ok_button_copy_click(ByVal sender As Object, ByVal e As System.EventArgs) Handles team1nominatebutton.Click
        Try

            Dim spielermax As Integer = fifadb.tbsettings(fifadb.sortorder(tblizenz)).inhaltanzahl


            Dim i As Integer = 0
            Dim counter As String = ""

            ' Same next-key rule as the transfer: one above the largest Lspieler_ID, or 1 when
            ' none is above 0.
            For counter22 As Integer = 0 To fifadb.tbsettings(fifadb.sortorder(tblizenz)).inhaltanzahl - 1
                counter = fifadb.getelement(tblizenz, fldlspielerid, counter22)
                If CInt(counter) > i Then
                    i = CInt(counter)
                End If
            Next
            i = i + 1
            fifadb.addentry(i.ToString, tblizenz, fldlspielerid, spielermax)

            fifadb.addentry(playerlist1.Rows(playerlist1.SelectedRows(0).Index).Cells(0).Value.ToString, tblizenz, fldlereignis, spielermax)

            fifadb.addentry("29", tblizenz, fldlminute, spielermax)
            fifadb.addentry(ids(team2dropdown.SelectedIndex).ToString, tblizenz, fldlteamid, spielermax)

            fifadb.addentry(playerlist1.Rows(playerlist1.SelectedRows(0).Index).Cells(5).Value.ToString, tblizenz, fldlaktion, spielermax)
            emptylist(playerlist2, team2dropdown)

        Catch
            'do nothing
        End Try


    End Sub

    ''' <summary>
    ''' Deletes the selected player's Lizenz row from team 1, first handing the player's slot to a
    ''' teammate by the same 29-then-28 rule as a transfer. It only acts when more than 18 rows are
    ''' listed.
    ''' </summary>
    Private Sub dismiss_button_click(ByVal sender As Object, ByVal e As System.EventArgs) Handles team1dismissbutton.Click
        Try
            If playerlist1.RowCount > 18 Then
                If CInt(playerlist1.Rows(playerlist1.SelectedRows(0).Index).Cells(4).Value) <> 29 Then

                    Dim changed As Boolean = False
                    For counter22 As Integer = 0 To playerlist1.RowCount - 1

                        If CInt(playerlist1.Rows(counter22).Cells(4).Value) = 29 Then
                            playerlist1.Rows(counter22).Cells(4).Value = playerlist1.Rows(playerlist1.SelectedRows(0).Index).Cells(4).Value

                            fifadb.addentry(playerlist1.Rows(counter22).Cells(4).Value.ToString, tblizenz, fldlminute, fifadb.getindexfromentry(tblizenz, fldlspielerid, playerlist1.Rows(counter22).Cells(3).Value))
                            changed = True
                            Exit For

                        End If

                    Next
                    If Not changed = True Then
                        For counter22 As Integer = 0 To playerlist1.RowCount - 1

                            If CInt(playerlist1.Rows(counter22).Cells(4).Value) = 28 Then
                                playerlist1.Rows(counter22).Cells(4).Value = playerlist1.Rows(playerlist1.SelectedRows(0).Index).Cells(4).Value

                                fifadb.addentry(playerlist1.Rows(counter22).Cells(4).Value.ToString, tblizenz, fldlminute, fifadb.getindexfromentry(tblizenz, fldlspielerid, playerlist1.Rows(counter22).Cells(3).Value))

                                Exit For

                            End If

                        Next

                    End If

                End If
                ' deleterow takes a row index, found through the Lspieler_ID key held in cell 3.
                fifadb.deleterow(tblizenz, fifadb.getindexfromentry(tblizenz, fldlspielerid, playerlist1.Rows(playerlist1.SelectedRows(0).Index).Cells(3).Value))
                emptylist(playerlist1, team1dropdown)

                ' A player whose Teams key no longer appears in any Lizenz row is listed in the
                ' pool, so the pool grid is rebuilt when team 2 shows it.
                If team2dropdown.SelectedIndex = 0 Then
                    Emptylist2(playerlist2, team2dropdown)
                End If

            Else
                MsgBox("You cant dismiss this Man! There are only 18 Players in your List!")
            End If
        Catch
            'do nothing
        End Try
    End Sub

#End Region

#Region "Actions Team 2"
    ''' <summary>
    ''' Team 2 counterpart of changenumber, writing the jersey of the row selected in playerlist2.
    ''' </summary>
    Private Sub changenumbre(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles team2jerseynumbersdropdown.SelectedIndexChanged
        Try
            fifadb.addentry(team2jerseynumbersdropdown.SelectedItem.ToString, tblizenz, fldlereignis, fifadb.getindexfromentry(tblizenz, fldlspielerid, playerlist2.Rows(playerlist2.SelectedRows(0).Index).Cells(3).Value))

            playerlist2.Rows(playerlist2.SelectedRows(0).Index).Cells(0).Value = CInt(team2jerseynumbersdropdown.SelectedItem)
        Catch
            'do nothing
        End Try
    End Sub

    ''' <summary>
    ''' Team 2 counterpart of the team 1 transfer: moves the selected team 2 player to team 1, using
    ''' ids(team1dropdown.SelectedIndex) as the new Lteam_ID.
    ''' </summary>
    Private Sub ok_button_click_team2(ByVal sender As Object, ByVal e As System.EventArgs) Handles team2transferbutton.Click
        Try


            Dim i As Integer


            If team2dropdown.SelectedIndex = 0 Then

                Dim spielermax As Integer = fifadb.tbsettings(fifadb.sortorder(tblizenz)).inhaltanzahl


                i = 0
                Dim counter As String = ""

                For counter22 As Integer = 0 To fifadb.tbsettings(fifadb.sortorder(tblizenz)).inhaltanzahl - 1
                    counter = fifadb.getelement(tblizenz, fldlspielerid, counter22)
                    If CInt(counter) > i Then
                        i = CInt(counter)
                    End If
                Next
                i = i + 1
                fifadb.addentry(i.ToString, tblizenz, fldlspielerid, spielermax)

                fifadb.addentry(playerlist2.Rows(playerlist2.SelectedRows(0).Index).Cells(0).Value.ToString, tblizenz, fldlereignis, spielermax)

                fifadb.addentry("29", tblizenz, fldlminute, spielermax)

                fifadb.addentry(ids(team1dropdown.SelectedIndex).ToString, tblizenz, fldlteamid, spielermax)

                fifadb.addentry(playerlist2.Rows(playerlist2.SelectedRows(0).Index).Cells(5).Value.ToString, tblizenz, fldlaktion, spielermax)
            Else


                ' Same minimum of more than 18 listed rows and the same 29-then-28 slot handoff as
                ' on the team 1 side.
                If playerlist2.RowCount > 18 Then
                    If CInt(playerlist2.Rows(playerlist2.SelectedRows(0).Index).Cells(4).Value) <> 29 Then

                        Dim changed As Boolean = False
                        For counter22 As Integer = 0 To playerlist2.RowCount - 1

                            If CInt(playerlist2.Rows(counter22).Cells(4).Value) = 29 Then
                                playerlist2.Rows(counter22).Cells(4).Value = playerlist2.Rows(playerlist2.SelectedRows(0).Index).Cells(4).Value

                                fifadb.addentry(playerlist2.Rows(counter22).Cells(4).Value.ToString, tblizenz, fldlminute, fifadb.getindexfromentry(tblizenz, fldlspielerid, playerlist2.Rows(counter22).Cells(3).Value))
                                changed = True
                                Exit For

                            End If

                        Next
                        If Not changed = True Then
                            For counter22 As Integer = 0 To playerlist2.RowCount - 1

                                If CInt(playerlist2.Rows(counter22).Cells(4).Value) = 28 Then
                                    playerlist2.Rows(counter22).Cells(4).Value = playerlist2.Rows(playerlist2.SelectedRows(0).Index).Cells(4).Value

                                    fifadb.addentry(playerlist2.Rows(counter22).Cells(4).Value.ToString, tblizenz, fldlminute, fifadb.getindexfromentry(tblizenz, fldlspielerid, playerlist2.Rows(counter22).Cells(3).Value))
                                    Exit For

                                End If

                            Next

                        End If
                    End If


                    ' The row moves to team 1 and its Lminute becomes -2, found again by the key
                    ' in cell 3.
                    fifadb.addentry(ids(team1dropdown.SelectedIndex).ToString, tblizenz, fldlteamid, fifadb.getindexfromentry(tblizenz, fldlspielerid, playerlist2.Rows(playerlist2.SelectedRows(0).Index).Cells(3).Value))
                    fifadb.addentry("-2", tblizenz, fldlminute, fifadb.getindexfromentry(tblizenz, fldlspielerid, playerlist2.Rows(playerlist2.SelectedRows(0).Index).Cells(3).Value))

                Else
                    MsgBox("You cant transfer this player because there are only 18 players in your list")

                End If
            End If
            If team2dropdown.SelectedIndex = 0 Then Emptylist2(playerlist2, team2dropdown) Else emptylist(playerlist2, team2dropdown)
            emptylist(playerlist1, team1dropdown)
        Catch
            'do nothing
        End Try
    End Sub


    ''' <summary>
    ''' Team 2 counterpart of nominate: adds a row for the selected player in team 1 and rebuilds
    ''' only playerlist1.
    ''' </summary>
    Private Sub ok_button_copy_click2(ByVal sender As Object, ByVal e As System.EventArgs) Handles team2nominatebutton.Click
        Try


            Dim spielermax As Integer = fifadb.tbsettings(fifadb.sortorder(tblizenz)).inhaltanzahl


            Dim i As Integer = 0
            Dim counter As String = ""

            For counter22 As Integer = 0 To fifadb.tbsettings(fifadb.sortorder(tblizenz)).inhaltanzahl - 1
                counter = fifadb.getelement(tblizenz, fldlspielerid, counter22)
                If CInt(counter) > i Then
                    i = CInt(counter)
                End If
            Next
            i = i + 1
            fifadb.addentry(i.ToString, tblizenz, fldlspielerid, spielermax)

            fifadb.addentry(playerlist2.Rows(playerlist2.SelectedRows(0).Index).Cells(0).Value.ToString, tblizenz, fldlereignis, spielermax)

            fifadb.addentry("29", tblizenz, fldlminute, spielermax)

            fifadb.addentry(ids(team1dropdown.SelectedIndex).ToString, tblizenz, fldlteamid, spielermax)

            fifadb.addentry(playerlist2.Rows(playerlist2.SelectedRows(0).Index).Cells(5).Value.ToString, tblizenz, fldlaktion, spielermax)
            emptylist(playerlist1, team1dropdown)

        Catch
            'do nothing
        End Try
    End Sub
    ''' <summary>
    ''' Team 2 counterpart of dismiss: slot handoff, deletion of the row found by cell 3, then a
    ''' rebuild of team 2 and of the pool if team 1 shows it.
    ''' </summary>
    Private Sub dismiss_button_click2(ByVal sender As Object, ByVal e As System.EventArgs) Handles team2dismissbutton.Click
        Try


            If playerlist2.RowCount > 18 Then
                If CInt(playerlist2.Rows(playerlist2.SelectedRows(0).Index).Cells(4).Value) <> 29 Then

                    Dim changed As Boolean = False
                    For counter22 As Integer = 0 To playerlist2.RowCount - 1

                        If CInt(playerlist2.Rows(counter22).Cells(4).Value) = 29 Then
                            playerlist2.Rows(counter22).Cells(4).Value = playerlist2.Rows(playerlist2.SelectedRows(0).Index).Cells(4).Value

                            fifadb.addentry(playerlist2.Rows(counter22).Cells(4).Value.ToString, tblizenz, fldlminute, fifadb.getindexfromentry(tblizenz, fldlspielerid, playerlist2.Rows(counter22).Cells(3).Value))
                            changed = True
                            Exit For

                        End If

                    Next
                    If Not changed = True Then
                        For counter22 As Integer = 0 To playerlist2.RowCount - 1

                            If CInt(playerlist2.Rows(counter22).Cells(4).Value) = 28 Then
                                playerlist2.Rows(counter22).Cells(4).Value = playerlist2.Rows(playerlist2.SelectedRows(0).Index).Cells(4).Value

                                fifadb.addentry(playerlist2.Rows(counter22).Cells(4).Value.ToString, tblizenz, fldlminute, fifadb.getindexfromentry(tblizenz, fldlspielerid, playerlist2.Rows(counter22).Cells(3).Value))
                                Exit For

                            End If

                        Next

                    End If


                End If
                fifadb.deleterow(tblizenz, fifadb.getindexfromentry(tblizenz, fldlspielerid, playerlist2.Rows(playerlist2.SelectedRows(0).Index).Cells(3).Value))
                emptylist(playerlist2, team2dropdown)

                If team1dropdown.SelectedIndex = 0 Then
                    Emptylist2(playerlist1, team1dropdown)
                End If
            Else
                MsgBox("You cant dismiss this Man! There are only 18 Players in your List!")
            End If
        Catch
            'do nothing
        End Try

    End Sub
#End Region

#Region "Pictureboxklick"
    ''' <summary>
    ''' Opens the project site in the default browser, ignoring any failure.
    ''' </summary>
    Private Sub Pictureboxklick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox5.Click
        Try
            System.Diagnostics.Process.Start("http://www.league-portal.example/")
        Catch
            'Do nothing

        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Returns False when the file does not exist or its attributes cannot be changed, and True
    ''' otherwise, including when the file was not read-only.
    ''' </summary>
    Public Function RemoveWriteProtection(ByVal sFile As String) As Boolean



        Dim bRes As Boolean = True
        If Not System.IO.File.Exists(sFile) Then
            bRes = False
        Else
            Dim oFile As System.IO.FileInfo
            oFile = New System.IO.FileInfo(sFile)
            With oFile
                Try
                    If (.Attributes And IO.FileAttributes.ReadOnly) <> 0 Then
                        ' Xor clears the bit here, because the check above proved it is set; all
                        ' other attributes are kept.
                        .Attributes = .Attributes Xor IO.FileAttributes.ReadOnly
                    End If
                Catch
                    bRes = False
                End Try
            End With
        End If
        RemoveWriteProtection = bRes

    End Function

    ''' <summary>
    ''' Rebuilds Temp\Export\database from the archive under Temp\Big. It clears read-only on
    ''' data.big and data.bh, reads the index entries through BhClass, and regenerates the index
    ''' when database.bf is missing from it. Then it exports database.bf and Game-Conig-fifa09.dat
    ''' where their export copies are missing. Exceptions are not caught here, so opendatabase_Click
    ''' reports them.
    ''' </summary>
    Private Sub importfifadatabase()

        Dim bighasher As New BhClass
        Dim tempdirtext As String = bigfilepath + "Temp\"
        Dim bigfilename As String = "database.bf"
        ' Strips .bf, so the export target is Temp\Export\database, the path opendatabase_Click
        ' opens.
        Dim bigfilelocation As String = tempdirtext + "Export\" + bigfilename.Replace(".bf", "")
        Dim bigname As String = "data"

        RemoveWriteProtection(tempdirtext + "Big\" + bigname + ".big")
        RemoveWriteProtection(tempdirtext + "Big\" + bigname + ".bh")

        Dim bighasherlist() As BhStatusfile = bighasher.getFilesFromBH(tempdirtext + "Big\" + bigname + ".bh")
        Dim listofallbhfiles As New List(Of String)
        Dim bhexist As Boolean = False
        ' Only entries whose status is False are collected, and only those can mark database.bf as
        ' present.
        For i As Integer = 0 To bighasherlist.Length - 1
            If bighasherlist(i).status = False Then
                If bighasherlist(i).name = bigfilename Then
                    bhexist = True
                End If
                listofallbhfiles.Add(bighasherlist(i).name)
            End If
        Next
        ' The regenerated index lists the collected names plus the two files this form needs, in
        ' that order.
        If Not bhexist Then
            listofallbhfiles.Add("Game-Conig-fifa09.dat")
            listofallbhfiles.Add(bigfilename)
            bighasher.generateBh(tempdirtext + "Big\" + bigname + ".bh", listofallbhfiles.ToArray)
        End If

        ' Exports only when the target is missing; Rename throws if the destination exists, so the
        ' check keeps a second rebuild from failing.
        If Dir(bigfilelocation, FileAttribute.Normal) = "" Then
            bighasher.exportFileFromBig(tempdirtext + "Big\data.big", bigfilename, True)
            ' exportFileFromBig leaves the file in bigfilestmp under bighasher.fifapfad, and
            ' Rename moves it into place.
            Rename(bighasher.fifapfad + "\bigfilestmp\" + bigfilename, bigfilelocation)
        End If
        If Dir(tempdirtext + "Export\Game-Conig-fifa09.dat", FileAttribute.Normal) = "" Then
            bighasher.exportFileFromBig(tempdirtext + "Big\data.big", "Game-Conig-fifa09.dat", True)
            Rename(bighasher.fifapfad + "\bigfilestmp\Game-Conig-fifa09.dat", tempdirtext + "Export\Game-Conig-fifa09.dat")
        End If
    End Sub
#Region "Download"

    ''' <summary>
    ''' Downloads adresse to targetdirectory\filename unless the local file's creation time already
    ''' equals the server's Last-Modified time. After writing, the creation time is set to that
    ''' value, so an unchanged file is skipped on the next call.
    ''' </summary>
    Private Sub downloadfile(ByVal adresse As String, ByVal filename As String, ByVal targetdirectory As String)

        Dim reader_stream As BinaryReader
        Dim buffer(1024) As Byte
        Dim writer_file As BinaryWriter
        Dim read As Int32
        Dim lineposition As Integer = 1
        Dim str As String
        Dim targetfile As System.IO.FileStream
        Dim rotationposition As Integer = 0

        Dim request As HttpWebRequest = WebRequest.Create(adresse)
        ' GetResponse throws WebException for an HTTP error status, and nothing here catches it,
        ' so it reaches the caller.
        Dim response As HttpWebResponse = request.GetResponse()

        If Directory.Exists(targetdirectory) = False Then
            MkDir(targetdirectory)
        End If


        str = response.LastModified

        ' Or evaluates both sides. GetCreationTime on a missing file returns a placeholder time
        ' instead of throwing, so the Exists test still decides that case.
        If Not File.GetCreationTime(targetdirectory + "\" + filename) = CDate(str) Or Not File.Exists(targetdirectory + "\" + filename) Then

            targetfile = New FileStream(targetdirectory + "\" + filename, FileMode.Create)
            reader_stream = New BinaryReader(response.GetResponseStream)
            writer_file = New BinaryWriter(targetfile)

            Do
                lineposition += 1
                If rotationposition > 131 Then
                    rotationposition = 0
                End If

                If lineposition >= 37 Then
                    lineposition = 1
                    rotationposition += 1

                End If

                ' Copies in blocks of up to 1024 bytes; Read returns 0 at end of stream, which
                ' ends the loop after one empty write.
                read = reader_stream.Read(buffer, 0, 1024)
                writer_file.Write(buffer, 0, read)
            Loop While read <> 0
            writer_file.Close()
            reader_stream.Close()
            targetfile.Close()
            ' The stored creation time becomes the comparison value for the next call.
            File.SetCreationTime(targetdirectory + "\" + filename, CDate(str))
        End If

        response.Close()
    End Sub

#End Region

    ''' <summary>
    ''' Rebuilds each team's Lminute values from that team's row in the tbstadiennummer table. The
    ''' eleven values read into temp are the targets. A player row below 28 that equals a target
    ''' keeps its value, and the target is struck out with -1. A row below 28 with no match is set
    ''' to 29. Remaining targets then go to a 29 row, or failing that a 28 row. Last, 29 rows may be
    ''' turned into 28.
    ''' </summary>
    Private Sub regenerateFormationsbutton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles regenerateformationsbutton.Click

        ' Starts at 1 to skip the pool placeholder in ids(0).
        For index As Integer = 1 To ids.Length - 1
            ' g is the tbstadiennummer row whose fldstadionsitz holds this team's id.
            Dim g As Integer = fifadb.getindexfromentry(tbstadiennummer, fldstadionsitz, ids(index))

            ' Targets fill slots 0 to 10; the twelfth slot is never read.
            Dim temp(11) As Integer
            ' A value CInt cannot convert, or any other exception, skips the rest of this team and
            ' moves on to the next one.
            Try
                temp(0) = CInt(fifadb.getelement(tbstadiennummer, fldstadioneinweihung, g))
                temp(1) = CInt(fifadb.getelement(tbstadiennummer, fldstadionkapazität, g))
                temp(2) = CInt(fifadb.getelement(tbstadiennummer, fldstadionauslastung, g))
                temp(3) = CInt(fifadb.getelement(tbstadiennummer, fldtrainer, g))
                temp(4) = CInt(fifadb.getelement(tbstadiennummer, fldtrid, g))
                temp(5) = CInt(fifadb.getelement(tbstadiennummer, fldtrnachname, g))
                temp(6) = CInt(fifadb.getelement(tbstadiennummer, fldtramplua, g))
                temp(7) = CInt(fifadb.getelement(tbstadiennummer, fldtrakt1taktik, g))
                temp(8) = CInt(fifadb.getelement(tbstadiennummer, fldtrampla1v1, g))
                temp(9) = CInt(fifadb.getelement(tbstadiennummer, fldtrakt2taktik, g))
                temp(10) = CInt(fifadb.getelement(tbstadiennummer, fldtrakt3taktik, g))

                Dim counter As Integer = 0
                ' First pass over the team's rows; counter counts rows whose value read at that
                ' point is 28.
                For index2 As Integer = 0 To fifadb.tbsettings(fifadb.sortorder(tblizenz)).inhaltanzahl - 1
                    If fifadb.getelement(tblizenz, fldlteamid, index2) = ids(index) Then
                        Dim positiontemp As Integer = CInt(fifadb.getelement(tblizenz, fldlminute, index2))
                        If positiontemp < 28 Then
                            Dim truepositiontemp As Boolean = False


                            ' Every target equal to the row's value is struck, so one row consumes
                            ' duplicated targets: targets 3 and 3 with a row at 3 leave both
                            ' struck.
                            For i As Integer = 0 To 10
                                If positiontemp = temp(i) Then
                                    temp(i) = -1
                                    truepositiontemp = True
                                End If

                            Next
                            ' A value below 28 that no target wants is released to 29.
                            If Not truepositiontemp Then
                                fifadb.addentry(29, tblizenz, fldlminute, index2)

                            End If



                        End If
                        If positiontemp = 28 Then
                            counter = counter + 1
                        End If
                    End If
                Next
                ' Second pass: each unstruck target goes to the first team row now at 29,
                ' including rows released above, or else to the first row at 28. Each search reads
                ' the database again, so a row given a target is not picked twice: targets 7 and 9
                ' with two rows at 29 give 7 to the first row and 9 to the second.
                For i As Integer = 0 To 10
                    If Not temp(i) = -1 Then

                        Dim truecounter As Boolean = False
                        For index2 As Integer = 0 To fifadb.tbsettings(fifadb.sortorder(tblizenz)).inhaltanzahl - 1
                            If fifadb.getelement(tblizenz, fldlteamid, index2) = ids(index) Then
                                If CInt(fifadb.getelement(tblizenz, fldlminute, index2)) = 29 Then
                                    fifadb.addentry(temp(i).ToString, tblizenz, fldlminute, index2)
                                    truecounter = True
                                    Exit For
                                End If
                            End If
                        Next
                        If Not truecounter Then
                            For index2 As Integer = 0 To fifadb.tbsettings(fifadb.sortorder(tblizenz)).inhaltanzahl - 1
                                If fifadb.getelement(tblizenz, fldlteamid, index2) = ids(index) Then
                                    If CInt(fifadb.getelement(tblizenz, fldlminute, index2)) = 28 Then
                                        fifadb.addentry(temp(i).ToString, tblizenz, fldlminute, index2)

                                        Exit For
                                    End If
                                End If
                            Next
                        End If
                    End If
                Next

                ' Runs 7 - counter times when counter is at most 6, and not at all when it is 7 or
                ' more. Each pass turns the team's first remaining 29 row into 28, so the team
                ' ends with seven rows at 28 while it has 29 rows to give.
                For k As Integer = counter To 6
                    For index2 As Integer = 0 To fifadb.tbsettings(fifadb.sortorder(tblizenz)).inhaltanzahl - 1
                        If fifadb.getelement(tblizenz, fldlteamid, index2) = ids(index) Then
                            If CInt(fifadb.getelement(tblizenz, fldlminute, index2)) = 29 Then
                                fifadb.addentry(28, tblizenz, fldlminute, index2)
                                Exit For
                            End If

                        End If
                    Next
                Next


            Catch
                'do nothing
            End Try


        Next


    End Sub
End Class
