''' <summary>
''' One field of a table: its layout in a record (typeid, startwert as a bit offset, depth in bits),
''' the names from the table description, and its value for every record in inhalt.
''' </summary>
Public Class DbColumn
    Public nr As Integer = 0
    Public name As String = ""
    Public shortname As String = ""
    Public key As Boolean = False
    Public type As String = ""
    Public rangelow As Integer = 0
    Public rangehigh As Integer = 0
    Public typeid As Integer = 0
    Public startwert As Integer = 0
    Public startposition As Integer = 0
    Public depthid As Integer = 0
    Public depth As Integer = 0
    Public inhalt() As String
    Public oldcompressedstring() As String
    Public oldcompressedstringbits() As String
End Class
