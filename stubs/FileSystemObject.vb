''' <summary>
''' Stand-in for the Windows COM object Scripting.FileSystemObject, made by CreateObject. Only
''' GetFolder and OpenTextFile are called. GetFolder gives an existing folder, whose Path has no
''' trailing separator, and throws when there is none, as the real one raises "path not found".
''' OpenTextFile opens a text file for reading and throws when there is none.
''' </summary>
<Runtime.InteropServices.ProgId("Scripting.FileSystemObject")>
Public Class FileSystemObject
    Public Function GetFolder(ByVal path As String) As FileSystemFolder
        If Not IO.Directory.Exists(Local(path)) Then Throw New IO.DirectoryNotFoundException("Path not found: " & path)
        Return New FileSystemFolder With {.Path = path.TrimEnd("\"c, "/"c)}
    End Function

    Public Function OpenTextFile(ByVal path As String) As IO.TextReader
        Return New IO.StringReader(IO.File.ReadAllText(Local(path)))
    End Function

    Private Shared Function Local(ByVal path As String) As String
        Return path.Replace("\"c, IO.Path.DirectorySeparatorChar)
    End Function
End Class

Public Class FileSystemFolder
    Public Path As String
End Class
