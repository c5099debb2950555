Imports CU.G

Public Class BACKUPClass
    ''' <summary>
    ''' Surveys from ReloadProjecten4BACKUP, keyed by SID; the value is passed to
    ''' GetandCheckCURRENTENQ to name each survey's folder, and keys are visited in sorted order.
    ''' </summary>
    Dim ENQUETES As SortedList
    Dim CURRENTDATEMAP As String
    Dim CURRENTBACKUPMAINNAME As String
    Dim CURRENTBACKUPMAP As String
    ''' <summary>
    ''' Folder of the survey being backed up; GETRESPONSES_JSON1 and LOADGROEPEN write into it, so
    ''' BACKUPjob must set it before calling them.
    ''' </summary>
    Dim CURRENTBACKUPENQMAP As String

    ''' <summary>
    ''' Backslashes are doubled before quotes are escaped, so the backslash added before a quote is
    ''' not doubled again: a"b\c becomes a\"b\\c.
    ''' </summary>
    Friend Shared Function JSONESCAPE(ByVal S As String) As String
        If S Is Nothing Then Return S
        Return S.Replace("\", "\\").Replace("""", "\""")
    End Function

    ''' <summary>
    ''' BACKUPS is created first, then the day folder inside it; running twice on one day reuses the
    ''' same folders and rewrites their files.
    ''' </summary>
    Sub BACKUPjob()
        CURRENTDATEMAP = G.MYROOTMAP & "\BACKUPS"
        If Not U.DirectoryExists(CURRENTDATEMAP) Then
            If Not U.CreateDirectory(CURRENTDATEMAP, CU.UtilityClass.MAP.IDLE) Then
                MsgBox("kan " & CURRENTDATEMAP & "niet maken")
                Exit Sub
            End If
        End If
        CURRENTDATEMAP = G.MYROOTMAP & "\BACKUPS\" & Format(Now, "yyyyMMdd")
        If Not U.DirectoryExists(CURRENTDATEMAP) Then
            If Not U.CreateDirectory(CURRENTDATEMAP, CU.UtilityClass.MAP.IDLE) Then
                MsgBox("kan " & CURRENTDATEMAP & "niet maken")
                Exit Sub
            End If
        End If
        ' With no survey list or an empty user name the job stops without a message and without
        ' touching P.ENQSID.
        ENQUETES = G.MAIN_PROJECT.ReloadProjecten4BACKUP()
        If ENQUETES Is Nothing Then Exit Sub
        CURRENTBACKUPMAINNAME = FENVONEX.G.U.GetandCheckCURRENTUSER()
        If CURRENTBACKUPMAINNAME = "" Then Exit Sub
        CURRENTBACKUPMAP = CURRENTDATEMAP & "\" & CURRENTBACKUPMAINNAME
        If Not U.DirectoryExists(CURRENTBACKUPMAP) Then
            If Not U.CreateDirectory(CURRENTBACKUPMAP, CU.UtilityClass.MAP.IDLE) Then
                MsgBox("kan " & CURRENTBACKUPMAP & "niet maken")
                Exit Sub
            End If
        End If

        ' Any failure inside the loop ends the whole job, and later surveys are not backed up; the
        ' open survey's SID is put back afterwards.
        ' DoEvents keeps the form repainting between the network calls.
        Dim OUDSID As String = P.ENQSID
        For Each SID As Object In ENQUETES.Keys
            My.Application.DoEvents()
            G.MAIN.Text = SID & " started"
            If Not FENVONEX.G.JSON.Contact() Then Exit For
            ' Set before GetandCheckCURRENTENQ and the export calls, because every command
            ' template takes its SID from P.ENQSID.
            P.ENQSID = SID
            CURRENTBACKUPENQMAP = CURRENTBACKUPMAP & "\" & FENVONEX.G.U.GetandCheckCURRENTENQ(SID, ENQUETES(SID), CURRENTBACKUPMAINNAME)
            If Not U.DirectoryExists(CURRENTBACKUPENQMAP) Then
                If Not U.CreateDirectory(CURRENTBACKUPENQMAP, CU.UtilityClass.MAP.IDLE) Then
                    MsgBox("kan " & CURRENTBACKUPENQMAP & "niet maken")
                    Exit For
                End If
            End If

            If Not GETRESPONSES_JSON() Then
                U.ShowAlert("GETRESPONSES_JSON error")
                Exit For
            End If
            My.Application.DoEvents()
            If Not LOADGROEPEN() Then
                U.ShowAlert("LOADGROEPEN error")
                Exit For
            End If
            G.MAIN.Text = SID & " afgewerkt"
            My.Application.DoEvents()
        Next
        P.ENQSID = OUDSID
        G.MAIN.UpdateTitel()
    End Sub


    ''' <summary>
    ''' Asks the server to export the current survey's responses as csv, language nl, all records,
    ''' coded answers, with mode as the response type, and writes the decoded text to the survey
    ''' folder. Returns False when the reply reports no data or permission or has no "result".
    ''' </summary>
    Private Function GETRESPONSES_JSON1(ByVal sessionid As String, mode As String) As Boolean
        Dim D1 As String
        Dim CMD As String
        Dim CR As String
        CMD = "{""method"":""export_responses"",""params"":[""sessionid"",SID,""csv"",""nl"",""all"",""code"",""" & mode & """],""id"":1}"
        ' SID is filled in before the session id, so a session id that happens to contain the text
        ' SID is not altered.
        CMD = CMD.Replace("SID", P.ENQSID)
        CMD = CMD.Replace("sessionid", sessionid)
        CR = JSON.SEND_COMMAND(CMD)
        ' These reply texts are checked before parsing, so such a reply gives False and no file.
        If CR.Contains("No Data") Or CR.Contains("No permission") Then
            MsgBox(" geen data : hebt u wel het goede project gekozen?")
            Return False
        End If
        Dim JP As CU.JSONobj = FENVONEX.G.JSON.Parse(CR)
        Try
            D1 = JP.DIC("result").S
        Catch ex As Exception
            Return False
        End Try

        ' Backslashes are not base64 characters, so any left in the string by the JSON text would
        ' make FromBase64String fail.
        D1 = D1.Replace("\", "")
        Dim data As Byte() = Convert.FromBase64String(D1)
        Dim decodedString As String = Text.Encoding.UTF8.GetString(data)
        ' For mode "short" this gives RESPONSDATA_short.TXT; the False argument overwrites any
        ' earlier file instead of appending.
        Dim FN As String = CURRENTBACKUPENQMAP & "\RESPONSDATA_" & mode & ".TXT"
        Dim SW1 As IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(FN, False)
        SW1.Write(decodedString)
        SW1.Close()
        ' The same decoded text is also written as a .csv copy. Selectjob reads the .TXT file.
        FN = FN.Replace(".TXT", ".csv")
        Dim SW2 As IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(FN, False)
        SW2.Write(decodedString)
        SW2.Close()
        G.MAIN.Text = FN & " loaded"
        Return True
    End Function

    ''' <summary>
    ''' Checks the main form's settings, logs in for a session key, requests the short then the long
    ''' export with that one key, and releases it.
    ''' </summary>
    Private Function GETRESPONSES_JSON() As Boolean
        Dim D1 As String
        Dim CMD As String
        Dim CR As String

        If Not G.MAIN.CheckAll() Then
            Return False
        End If
        JSON.LS_BASEURL = P.SERVERLINK
        CMD = "{""method"":""get_session_key"",""params"":[""USER"",""PW""],""id"":1}"
        ' User name and password land inside JSON string literals, so quotes and backslashes in
        ' them must be escaped. The password fills only the ,"PW" slot, so a user name holding PW
        ' stays whole.
        CMD = CMD.Replace("USER", JSONESCAPE(P.USER))
        Dim PASS As String = P.PASSWORD
        PASS = CU.G.AES.DECODEB64(PASS)
        CMD = CMD.Replace(",""PW""", ",""" & JSONESCAPE(PASS) & """")
        CR = JSON.SEND_COMMAND(CMD)

        ' Login failure is recognised only by this reply text; any other failed reply goes on to
        ' parsing.
        If CR.Contains("Invalid user name or password") Then
            MsgBox(CR)
            Return False
        End If
        Dim JP As CU.JSONobj = FENVONEX.G.JSON.Parse(CR)
        Dim sessionid As String
        sessionid = JP.DIC("result").S
        ' The long export is only requested after the short one succeeds. The session is released
        ' either way, and only D1 "responses loaded" gives True.
        If GETRESPONSES_JSON1(sessionid, "short") Then
            D1 = "responses loaded"
            If Not GETRESPONSES_JSON1(sessionid, "long") Then
                D1 = "long data not loaded"
            End If
        Else
            D1 = "short data not loaded"
        End If


        CMD = "{""method"":""release_session_key"",""params"":[""sessionid""],""id"":1}"
        CMD = CMD.Replace("sessionid", sessionid)
        CR = JSON.SEND_COMMAND(CMD)

        Return D1 = "responses loaded"

    End Function

    ''' <summary>
    ''' Builds an empty XML document with root XML, fills it through GETGROUPS_JSON and saves it as
    ''' GROUPS.XML.
    ''' </summary>
    Public Function LOADGROEPEN() As Boolean
        Dim XDocSource As New Xml.XmlDocument
        If Not G.MAIN_PROJECT.CheckUser() Then
            U.ShowAlert("Checkuser error")
            Return False
        End If

        Dim FN As String = CURRENTBACKUPENQMAP & "\GROUPS.XML"
        Dim X As String
        X = "<?xml version=""1.0""?><!DOCTYPE XML[]><XML></XML>"
        XDocSource.LoadXml(X)
        Dim XmlRoot As System.Xml.XmlElement = XDocSource.DocumentElement

        If Not GETGROUPS_JSON(XDocSource, XmlRoot) Then
            U.ShowAlert("GETGROUPS_JSON error")
            Return False
        End If
        ' Saved only after the server calls succeed, so a failed run leaves an earlier GROUPS.XML
        ' as it was.
        XDocSource.Save(FN)
        Dim FN1 As String = CURRENTBACKUPENQMAP & "\GROUPS_EXTENDED.XML"
        ' GROUPS_EXTENDED.XML is created only once, from the first GROUPS.XML, so an existing
        ' extended file in this folder is kept on later runs; Selectjob loads this extended file.
        If Not IO.File.Exists(FN1) Then
            U.CopyFile(FN, FN1)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Lists the survey's groups in one session, adds a GROEP element with NAAM and GID for each,
    ''' and fetches each group's questions in a further session of its own, so n groups cost n+1
    ''' sessions.
    ''' </summary>
    Private Function GETGROUPS_JSON(XMLSource As Xml.XmlDocument, XMLRoot As System.Xml.XmlElement) As Boolean
        Dim D1 As String
        Dim D2 As String

        Dim sessionid, JSON_GROUPS As String

        If Not G.MAIN.CheckAll() Then
            U.ShowAlert("CheckAll error")
            Return False
        End If
        JSON.LS_BASEURL = P.SERVERLINK
        Dim CMD As String
        Dim CR As String
        CMD = "{""method"":""get_session_key"",""params"":[""USER"",""PW""],""id"":1}"
        CMD = CMD.Replace("USER", JSONESCAPE(P.USER))
        Dim PASS As String = P.PASSWORD
        PASS = CU.G.AES.DECODEB64(PASS)
        CMD = CMD.Replace(",""PW""", ",""" & JSONESCAPE(PASS) & """")
        CR = JSON.SEND_COMMAND(CMD)

        If CR.Contains("Invalid user name or password") Then
            MsgBox(CR)
            Return False
        End If
        Dim JP As CU.JSONobj = FENVONEX.G.JSON.Parse(CR)
        sessionid = JP.DIC("result").S

        CMD = "{""method"":""list_groups"",""params"":[""sessionid"",SID],""id"":1}"
        CMD = CMD.Replace("SID", P.ENQSID)
        CMD = CMD.Replace("sessionid", sessionid)
        JSON_GROUPS = JSON.SEND_COMMAND(CMD)
        U.DumpData(JSON_GROUPS, "LIST_GROUPS")
        ' The session is released before the reply is checked, so the "No Data" and type checks
        ' below do not leave it open.
        CMD = "{""method"":""release_session_key"",""params"":[""sessionid""],""id"":1}"
        CMD = CMD.Replace("sessionid", sessionid)
        CR = JSON.SEND_COMMAND(CMD)

        If JSON_GROUPS.Contains("No Data") Then
            MsgBox(" geen data")
            Return False
        End If




        JP = FENVONEX.G.JSON.Parse(JSON_GROUPS)
        ' The result must be an array of groups; any other shape is shown, logged and gives False.
        If Not JP.DIC("result").IKBEN = CU.JSONobj.IKBENE.AR Then
            U.ShowAlert("error: " & JSON_GROUPS)
            U.LOG_Do("D1 type not AR", True)
            Return False
        End If

        For Each JPGROUP As CU.JSONobj In JP.DIC("result").AR
            If Not JPGROUP.IKBEN = CU.JSONobj.IKBENE.DIC Then
                MsgBox(CInt(JPGROUP.IKBEN) & " is verkeerd")
                Return False
            End If
            D1 = JPGROUP.DIC("group_name").S
            ' The group id is itself an object; the group number is read from its gid member.
            Dim JPID As CU.JSONobj = JPGROUP.DIC("id")
            If Not JPID.IKBEN = CU.JSONobj.IKBENE.DIC Then
                MsgBox(CInt(JPID.IKBEN) & " is verkeerd")
                Return False
            End If
            D2 = JPID.DIC("gid").S
            Dim XGROEP As Xml.XmlElement = XMLSource.CreateElement("GROEP")
            XMLRoot.AppendChild(XGROEP)
            XGROEP.SetAttribute("NAAM", D1)
            XGROEP.SetAttribute("GID", D2)

            ' GETGROUPQUESTIONS_JSON returns nothing, so a failure there leaves the GROEP element
            ' without Q children while this function still returns True.
            GETGROUPQUESTIONS_JSON(XMLSource, XGROEP, D2)
        Next
        Return True
    End Function

    ''' <summary>
    ''' Lists the questions of group GID in the current survey and appends a Q element with QNAAM
    ''' for each question title to XGROEP.
    ''' </summary>
    Private Sub GETGROUPQUESTIONS_JSON(XMLSource As Xml.XmlDocument, XGROEP As System.Xml.XmlElement, GID As String)

        Dim D1 As String
        Dim sessionid As String
        Dim JSON_GROUPQUESTIONS As String
        If Not G.MAIN.CheckAll() Then
            Exit Sub
        End If
        JSON.LS_BASEURL = P.SERVERLINK
        Dim CMD As String
        Dim CR As String
        CMD = "{""method"":""get_session_key"",""params"":[""USER"",""PW""],""id"":1}"
        CMD = CMD.Replace("USER", JSONESCAPE(P.USER))
        Dim PASS As String = P.PASSWORD
        PASS = CU.G.AES.DECODEB64(PASS)
        CMD = CMD.Replace(",""PW""", ",""" & JSONESCAPE(PASS) & """")

        CR = JSON.SEND_COMMAND(CMD)
        If CR.Contains("Invalid user name or password") Then
            MsgBox(CR)
            Exit Sub
        End If
        Dim JP As CU.JSONobj = FENVONEX.G.JSON.Parse(CR)
        sessionid = JP.DIC("result").S

        CMD = "{""method"":""list_questions"",""params"":[""sessionid"",SID,GID],""id"":1}"
        CMD = CMD.Replace("SID", P.ENQSID)
        CMD = CMD.Replace("GID", GID)
        ' Placeholders are filled as SID, GID, then session id, so a filled-in value is not
        ' rescanned for a later placeholder.
        CMD = CMD.Replace("sessionid", sessionid)

        JSON_GROUPQUESTIONS = JSON.SEND_COMMAND(CMD)
        U.DumpData(JSON_GROUPQUESTIONS, "LIST_GROUPQUESTIONS")
        CMD = "{""method"":""release_session_key"",""params"":[""sessionid""],""id"":1}"
        CMD = CMD.Replace("sessionid", sessionid)
        CR = JSON.SEND_COMMAND(CMD)
        If JSON_GROUPQUESTIONS.Contains("No Data") Then
            MsgBox(" geen data ")
            Exit Sub
        End If

        ' Every escaped quote is removed from the raw reply before parsing, so a title written as
        ' a\"b is stored as ab.
        JSON_GROUPQUESTIONS = JSON_GROUPQUESTIONS.Replace("\""", "")
        JP = FENVONEX.G.JSON.Parse(JSON_GROUPQUESTIONS)
        If Not JP.DIC("result").IKBEN = CU.JSONobj.IKBENE.AR Then
            U.LOG_Do("D1 type not AR", True)
            Exit Sub
        End If

        For Each JPQUESTION As CU.JSONobj In JP.DIC("result").AR
            If Not JPQUESTION.IKBEN = CU.JSONobj.IKBENE.DIC Then
                MsgBox("verkeerd")
            End If
            D1 = JPQUESTION.DIC("title").S
            ' With P.IS271 set, titles that are wholly numeric, such as 12, are skipped; Q12 is
            ' kept.
            If P.IS271 Then
                If IsNumeric(D1) Then Continue For
            End If

            Dim XQ As Xml.XmlElement = XMLSource.CreateElement("Q")
            XGROEP.AppendChild(XQ)
            XQ.SetAttribute("QNAAM", D1)
        Next

    End Sub

    ''' <summary>
    ''' Three pickers choose a day folder, a user folder and a survey folder; each list is the last
    ''' path part of every subfolder joined with a leading "|", so folders ending in A and B give
    ''' "|A|B". An empty choice ends the job.
    ''' </summary>
    Sub Selectjob()
        Dim SELECT1 As New FENVONEX.SELECTClass
        Dim DATUMDIR As String
        DATUMDIR = CU.G.ROOTDIR & "\BACKUPS"
        Dim AR As List(Of String) = U.GetDirectories(DATUMDIR, False)
        Dim Z1 As String
        Z1 = ""
        For Each DIR As String In AR
            Dim A() As String
            A = DIR.Split("\"c, "/"c)
            Dim Z As String = A(A.Length - 1)
            Z1 = Z1 & "|" & Z
        Next
        Dim D1 As String
        D1 = SELECT1.Go(Z1, "Select een datum", False)
        If D1 = "" Then Exit Sub
        Dim GROEPSDIR As String
        GROEPSDIR = ""
        P.BACKUPDATUM = D1
        For Each DIR As String In AR
            ' The last folder whose full path contains the chosen name is taken, not only an exact
            ' name match.
            If DIR.Contains(D1) Then
                GROEPSDIR = DIR
            End If
        Next
        If GROEPSDIR = "" Then
            U.ShowAlert("zware fout in DATUMDIR")
            Exit Sub
        End If

        AR = U.GetDirectories(GROEPSDIR, False)
        Z1 = ""
        For Each DIR As String In AR
            Dim A() As String
            A = DIR.Split("\"c, "/"c)
            Dim Z As String = A(A.Length - 1)
            Z1 = Z1 & "|" & Z
        Next
        D1 = SELECT1.Go(Z1, "Select een groep", False)
        If D1 = "" Then Exit Sub
        Dim GROEP As String
        Dim GROEPDIR As String

        GROEP = D1
        GROEPDIR = ""
        For Each DIR As String In AR
            ' Here the last path part must equal the chosen name exactly.
            If DIR.Split("\"c, "/"c).Last() = D1 Then
                GROEPDIR = DIR
            End If
        Next

        AR = U.GetDirectories(GROEPDIR, False)
        Z1 = ""
        For Each DIR As String In AR
            Dim A() As String
            A = DIR.Split("\"c, "/"c)
            Dim Z As String = A(A.Length - 1)
            Z1 = Z1 & "|" & Z
        Next
        D1 = SELECT1.Go(Z1, "Select een enquete", False)
        If D1 = "" Then Exit Sub
        Dim ENQ As String
        ENQ = D1
        ' Stored as user\survey; the file names below are resolved through P.GetFULLNAMEinENQ
        ' after this is set.
        P.CURRENTENQDIR = GROEP & "\" & ENQ
        G.MAIN.TASK_JS.RDBTOTAL.LOAD(P.GetFULLNAMEinENQ("RDBTOTAL.XML"), False, "")
        G.MAIN.TASK_JS.RDBENQ.LOAD(P.GetFULLNAMEinENQ("RDBENQ.XML"), False, "")
        Dim FN As String
        FN = P.GetFULLNAMEinENQ("RESPONSDATA_short.TXT")
        ' The short export's first row holds the column names; each becomes a key in LABELS with
        ' "-" as its value.
        Dim Col1 As Collection = FENVONEX.G.U.ConvertDelimitedCSV(FN)

        If Not FENVONEX.G.U.CheckDelimited(Col1) Then
            MsgBox("CVS error in STELVRAGENIN1")
            Exit Sub
        End If
        G.MAIN_PROJECT.LABELSCOL = Col1.Item(1)
        G.MAIN_PROJECT.LABELS.Clear()
        For Each L As Object In G.MAIN_PROJECT.LABELSCOL
            G.MAIN_PROJECT.LABELS.Add(L, "-")
        Next
        G.MAIN.VERDERTASK = "VRAGEN"
        G.MAIN.butVERDER.Show()
        G.MAIN_PROJECT.FN_XML_GROUPS_EXTENDED = CU.G.P.GetFULLNAMEinENQ("GROUPS_EXTENDED.XML")
        ' With no resolver, the document's DOCTYPE does not lead to loading any external
        ' resources.
        G.MAIN_PROJECT.XML_GROUPS_EXTENDED_Source.XmlResolver = Nothing
        G.MAIN_PROJECT.XML_GROUPS_EXTENDED_Source.Load(G.MAIN_PROJECT.FN_XML_GROUPS_EXTENDED)
        G.MAIN_PROJECT.XML_GROUPS_EXTENDED_Root = G.MAIN_PROJECT.XML_GROUPS_EXTENDED_Source.DocumentElement
        G.MAIN_PROJECT.LoadGroepeninTable(G.MAIN_PROJECT.XML_GROUPS_EXTENDED_Root)

    End Sub

End Class
