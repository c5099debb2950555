''' <summary>
''' Shared objects of FENVONEX. P, AES, ROOTDIR, LOGINERRORCNT, S and MYMAIN are those of CU.G.
''' </summary>
Public Class G
    Inherits CU.G
    Public Shared Shadows U As New UtilityClass
    Public Shared Shadows JSON As New JSONClass
    Public Shared XMLPLUS As New XMLPLUSClass
    Public Shared RESPONSESorTOKEN2DB As New RESPONSESorTOKEN2DBClass
    Public Shared MYTEMP As String
End Class
