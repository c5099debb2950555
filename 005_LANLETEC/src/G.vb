''' <summary>
''' Shared objects of the program. P, U, JSON, AES, XMLPLUS, S, ROOTDIR, MYTEMP and
''' RESPONSESorTOKEN2DB are those of FENVONEX.G and CU.G.
''' </summary>
Public Class G
    Inherits FENVONEX.G
    Public Shared MAIN As MAIN_Class
    Public Shared MAIN_PROJECT As New MAIN_PROJECT_Class
    Public Shared TASK_RAPP As New TASK_RAPPORT_Class
    Public Shared DT As New DT_Class
    Public Shared DT_STAT As New DT_STAT_Class
    Public Shared BACKUP As New BACKUPClass
    Public Shared MYROOTMAP As String
    Public Shared MYDISK As String
    Public Shared ISVISUALSTUDIO As Boolean
    Public Shared BUTHEIGHT As Integer = 22
    Public Shared COL_RIJLABELS As Color = Color.LightGreen
    Public Shared COL_KOLOMMEN As Color = Color.LightSkyBlue
End Class
