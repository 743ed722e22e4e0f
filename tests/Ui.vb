<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the program's one form as the program does (its default instance, which Database and
''' BhClass also report to) and answers the message boxes that a click shows.
''' </summary>
Public Module Ui
    Public Function ShowMain() As Global.SolveRio.Main
        Dim form As Global.SolveRio.Main = Global.SolveRio.My.MyProject.Forms.Main
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    ''' <summary>Runs the action, closes each message box it shows, and returns their texts.</summary>
    Public Function Messages(action As Action) As List(Of String)
        Dim texts As New List(Of String)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                For Each box As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.Modal).ToList
                    Dim field = box.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                    texts.Add(If(field Is Nothing, box.Text, CStr(field.GetValue(box))))
                    box.Close()
                Next
            End Sub
        timer.Start()
        action()
        Application.DoEvents()
        timer.Dispose()
        Return texts
    End Function

    Public Function Items(box As ComboBox) As String()
        Return box.Items.Cast(Of Object).Select(Function(i) i.ToString).ToArray
    End Function
End Module

''' <summary>The squads of the game folder, opened through the form as a user would.</summary>
Public Module Squads
    Public Function OpenGame(game As GameFolder) As Global.SolveRio.Main
        game.Write()
        Dim form = ShowMain()
        form.opendbbutton.PerformClick()
        Return form
    End Function

    Public Function DatabaseOf(form As Global.SolveRio.Main) As Global.SolveRio.Database
        Return CType(form.GetType.GetField("fifadb", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(form), Global.SolveRio.Database)
    End Function

    ''' <summary>The Lizenz rows: jersey, minute, key, team, player.</summary>
    Public Function Licences(db As Global.SolveRio.Database) As List(Of String)
        Return Enumerable.Range(0, db.tbsettings(20).inhaltanzahl).Select(
            Function(r) String.Join(" ", Enumerable.Range(0, 5).Select(Function(f) CStr(db.getelement(20, f, r))))).ToList
    End Function

    ''' <summary>Selects the row of the named player, as a click on it does.</summary>
    Public Sub Pick(list As DataGridView, player As String)
        Dim row As DataGridViewRow = list.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells(1).Value) = player)
        list.CurrentCell = row.Cells(1)
        Application.DoEvents()
    End Sub

    Public Function Names(list As DataGridView) As String()
        Return list.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(1).Value)).ToArray
    End Function
End Module

''' <summary>The controls of one side of the window (1 or 2) and of the other side.</summary>
Public Class Side
    Public Team, Other, Jersey As ComboBox
    Public List, OtherList As DataGridView
    Public Transfer, Copy, Dismiss As Button

    Public Sub New(form As Global.SolveRio.Main, number As Integer)
        If number = 1 Then
            Team = form.team1dropdown : Other = form.team2dropdown : Jersey = form.team1jerseynumbersdropdown
            List = form.playerlist1 : OtherList = form.playerlist2
            Transfer = form.team1transferbutton : Copy = form.team1nominatebutton : Dismiss = form.team1dismissbutton
        Else
            Team = form.team2dropdown : Other = form.team1dropdown : Jersey = form.team2jerseynumbersdropdown
            List = form.playerlist2 : OtherList = form.playerlist1
            Transfer = form.team2transferbutton : Copy = form.team2nominatebutton : Dismiss = form.team2dismissbutton
        End If
    End Sub
End Class
