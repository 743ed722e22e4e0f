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
