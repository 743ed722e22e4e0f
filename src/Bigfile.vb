''' <summary>
''' The file list of a .big archive or of its .bh index: for each of anzahl files its name, offset,
''' stored size, uncompressed size and hash. hashsave is True when the hashes were read from a .bh.
''' </summary>
Public Class Bigfile
    Public anzahl As Integer = 0
    Public bigsizes As Long = 0
    Public hashsave As Boolean = False
    Public name() As String
    Public hashwert() As UInt64
    Public size() As Integer
    Public uncsize() As Integer
    Public offset() As Integer
End Class
