' Reads a text file in which every field is quoted into lines of field values, and checks that all
' lines have the same field count. It also derives the server_user and server_user_survey names
' used under ROOTDIR\ENQUETES. It keeps numeric category definitions as XML text through the
' NUMCATS property. The naming methods share one cleanup: the uppercased host loses its dots, user
' and survey name lose their underscores, the parts are joined with '_', ?, = and & are removed,
' and spaces and colons become '_'. Failed checks show a message box.
Imports System.IO
Imports CU

Public Class UtilityClass
    Inherits CU.UtilityClass
    Public JAVASCRIPTHELPLOADED As Boolean = False 'dit is om te bepalen of de javasctipthelp file wel of niet geladen moet worden in de webgenerator

    ''' <summary>
    ''' Every field must be quoted, and a doubled quote inside a field adds one quote character. A
    ''' closing quote must be followed by the delimiter, a line feed or the end of the text, and a
    ''' line feed there ends the line. Example with delimiter ';': "a";"b""c" followed by LF gives
    ''' one line holding a and b"c. On a parse error the lines completed so far are returned.
    ''' </summary>
    Public Function ConvertDelimitedCSV(ByVal FN As String) As Collection
        Dim LINELST As New Collection
        Dim LINE As Collection

        Dim CH As String
        Dim TEL, IDX As Integer
        Dim PHASE1, PHASE2 As Boolean

        Dim TOUT As String
        Dim RAW As String
        ' The delimiter is compared with a single character at a time, so only a one-character
        ' value can match.
        Dim SDELIM As String = G.P.CSVDELIM
        If (SDELIM = "") Then
            MsgBox("DELIM is niet ingevuld")
            Return LINELST
        End If
        Dim SR As StreamReader = My.Computer.FileSystem.OpenTextFileReader(FN)
        RAW = SR.ReadToEnd
        SR.Close()
        'haal eerst de carriage returns weg
        RAW = RAW.Replace(vbCr, "")

        'alles is binnen
        TEL = RAW.Length
        PHASE1 = False 'outside double quotes
        PHASE2 = False
        TOUT = ""
        LINE = New Collection
        For IDX = 0 To TEL - 1
            CH = RAW.Substring(IDX, 1)
            If (PHASE1) Then
                'binnen string
                If (CH = Chr(34)) Then
                    'double quote
                    If (PHASE2) Then
                        TOUT = TOUT & CH
                        PHASE2 = False
                    Else
                        ' PHASE2 holds a quote until the next character shows whether it is an
                        ' escaped quote or the closing one.
                        PHASE2 = True
                    End If
                Else
                    ' The previous quote closed the field, so the field is stored and this
                    ' character must be a separator or a line end.
                    If (PHASE2) Then
                        LINE.Add(TOUT)
                        TOUT = ""
                        PHASE2 = False
                        PHASE1 = False
                        If (CH = SDELIM) Then
                            'ok
                        Else
                            If (CH = vbCr) Then
                                MsgBox("csv parse error CR gevonden")
                                Return LINELST
                            ElseIf (CH = vbLf) Then
                                LINELST.Add(LINE)
                                LINE = New Collection
                                TOUT = ""
                            Else
                                MsgBox("csv parse error 1")
                                Return LINELST
                            End If
                        End If
                    Else
                        TOUT = TOUT & CH
                    End If
                End If

            Else
                'buiten de string
                If (CH = Chr(34)) Then
                    'double quote
                    PHASE1 = True 'binnen de string
                    PHASE2 = False
                    TOUT = "" 'begin nieuw item
                Else
                    ' Outside quotes a comma stops parsing even when it is the delimiter, because
                    ' a delimiter is only consumed right after a closing quote.
                    If (CH = ",") Then
                        MsgBox("csv parse error , gevonden")
                        Return LINELST
                    ElseIf (CH = vbCr) Then
                        MsgBox("csv parse error cr gevonden")
                        Return LINELST
                    ElseIf (CH = vbLf) Then
                        'ok 
                    End If
                End If
            End If
        Next
        'done
        If (PHASE2) Then
            ' Text ending right after a closing quote still has its last field and line pending; a
            ' trailing LF has already added the line, so no empty line follows.
            LINE.Add(TOUT)
            PHASE2 = False
            LINELST.Add(LINE)
            TOUT = ""
        End If
        If (TOUT <> "") Then
            MsgBox("CSV end error TOUT not empty")
        End If
        Return LINELST
    End Function

    ''' <summary>
    ''' Returns True only if there is at least one line and every line has as many fields as the
    ''' first, so an empty collection gives False.
    ''' </summary>
    Public Function CheckDelimited(ByVal LINES As Collection) As Boolean
        Dim LINE As Collection
        Dim COUNT1, COUNTI As Integer
        Dim I As Integer
        If (LINES.Count < 1) Then Return False
        LINE = LINES(1)
        COUNT1 = LINE.Count
        For I = 1 To LINES.Count
            LINE = LINES(I)
            COUNTI = LINE.Count
            If (COUNTI <> COUNT1) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' With ENQSID 0 a missing ENQNAME folder is only reported. Otherwise all four settings must be
    ''' filled, and the composed folder is created if it is missing.
    ''' </summary>
    Public Sub SetandCheckCURRENTENQDIR()
        If (G.P.ENQSID = 0) Then
            'testenquete eigen dir
            G.P.CURRENTENQDIR = G.P.ENQNAME 'voor de testenq enqNAME
            Dim MAPNAAM As String = G.ROOTDIR & "\ENQUETES\" & G.P.CURRENTENQDIR
            If Not My.Computer.FileSystem.DirectoryExists(MAPNAAM) Then
                MsgBox(MAPNAAM & " bevat fout")
            End If
            Exit Sub
        End If
        'niet de testenq
        If (G.P.SERVERLINK = "" Or G.P.USER = "" Or G.P.ENQSID = "" Or G.P.ENQNAME = "") Then
            MsgBox("fout in compose: SERVERLINK=" & G.P.SERVERLINK & " USER=" & G.P.USER & " ENQSID=" & G.P.ENQSID)
            Exit Sub
        End If

        ' Uppercasing first lets the scheme removal also match lower-case links. For host a.b:81
        ' and user j_d this gives AB:81 and JD, and the ':' replacement turns the prefix into
        ' AB_81_JD_.
        Dim S As String = G.P.SERVERLINK.ToUpper
        S = S.Replace("HTTP://", "")
        S = S.Replace("HTTPS://", "")
        Dim P() As String
        P = S.Split("/")
        S = P(0)
        S = S.Replace(".", "")
        Dim U As String = G.P.USER.Replace("_", "")
        Dim V As String = G.P.ENQNAME.Replace("_", "")
        G.P.CURRENTENQDIRPREAMBLE = S & "_" & U & "_"
        G.P.CURRENTENQDIRPREAMBLE = G.P.CURRENTENQDIRPREAMBLE.Replace("?", "")
        G.P.CURRENTENQDIRPREAMBLE = G.P.CURRENTENQDIRPREAMBLE.Replace("=", "")
        G.P.CURRENTENQDIRPREAMBLE = G.P.CURRENTENQDIRPREAMBLE.Replace("&", "")
        G.P.CURRENTENQDIRPREAMBLE = G.P.CURRENTENQDIRPREAMBLE.Replace(" ", "_")
        G.P.CURRENTENQDIRPREAMBLE = G.P.CURRENTENQDIRPREAMBLE.Replace(":", "_")
        ' Must stay equal to GetandCheckCURRENTENQ(ENQSID, ENQNAME, GetandCheckCURRENTUSER()), so
        ' change all three together.
        G.P.CURRENTENQDIR = S & "_" & U & "_" & G.P.ENQSID & "_" & V
        G.P.CURRENTENQDIR = G.P.CURRENTENQDIR.Replace("?", "")
        G.P.CURRENTENQDIR = G.P.CURRENTENQDIR.Replace("=", "")
        G.P.CURRENTENQDIR = G.P.CURRENTENQDIR.Replace("&", "")
        G.P.CURRENTENQDIR = G.P.CURRENTENQDIR.Replace(" ", "_")
        G.P.CURRENTENQDIR = G.P.CURRENTENQDIR.Replace(":", "_")
        Dim MAPNAAM2 As String = G.ROOTDIR & "\ENQUETES\" & G.P.CURRENTENQDIR
        If Not My.Computer.FileSystem.DirectoryExists(MAPNAAM2) Then
            My.Computer.FileSystem.CreateDirectory(MAPNAAM2)
        End If
    End Sub

    ''' <summary>
    ''' Gives the same text as CURRENTENQDIRPREAMBLE without its trailing '_'; when SERVERLINK or
    ''' USER is empty it shows a message and returns "".
    ''' </summary>
    Public Function GetandCheckCURRENTUSER() As String
        If (G.P.SERVERLINK = "" Or G.P.USER = "") Then
            MsgBox("fout in compose: SERVERLINK=" & G.P.SERVERLINK & " USER=" & G.P.USER)
            Return ""
        End If
        Dim S As String = G.P.SERVERLINK.ToUpper
        S = S.Replace("HTTP://", "")
        S = S.Replace("HTTPS://", "")
        Dim P() As String
        P = S.Split("/")
        S = P(0)
        S = S.Replace(".", "")
        Dim U As String = G.P.USER.Replace("_", "")
        Dim CURRENTUSER As String = S & "_" & U
        CURRENTUSER = CURRENTUSER.Replace("?", "")
        CURRENTUSER = CURRENTUSER.Replace("=", "")
        CURRENTUSER = CURRENTUSER.Replace("&", "")
        CURRENTUSER = CURRENTUSER.Replace(" ", "_")
        CURRENTUSER = CURRENTUSER.Replace(":", "_")
        Return CURRENTUSER
    End Function

    ''' <summary>
    ''' CURRENTNAME is used as given with no empty checks; running the cleanup again over an already
    ''' cleaned CURRENTNAME leaves it unchanged.
    ''' </summary>
    Public Function GetandCheckCURRENTENQ(ByVal ENQSID As String, ByVal NAAM As String, ByVal CURRENTNAME As String) As String
        Dim V As String = NAAM.Replace("_", "")
        Dim CURRENTENQ As String = CURRENTNAME & "_" & ENQSID & "_" & V
        CURRENTENQ = CURRENTENQ.Replace("?", "")
        CURRENTENQ = CURRENTENQ.Replace("=", "")
        CURRENTENQ = CURRENTENQ.Replace("&", "")
        CURRENTENQ = CURRENTENQ.Replace(" ", "_")
        CURRENTENQ = CURRENTENQ.Replace(":", "_")
        Return CURRENTENQ
    End Function


    ''' <summary>
    ''' When GetT gives "", a default holding only LEEFTIJDCATEGORIEN is returned but not passed to
    ''' SetT. Each get parses a new list, so edits count only once the list is assigned back through
    ''' the setter.
    ''' </summary>
    Public Property NUMCATS() As SortedList
        Get
            Dim SNUMCATS As String = G.U.GetT("NUMCATS", False)
            If SNUMCATS = "" Then
                'maak een plaats aan
                Dim NC As New SortedList
                NC.Item("LEEFTIJDCATEGORIEN") = "0TOT18;18TOT40;40TOT60;60TOT80;80TOT110"
                Return NC
            End If
            Return G.XMLPLUS.S2SortedList(SNUMCATS)
        End Get
        Set(value As SortedList)
            'muteren
            'vervang de siste
            Dim SNUMCATS As String = G.XMLPLUS.SortedList2S(value)
            G.U.SetT("NUMCATS", SNUMCATS, False)
        End Set
    End Property

End Class
