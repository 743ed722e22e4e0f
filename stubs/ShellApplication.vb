''' <summary>
''' Stand-in for the Windows COM object Shell.Application, made by CreateObject. Only
''' BrowseForFolder is called, with a window handle, a title, options and at times a start folder.
''' In place of the folder dialog it gives the folder named by the environment variable
''' BROWSE_FOR_FOLDER, as a folder whose Self.Path is that path, and Nothing, as for a cancelled
''' dialog, when that is unset.
''' </summary>
<Runtime.InteropServices.ProgId("Shell.Application")>
Public Class ShellApplication
    Public Function BrowseForFolder(ByVal hwnd As Integer, ByVal title As String, ByVal options As Integer, Optional ByVal rootFolder As Object = Nothing) As Object
        Dim chosen As String = Environment.GetEnvironmentVariable("BROWSE_FOR_FOLDER")
        If chosen Is Nothing Then Return Nothing
        Return New ShellFolder With {.Self = New ShellFolderItem With {.Path = chosen}}
    End Function
End Class

Public Class ShellFolder
    Public Self As ShellFolderItem
End Class

Public Class ShellFolderItem
    Public Path As String
End Class
