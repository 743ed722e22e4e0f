''' <summary>
''' Stand-in for the Windows COM object Scripting.FileSystemObject, made by CreateObject. Only
''' GetFile is called: it gives back the path of an existing file or folder, without a trailing
''' separator, and throws when there is none, as the real one raises "file not found".
''' </summary>
<Runtime.InteropServices.ProgId("Scripting.FileSystemObject")>
Public Class FileSystemObject
    Public Function GetFile(ByVal path As String) As String
        Dim local As String = path.Replace("\"c, IO.Path.DirectorySeparatorChar)
        If Not IO.File.Exists(local) AndAlso Not IO.Directory.Exists(local) Then
            Throw New IO.FileNotFoundException("File not found", path)
        End If
        Return path.TrimEnd("\"c, "/"c)
    End Function
End Class
