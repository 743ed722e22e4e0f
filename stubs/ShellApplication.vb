''' <summary>
''' Stand-in for the Windows COM object Shell.Application, made by CreateObject. Only
''' BrowseForFolder is called. In place of the folder dialog it gives the folder named by the
''' environment variable BROWSE_FOR_FOLDER, and Nothing, as for a cancelled dialog, when that is
''' unset.
''' </summary>
<Runtime.InteropServices.ProgId("Shell.Application")>
Public Class ShellApplication
    Public Function BrowseForFolder(ByVal title As String, Optional ByVal folder As Object = Nothing) As String
        Return Environment.GetEnvironmentVariable("BROWSE_FOR_FOLDER")
    End Function
End Class
