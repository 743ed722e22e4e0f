''' <summary>
''' One file of the archive. status is True when the .bh index holds the hash of its name.
''' </summary>
Public Class BhStatusfile
    Public name As String = ""
    Public status As Boolean = False
End Class
