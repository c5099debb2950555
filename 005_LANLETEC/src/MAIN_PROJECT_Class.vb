' Drives a survey-scoring workflow against a LimeSurvey RemoteControl JSON server. The user picks
' a server and logs in, then lists and selects a survey. The code downloads responses, groups,
' questions and participants into files in the survey folder, and lets the user map survey fields
' onto test scripts in a grid. Every server call opens its own session key from the stored user
' and AES-encoded password and releases it afterwards. State passes through shared G.P flags:
' CheckUser needs USERISOK, MENU_STELVRAGENIN needs RESPONSESLOADED and GROEPENLOADED, and
' MENU_STELVRAGENIN1 must fill LABELS, XNODES and the extended group XML before GROEPEN_CellClick
' or butVERDER use them.
Option Strict Off
Option Explicit On

Imports System.Text
Imports System.IO
Imports CU

Imports FENVONEX
Imports DRAAITAFEL


Public Class MAIN_PROJECT_Class


  ''' <summary>
  ''' 1-based list parallel to the grid rows: item 1 is the TITEL marker for header row 0 and item
  ''' R+1 holds the GID of grid row R; LoadGroepeninTable refills it.
  ''' </summary>
  Private ROW2GID As New Collection
  ''' <summary>
  ''' Maps each survey response column label to the test field it is assigned to, or "-" when
  ''' unassigned; butVERDER writes it back to LABELS.txt.
  ''' </summary>
  Public LABELS As New SortedList
  ''' <summary>
  ''' Label names in file or CSV header order; this order decides how labels are matched to groups
  ''' and written to LABELS.txt.
  ''' </summary>
  Public LABELSCOL As New Collection
  ''' <summary>
  ''' GROEP elements of the extended group XML keyed by GID, so a grid click can find the node it
  ''' must update.
  ''' </summary>
  Private XNODES As New SortedList
  ''' <summary>
  ''' Labels of the clicked group that belong to its questions, rebuilt each time a test script is
  ''' chosen.
  ''' </summary>
  Private GROEPSVELDEN As New Collection
  ''' <summary>
  ''' Field names of the chosen test script, taken from its //%%VELDEN line.
  ''' </summary>
  Private SCRIPTVELDEN As New Collection

  ''' <summary>
  ''' Working copy of GROUPS_EXTENDED.XML loaded by MENU_STELVRAGENIN1; grid clicks set SCRIPT,
  ''' SCRIPTORIG, SCRIPTDESCRIPTION and DECIELEN on its GROEP nodes, and butVERDER saves it to
  ''' FN_XML_GROUPS_EXTENDED.
  ''' </summary>
  Public XML_GROUPS_EXTENDED_Source As New System.Xml.XmlDocument
  Public XML_GROUPS_EXTENDED_Root As System.Xml.XmlElement
  Public FN_XML_GROUPS_EXTENDED As String

  ''' <summary>
  ''' Semicolon-joined names of the norms accepted in the last SelectNorm call, or --- when the
  ''' script has no norm blocks.
  ''' </summary>
  Private SelectNorm_PAR As String

  ''' <summary>
  ''' Places the grid 10 pixels below butVERDER with 80 percent of the remaining form height and the
  ''' form width minus 40, then shows it.
  ''' </summary>
  Sub mySHOW()
    G.MAIN.DG_PROJECT.Top = G.MAIN.butVERDER.Top + G.MAIN.butVERDER.Height + 10
    Dim H As Double = G.MAIN.Height - G.MAIN.DG_PROJECT.Top
    G.MAIN.DG_PROJECT.Height = H * 0.8
    G.MAIN.DG_PROJECT.Left = G.MAIN.butVERDER.Left
    G.MAIN.DG_PROJECT.Width = G.MAIN.Width - 40
    G.MAIN.DG_PROJECT.Show()
  End Sub

  ''' <summary>
  ''' Gate for the menu actions: only ChangeUser sets USERISOK after a successful contact, and
  ''' ChangeServer clears it.
  ''' </summary>
  Function CheckUser() As Boolean
    If Not G.P.USERISOK Then
      MsgBox(" user/paswoord is nog niet ingesteld")
      Return False
    Else
      Return True
    End If
  End Function

  Sub ChangeServer()
    Dim M As New FENVONEX.SELECTClass
    Dim T = CU.CC.C.GetSERVERS

    Dim X = G.P.SERVERLINK
    ' The scheme and the admin remote-control path are stripped only to show a short server name
    ' in the prompt; the full link chosen is what gets stored.
    Dim QF = X.Replace("http://", "").Replace("https://", "").Replace("/index.php/admin/remotecontrol", "")

    ' An empty return means the user cancelled, and every setting stays as it was.
    Dim Tret = M.Go(T, " select server (" & QF & ")", False)
    If Tret = "" Then Exit Sub

    ' IS271 later makes GETGROUPQUESTIONS_JSON skip questions with numeric titles.
    If Tret.Contains("271") Then
      G.P.IS271 = True
    Else
      G.P.IS271 = False
    End If

    G.P.SERVERLINK = Tret

    G.P.ENQUETELISTRAW = ""      'nieuwe server nieuwe enquetes lijst

    ' Version 3 servers get a semicolon CSV delimiter, every other version a comma.
    If CU.CC.C.GetSERVERVERSION(G.P.SERVERLINK) = 3 Then
      G.P.CSVDELIM = ";"
    Else
      G.P.CSVDELIM = ","
    End If

    ' A new server invalidates the login, so CheckUser blocks further calls until ChangeUser
    ' validates again.
    G.P.USERISOK = False
    MsgBox("De server is geselecteerd. U mag verder gaan")
  End Sub


  ''' <summary>
  ''' Shows the login dialog. A user name beginning with ### is a switch command that toggles one
  ''' flag or setting and returns without touching the login; otherwise the password is AES-encoded
  ''' into G.P.PASSWORD and a G.JSON.Contact call decides USERISOK.
  ''' </summary>
  Sub ChangeUser()
    Dim FORMM As New MAIN_PROJECT_USER
    Dim DIRDEF As String
    FORMM.Text = "Geef uw (Limesurvey) gebruikersnaam en paswoord in of type DEMO(zonder paswoord)"
    FORMM.User.Text = G.P.USER
    FORMM.Paswoord.Text = ""
    FORMM.ShowDialog()

    ' Leaving the user name empty cancels without changes.
    If FORMM.User.Text = "" Then Exit Sub
    If FORMM.User.Text = "###LIFEGUIDEON" Then
      ' ###LIFEGUIDEON only makes sure the ###LIFEGUIDE survey folder exists; SelectPROJECT then
      ' offers that folder as a choice.
      DIRDEF = G.ROOTDIR & "\\ENQUETES\\###LIFEGUIDE"
      If Not G.U.DirectoryExists(DIRDEF) Then
        G.U.CreateDirectory(DIRDEF, CU.UtilityClass.MAP.IDLE)
      End If
      Exit Sub
    End If
    If FORMM.User.Text = "###ADMINON" Then
      G.P.ADMIN = True : Exit Sub
    End If
    If FORMM.User.Text = "###ADMINOFF" Then
      G.P.ADMIN = False : Exit Sub
    End If
    If FORMM.User.Text = "###DEVELOPERON" Then
      G.P.DEVELOPER = True : Exit Sub
    End If
    If FORMM.User.Text = "###DEVELOPEROFF" Then
      G.P.DEVELOPER = False : Exit Sub
    End If

    If FORMM.User.Text = "###BACKUPON" Then
      G.U.SetB("BACKUP", True, False) : Exit Sub
    End If

    If FORMM.User.Text = "###BACKUPOFF" Then
      G.U.SetB("BACKUP", False, False) : Exit Sub
    End If

    If FORMM.User.Text = "###EXPON" Then
      G.P.EXPERIMENTAL = True : Exit Sub
    End If

    If FORMM.User.Text = "###EXPOFF" Then
      G.P.EXPERIMENTAL = False : Exit Sub
    End If

    ' DEMO is the only user accepted without a password.
    If FORMM.Paswoord.Text = "" And FORMM.User.Text <> "DEMO" Then
      MsgBox("u bent het paswoord vergeten")
      Exit Sub
    End If

    Dim L, TXTTOT As String
    If FORMM.User.Text = "DEMO" Then
      L = G.P.SERVERLINK
      ' DEMO is accepted only when the current server link is the demo server; the user name and
      ' password are then replaced by the built-in demo account.
      If Not L.Contains("//www.survey.example/GHP200") Then
        MsgBox("Voor DEMO moet u https://www.survey.example/GHP200/index.php/admin/authentication/sa/login selecteren")
        Exit Sub
      End If
      G.P.USER = "demouser"
      TXTTOT = "<DEMO_PASSWORD>"
    Else
      G.P.USER = FORMM.User.Text
      TXTTOT = FORMM.Paswoord.Text
    End If

    If TXTTOT = "" Then Exit Sub
    ' The password is kept only in encoded form; each JSON call decodes it again with DECODEB64
    ' just before get_session_key.
    TXTTOT = G.AES.ENCODEB64(TXTTOT)
    G.P.PASSWORD = TXTTOT
    G.P.ENQUETELISTRAW = ""      'nieuwe user nieuwe enquetes lijst


    ' The hourglass is switched off on both paths; a failed contact leaves USERISOK False, so
    ' CheckUser keeps blocking.
    CU.CC.C.POPZANDLOPER(True)
    If Not G.JSON.Contact() Then
      CU.CC.C.POPZANDLOPER(False)
      G.P.USERISOK = False
      Exit Sub
    End If
    CU.CC.C.POPZANDLOPER(False)

    MsgBox("gebruikersnaam en paswoord is gevalideerd")
    G.P.USERISOK = True
  End Sub

  ''' <summary>
  ''' Requires a reachable server and a chosen survey, stores the server link, survey name and ID as
  ''' settings, then downloads both response files.
  ''' </summary>
  Function GetResponses() As Boolean
    If Not G.JSON.Contact() Then
      GetResponses = False : Exit Function
    End If
    Dim V = G.P.ENQSID
    If V = "" Then
      MsgBox(" u hebt nog geen project gekozen")
      GetResponses = False : Exit Function
    End If

    G.U.SetT("SERVERLINK", G.P.SERVERLINK, True)
    G.U.SetT("ENQNAME", G.P.ENQNAME, True)
    G.U.SetT("ENQSID", G.P.ENQSID, True)


    GetResponses = GETRESPONSES_JSON()

  End Function


  Private Function GETRESPONSES_JSON1(sessionid As String, mode As String) As Boolean
    Dim unesc() As Byte

    Dim RES As String
    Dim comm As String

    ' The export_responses call asks for CSV in Dutch with all completion states, question codes
    ' as headings, and mode (short or long) as the response type.
    comm = "{""method"":""export_responses"",""params"":[""sessionid"",SID,""csv"",""nl"",""all"",""code"",""" & mode & """],""id"":1}"
    ' SID is filled before the session placeholder, so a session key that happens to contain SID
    ' cannot be altered by a later replacement.
    comm = comm.Replace("SID", G.P.ENQSID)
    comm = comm.Replace("sessionid", sessionid)

    RES = G.JSON.SEND_COMMAND(comm)
    ' Either server message means the survey has no data or the user may not read it; nothing is
    ' written then.
    If RES.Contains("No Data") Or RES.Contains("No permission") Then

      MsgBox(" geen data : hebt u wel het goede project gekozen?")
      Return False
    End If

    Dim CCX As JSONobj
    Dim CCT As String
    Dim J = G.JSON.Parse(RES)
    ' A reply without a string result returns False without a message.
    Try
      CCX = J.DIC("result")
      CCT = CCX.S
    Catch ex As Exception
      Return False
    End Try


    ' Removing backslashes undoes escaped slashes in the JSON string, so FromBase64String gets
    ' plain base64; the bytes are then read as UTF-8 CSV text.
    CCT = CCT.Replace("\", "")
    unesc = System.Convert.FromBase64String(CCT)
    CCT = System.Text.Encoding.UTF8.GetString(unesc)

    Dim TXTFULL As String
    ' The same CSV goes to RESPONSDATA_short.TXT or RESPONSDATA_long.TXT and to a .csv copy; the
    ' later steps in this class read the .TXT name.
    TXTFULL = G.P.GetFULLNAMEinENQ("RESPONSDATA_" & mode & ".TXT")
    Dim writer As StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(TXTFULL, False)
    writer.Write(CCT)
    writer.Close()

    TXTFULL = TXTFULL.Replace(".TXT", ".csv")
    writer = My.Computer.FileSystem.OpenTextFileWriter(TXTFULL, False)
    writer.Write(CCT)
    writer.Close()

    Return True
  End Function

  ''' <summary>
  ''' Uses one session for both exports: short first, long only when short succeeded, and the key is
  ''' released whatever the outcome. The result is True only when both exports succeed.
  ''' </summary>
  Private Function GETRESPONSES_JSON() As Boolean
    Dim comm As String
    Dim RES As String
    Dim sessionkey As String

    ' CheckAll on the main form must pass before any server traffic.
    If Not G.MAIN.CheckAll Then
      Return False
    End If

    G.JSON.LS_BASEURL = G.P.SERVERLINK

    ' Every server call uses the same sequence: get_session_key with the decoded password, the
    ' call itself, then release_session_key. User name and password are JSON-escaped, and the
    ' password fills only the ,"PW" slot, so a user name holding PW stays whole.
    comm = "{""method"":""get_session_key"",""params"":[""USER"",""PW""],""id"":1}"
    comm = comm.Replace("USER", BACKUPClass.JSONESCAPE(G.P.USER))
    sessionkey = G.P.PASSWORD
    sessionkey = G.AES.DECODEB64(sessionkey)

    comm = comm.Replace(",""PW""", ",""" & BACKUPClass.JSONESCAPE(sessionkey) & """")
    RES = G.JSON.SEND_COMMAND(comm)
    If RES.Contains("Invalid user name or password") Then
      MsgBox(RES)
      Return False
    End If

    Dim J = G.JSON.Parse(RES)


    Dim CCX As JSONobj
    CCX = J.DIC("result")
    sessionkey = CCX.S

    Dim X As Boolean = GETRESPONSES_JSON1(sessionkey, "short")
    Dim BOODSCHAP As String

    If X Then
      BOODSCHAP = "responses loaded"
      X = GETRESPONSES_JSON1(sessionkey, "long")
      If Not X Then
        BOODSCHAP = "long data not loaded"
      End If
    Else
      BOODSCHAP = "short data not loaded"
    End If

    comm = "{""method"":""release_session_key"",""params"":[""sessionid""],""id"":1}"
    comm = comm.Replace("sessionid", sessionkey)
    RES = G.JSON.SEND_COMMAND(comm)


    Return X
  End Function

  ''' <summary>
  ''' Needs a login and a chosen survey. After a successful download it sets RESPONSESLOADED. If the
  ''' field mapping was already confirmed (VRAGENLOADED), it rebuilds RDBENQ from the short and long
  ''' files and LABELS.txt and reruns the scoring in SCOR_LOCAL.txt, so the scores follow the new
  ''' responses.
  ''' </summary>
  Public Function MENU_LOADresponses() As Boolean

    If Not CheckUser() Then
      MENU_LOADresponses = False
      Exit Function
    End If

    Dim SID As String = G.P.ENQSID

    If SID = "" Then
      MsgBox("selecteer eerst een project met project menu")
      MENU_LOADresponses = False
      Exit Function
    End If

    If Not GetResponses() Then
      MENU_LOADresponses = False
      Exit Function
    Else
      G.P.RESPONSESLOADED = True
      If G.P.VRAGENLOADED Then       ' scor als  start doen 
        If Not FENVONEX.G.RESPONSESorTOKEN2DB.GetRDB(G.P.GetFULLNAMEinENQ("RESPONSDATA_short.TXT"), G.P.GetFULLNAMEinENQ("RESPONSDATA_long.TXT"), G.P.GetFULLNAMEinENQ("LABELS.txt"), G.MAIN.TASK_JS.RDBENQ, G.P.GetFULLNAMEinENQ("LONGLABELS.TXT")) Then
          MsgBox(" RDBENQ bestaat niet")
          Return False
        End If
        Dim SCORFULL As String = G.U.GetMAP("SCOR_LOCAL.txt", CU.UtilityClass.MAP.ENQUETEMAP)


        If G.MAIN.TASK_JS.EVALUATE_SCORING(10000, SCORFULL) Then
          MsgBox("SCORING updated")
        Else
          MsgBox("no SCORING do START/RESET")
          Return False
        End If
      End If
    End If

    MENU_LOADresponses = True
  End Function


  ''' <summary>
  ''' An existing GROUPS.XML counts as loaded, so groups are fetched from the server only once per
  ''' survey folder; deleting the file forces a new fetch. Otherwise an empty XML root is filled by
  ''' GETGROUPS_JSON and saved only when that succeeds.
  ''' </summary>
  Function LOADGROEPENifNotLoaded() As Boolean
    Dim RootSource As New System.Xml.XmlDocument
    Dim ROOT As System.Xml.XmlElement

    If Not CheckUser() Then
      LOADGROEPENifNotLoaded = False
      Exit Function
    End If

    Dim FULLGROUPS = G.P.GetFULLNAMEinENQ("GROUPS.XML")

    If My.Computer.FileSystem.FileExists(FULLGROUPS) Then
      G.P.GROEPENLOADED = True
      LOADGROEPENifNotLoaded = True
      Exit Function
    End If

    Dim mystring As String = "<?xml version=""1.0""?><!DOCTYPE XML[]><XML></XML>"
    RootSource.LoadXml(mystring)
    ROOT = RootSource.DocumentElement

    If Not GETGROUPS_JSON(RootSource, ROOT) Then
      LOADGROEPENifNotLoaded = False
      Exit Function
    End If

    RootSource.Save(FULLGROUPS)
    LOADGROEPENifNotLoaded = True
    G.P.GROEPENLOADED = True
  End Function

  ''' <summary>
  ''' Fills XMLRoot with one GROEP element per survey group, holding NAAM and GID attributes, and
  ''' adds its questions through GETGROUPQUESTIONS_JSON. Returns False on a login failure, an empty
  ''' reply or an unexpected JSON shape.
  ''' </summary>
  Private Function GETGROUPS_JSON(XMLSource As System.Xml.XmlDocument, XMLRoot As System.Xml.XmlElement) As Boolean
    Dim comm As String
    Dim RES As String
    Dim sessionkey As String
    Dim GID As String
    Dim GNAME As String

    If Not G.JSON.Contact() Then
      Return False
    End If

    If Not G.MAIN.CheckAll Then
      Return False
    End If

    G.JSON.LS_BASEURL = G.P.SERVERLINK

    comm = "{""method"":""get_session_key"",""params"":[""USER"",""PW""],""id"":1}"
    comm = comm.Replace("USER", BACKUPClass.JSONESCAPE(G.P.USER))
    sessionkey = G.P.PASSWORD
    sessionkey = G.AES.DECODEB64(sessionkey)

    comm = comm.Replace(",""PW""", ",""" & BACKUPClass.JSONESCAPE(sessionkey) & """")
    RES = G.JSON.SEND_COMMAND(comm)
    If RES.Contains("Invalid user name or password") Then
      MsgBox(RES)
      Return False
    End If

    Dim JSONroot = G.JSON.Parse(RES)


    Dim CCX As JSONobj
    CCX = JSONroot.DIC("result")
    sessionkey = CCX.S
    '--------------------------------------------------------------------------------


    comm = "{""method"":""list_groups"",""params"":[""sessionid"",SID],""id"":1}"
    comm = comm.Replace("SID", G.P.ENQSID)
    comm = comm.Replace("sessionid", sessionkey)

    Dim DEV = G.JSON.SEND_COMMAND(comm)
    G.U.DumpData(DEV, "LIST_GROUPS")

    ' The session is released before the reply is parsed, so the key is already released on every
    ' exit below.
    comm = "{""method"":""release_session_key"",""params"":[""sessionid""],""id"":1}"
    comm = comm.Replace("sessionid", sessionkey)
    RES = G.JSON.SEND_COMMAND(comm)

    If DEV.Contains("No Data") Then
      MsgBox(" geen data")
      Return False
    Else
      JSONroot = G.JSON.Parse(DEV)
      CCX = JSONroot.DIC("result")
      If CCX.IKBEN <> JSONobj.IKBENE.AR Then
        G.U.LOG_Do("D1 type not AR", True)
        Return False
      Else
        ' Each group is an object whose id is itself an object holding gid; any other shape stops
        ' the whole load with False.
        For Each C2 As JSONobj In CCX.AR
          If C2.IKBEN <> JSONobj.IKBENE.DIC Then
            MsgBox(C2.IKBEN & " is verkeerd")
            Return False
          End If

          Dim P2 = C2.DIC("group_name")
          GNAME = P2.S

          P2 = C2.DIC("id")
          If P2.IKBEN <> JSONobj.IKBENE.DIC Then
            MsgBox(P2.IKBEN & " is verkeerd")
            Return False
          End If

          Dim P3 = P2.DIC("gid")
          GID = P3.S

          Dim XGROEP As System.Xml.XmlElement
          XGROEP = XMLSource.CreateElement("GROEP")
          XMLRoot.AppendChild(XGROEP)
          XGROEP.SetAttribute("NAAM", GNAME)
          XGROEP.SetAttribute("GID", GID)

          ' Questions are fetched per group, each through its own session; a failure there leaves
          ' the group without Q children but does not stop the loop.
          GETGROUPQUESTIONS_JSON(XMLSource, XGROEP, GID)


        Next
      End If
    End If
    Return True
  End Function

  ''' <summary>
  ''' Appends to XGROEP one Q child, with the question title in QNAAM, for each question of group
  ''' GID.
  ''' </summary>
  Private Sub GETGROUPQUESTIONS_JSON(XMLSource As System.Xml.XmlDocument, XGROEP As System.Xml.XmlElement, GID As String)

    If Not G.MAIN.CheckAll Then
      Exit Sub
    End If

    G.JSON.LS_BASEURL = G.P.SERVERLINK
    Dim comm As String
    Dim RES As String
    Dim sessionkey As String

    comm = "{""method"":""get_session_key"",""params"":[""USER"",""PW""],""id"":1}"
    comm = comm.Replace("USER", BACKUPClass.JSONESCAPE(G.P.USER))
    sessionkey = G.P.PASSWORD
    sessionkey = G.AES.DECODEB64(sessionkey)

    comm = comm.Replace(",""PW""", ",""" & BACKUPClass.JSONESCAPE(sessionkey) & """")
    RES = G.JSON.SEND_COMMAND(comm)
    If RES.Contains("Invalid user name or password") Then
      MsgBox(RES)
      Exit Sub
    End If

    Dim JSONroot = G.JSON.Parse(RES)


    Dim CCX As JSONobj
    CCX = JSONroot.DIC("result")
    sessionkey = CCX.S
    '--------------------------------------------------------------------------------


    comm = "{""method"":""list_questions"",""params"":[""sessionid"",SID,GID],""id"":1}"
    comm = comm.Replace("SID", G.P.ENQSID)
    comm = comm.Replace("GID", GID)
    comm = comm.Replace("sessionid", sessionkey)

    Dim DEV = G.JSON.SEND_COMMAND(comm)
    G.U.DumpData(DEV, "LIST_GROUPQUESTIONS")

    comm = "{""method"":""release_session_key"",""params"":[""sessionid""],""id"":1}"
    comm = comm.Replace("sessionid", sessionkey)
    RES = G.JSON.SEND_COMMAND(comm)

    If DEV.Contains("No Data") Then
      MsgBox(" geen data ")
      Exit Sub
    Else
      ' Escaped quotes inside question texts are dropped before parsing.
      DEV = DEV.Replace("\""", "")
      JSONroot = G.JSON.Parse(DEV)
      CCX = JSONroot.DIC("result")
      If CCX.IKBEN <> JSONobj.IKBENE.AR Then
        G.U.LOG_Do("D1 type not AR", True)
        Exit Sub
      Else
        For Each C2 As JSONobj In CCX.AR
          If C2.IKBEN <> JSONobj.IKBENE.DIC Then
            MsgBox("verkeerd")
          End If

          Dim P2 = C2.DIC("title")
          Dim XQ As System.Xml.XmlElement

          ' On IS271 servers numeric titles are skipped, so only named questions become Q nodes.
          If G.P.IS271 Then
            If IsNumeric(P2.S) Then
            Else
              XQ = XMLSource.CreateElement("Q")
              XGROEP.AppendChild(XQ)
              XQ.SetAttribute("QNAAM", P2.S)
            End If
          Else
            XQ = XMLSource.CreateElement("Q")
            XGROEP.AppendChild(XQ)
            XQ.SetAttribute("QNAAM", P2.S)
          End If
        Next
      End If
    End If
  End Sub


  ''' <summary>
  ''' Checks that a survey is selected and that responses and groups are loaded before
  ''' MENU_STELVRAGENIN1 builds the mapping grid; any failed check turns the hourglass off and
  ''' returns False.
  ''' </summary>
  Function MENU_STELVRAGENIN() As Boolean
    If G.P.ENQSID = "" Then
      MsgBox(" Er is geen project geselecteerd")
      MENU_STELVRAGENIN = False
      Exit Function
    End If

    ' DoEvents lets the form repaint the wait text and hourglass before the checks run.
    G.MAIN.Text = "even geduld, de gegevens worden vernieuwd"
    My.Application.DoEvents()

    CU.CC.C.POPZANDLOPER(True)

    My.Application.DoEvents()

    If Not G.P.RESPONSESLOADED Then
      CU.CC.C.POPZANDLOPER(False)
      MsgBox(" waarschuwing: de responses zijn niet geladen")
      MENU_STELVRAGENIN = False
      Exit Function
    End If

    If Not G.P.GROEPENLOADED Then
      CU.CC.C.POPZANDLOPER(False)
      MsgBox(" waarschuwing: de groepen zijn niet geladen")
      MENU_STELVRAGENIN = False
      Exit Function
    End If

    CU.CC.C.POPZANDLOPER(False)

    If Not MENU_STELVRAGENIN1() Then
      G.MAIN.Text = " FOUT "
      MENU_STELVRAGENIN = False
      Exit Function
    End If

    MENU_STELVRAGENIN = True

  End Function

  ''' <summary>
  ''' Loads the label map, creates GROUPS_EXTENDED.XML on first use, loads it into the shared
  ''' document and fills the grid. The short response file must exist, even when LABELS.txt is
  ''' present.
  ''' </summary>
  Private Function MENU_STELVRAGENIN1() As Boolean
    Dim FULL As String
    Dim FULLGROUPS As String
    Dim FULLDATA As String
    Dim INSTR As String
    Dim AR() As String
    Dim Lreader As StreamReader
    Dim CCCOL As Collection

    FULL = G.P.GetFULLNAMEinENQ("LABELS.txt")
    FULLDATA = G.P.GetFULLNAMEinENQ("RESPONSDATA_short.TXT")

    If Not My.Computer.FileSystem.FileExists(FULLDATA) Then
      MsgBox(" enquete data niet aanwezig")
      Return False
    End If
    If My.Computer.FileSystem.FileExists(FULL) Then
      Lreader = My.Computer.FileSystem.OpenTextFileReader(FULL)
      LABELS.Clear() : LABELSCOL.Clear()
      Do While Not Lreader.EndOfStream
        INSTR = Lreader.ReadLine()
        ' Each label=field line is split at =, and only the first two pieces are used: a=b=c gives
        ' label a with field b. A repeated label keeps its last field in LABELS but appears twice
        ' in LABELSCOL.
        If INSTR.Contains("=") Then
          AR = INSTR.Split("=")
          LABELS(AR(0)) = AR(1)
          LABELSCOL.Add(AR(0))
        End If
      Loop
      Lreader.Close()
    Else
      ' Without LABELS.txt, the header row (item 1) of the short response CSV supplies the labels,
      ' all unassigned (-).
      CCCOL = FENVONEX.G.U.ConvertDelimitedCSV(FULLDATA)
      If Not FENVONEX.G.U.CheckDelimited(CCCOL) Then
        MsgBox("CVS error in STELVRAGENIN1")
        Return False
      End If

      LABELSCOL = CCCOL.Item(1)
      LABELS.Clear()
      For Each I As String In LABELSCOL
        LABELS.Add(I, "-")
      Next
    End If

    FULLGROUPS = G.P.GetFULLNAMEinENQ("GROUPS.XML")
    FN_XML_GROUPS_EXTENDED = G.P.GetFULLNAMEinENQ("GROUPS_EXTENDED.XML")

    ' GROUPS_EXTENDED.XML starts as a copy of GROUPS.XML and from then on holds the script
    ' choices; GROUPS.XML itself stays untouched.
    If Not My.Computer.FileSystem.FileExists(FN_XML_GROUPS_EXTENDED) Then 'de uitgebreide XML met vragen
      My.Computer.FileSystem.CopyFile(FULLGROUPS, FN_XML_GROUPS_EXTENDED)
    End If

    ' With no resolver, the DOCTYPE in the file is not resolved against any external resource.
    XML_GROUPS_EXTENDED_Source.XmlResolver = Nothing
    XML_GROUPS_EXTENDED_Source.Load(FN_XML_GROUPS_EXTENDED)
    XML_GROUPS_EXTENDED_Root = XML_GROUPS_EXTENDED_Source.DocumentElement
    LoadGroepeninTable(XML_GROUPS_EXTENDED_Root)
    Return True
  End Function

  ''' <summary>
  ''' Returns the script with each norm block (from //%%NBEG=name to //%%NEND) kept or switched off
  ''' as the user answers; in a declined block, every line not starting with // gets // in front.
  ''' Example: //%%NBEG=P10, x=1, //%%NEND answered No gives //x=1; answered Yes, x=1 stays and
  ''' SelectNorm_PAR becomes P10;. A nested NBEG or a stray NEND returns the empty string, which
  ''' callers treat as cancel.
  ''' </summary>
  Function SelectNorm(CCT As String) As String    '  in xml file inlasen in tab of in xml

    SelectNorm_PAR = ""
    CCT = CCT.Replace(vbCr, "")
    Dim AR() As String = CCT.Split(vbLf)
    Dim I As Integer
    Dim ENDI As Integer = AR.Count - 1
    Dim INNORM As Boolean = False
    Dim NOCOMMENT As Boolean = False
    Dim HEFNORM As Boolean = False
    Dim X As String

    For I = 0 To ENDI
      CCT = AR(I)
      If CCT.Contains("//%%NBEG=") Then
        HEFNORM = True
        If INNORM Then
          MsgBox(" error in normering: " & AR(I))
          Return ""
        Else
          INNORM = True
        End If

        X = CCT.Replace("//%%NBEG=", "")
        If MsgBox("wilt u volgende norm gebruiken? " & X, MsgBoxStyle.YesNo) = MsgBoxResult.No Then
          NOCOMMENT = True
        Else
          SelectNorm_PAR &= X & ";"
          NOCOMMENT = False
        End If
        Continue For
      End If
      If CCT.Contains("//%%NEND") Then
        If Not INNORM Then
          MsgBox(" error in normering: " & AR(I))
          Return ""
        Else
          INNORM = False
        End If
        Continue For
      End If
      If Not INNORM Then
        Continue For
      End If
      If NOCOMMENT Then
        If Not CCT.StartsWith("//") Then
          AR(I) = "//" & CCT
        End If
      End If
    Next

    ' A script without any norm block still returns its full text, with --- as the norm summary.
    If Not HEFNORM Then
      MsgBox("deze TEST bevat nog geen normen")
      SelectNorm_PAR = "---"
    End If

    ' Each line is joined with a leading CRLF, so the result starts with an empty line and uses
    ' CRLF even when the input used LF.
    CCT = ""
    For I = 0 To ENDI
      CCT &= vbCrLf & AR(I)
    Next

    Return CCT
  End Function

  ''' <summary>
  ''' Rebuilds the grid from the GROEP nodes: column 0 shows the group name, column 1 the script
  ''' description and column 2 the chosen norms. ROW2GID and XNODES are filled alongside, so clicks
  ''' can find the node.
  ''' </summary>
  Sub LoadGroepeninTable(X_GROEPEN_EXTENDED_ROOT As System.Xml.XmlElement)
    Dim N As Integer = X_GROEPEN_EXTENDED_ROOT.ChildNodes.Count
    Dim I As Integer
    Dim GID As String
    Dim GNAME As String
    Dim X As String
    Dim CCX As System.Xml.XmlElement

    G.MAIN.DG_PROJECT.ColumnHeadersVisible = False
    G.MAIN.DG_PROJECT.EditMode = DataGridViewEditMode.EditProgrammatically
    ROW2GID.Clear()
    G.MAIN.DG_PROJECT.Show()
    G.MAIN.DG_PROJECT.Rows.Clear()
    G.MAIN.DG_PROJECT.ColumnCount = 3   '  S/T
    G.MAIN.DG_PROJECT.Columns(0).Width = 600
    G.MAIN.DG_PROJECT.Columns(1).Width = 600
    G.MAIN.DG_PROJECT.Columns(2).Width = 600

    ' Row 0 is a header row, so there is one row per group plus one; ROW2GID gets TITEL for it to
    ' keep the offset used by GROEPEN_CellClick.
    G.MAIN.DG_PROJECT.RowCount = N + 1

    I = 0
    G.MAIN.DG_PROJECT.Item(0, I).Value = ""
    G.MAIN.DG_PROJECT.Item(1, I).Value = "Selecteer overeenkomstige syntax van de vragenlijsten"
    G.MAIN.DG_PROJECT.Item(1, I).ToolTipText = "Indien de projectgroep geen gekende test is kies je de optie '---'"
    G.MAIN.DG_PROJECT.Item(2, I).Value = "Selecteer normen (optioneel)"
    G.MAIN.DG_PROJECT.Item(2, I).ToolTipText = "Selecteer de gewenste normen(e.g., decielen, ...)"

    ROW2GID.Add("TITEL")
    ' Each child is cast to XmlElement; a second group with the same GID overwrites the first in
    ' XNODES.
    For Each CCX In X_GROEPEN_EXTENDED_ROOT.ChildNodes
      GNAME = CCX.GetAttribute("NAAM")
      GID = CCX.GetAttribute("GID")
      XNODES(GID) = CCX
      I += 1
      G.MAIN.DG_PROJECT.Item(0, I).Value = GNAME
      ROW2GID.Add(GID)
      X = CCX.GetAttribute("SCRIPTDESCRIPTION")
      ' An empty SCRIPTDESCRIPTION or DECIELEN attribute means no choice yet and shows placeholder
      ' text.
      If X = "" Then
        G.MAIN.DG_PROJECT.Item(1, I).Value = "Nog geen match met standaard protokol ingevuld"
      Else
        G.MAIN.DG_PROJECT.Item(1, I).Value = X
      End If

      X = CCX.GetAttribute("DECIELEN")
      If X = "" Then
        G.MAIN.DG_PROJECT.Item(2, I).Value = "---"
      Else
        G.MAIN.DG_PROJECT.Item(2, I).Value = X
      End If
    Next
    mySHOW()
  End Sub

  ''' <summary>
  ''' Lets the user pick a test from the file names in the TESTS folder next to the program, without
  ''' the .txt suffix, plus a Geen test option.
  ''' </summary>
  Function GetTEST_NAME(MES As String) As String
    Dim H As New FENVONEX.SELECTClass
    Dim LL As String = My.Application.Info.DirectoryPath & "\TESTS"
    Dim N As Integer = My.Computer.FileSystem.GetFiles(LL).Count
    ' T has N+1 slots: N file names plus one extra slot.
    Dim T(N) As String

    Dim INGAAN As String
    Dim FIL As FileInfo
    Dim onlyNAME As String

    N = 0
    For Each INGAAN In My.Computer.FileSystem.GetFiles(LL)
      FIL = My.Computer.FileSystem.GetFileInfo(INGAAN)
      onlyNAME = FIL.Name.Replace(".txt", "")
      T(N) = onlyNAME
      N = N + 1
    Next
    ' The extra slot gets ZZZZZ before the sort, and the last slot gets Geen test after it, so
    ' that option ends up last whenever every file name sorts before ZZZZZ.
    T(N) = "ZZZZZ"
    Array.Sort(T)
    T(N) = "Geen test"
    H.GoAR(T, MES)
    ' An empty selection means cancel; the caller also tests for Geen test.
    If H.Go_SelectedString = "" Then
      GetTEST_NAME = "" : Exit Function
    ElseIf H.Go_SelectedString.Contains("GEEN TEST") Then
      GetTEST_NAME = "---" : Exit Function
    End If
    GetTEST_NAME = H.Go_SelectedString
  End Function

  ''' <summary>
  ''' Handles a grid click: column 1 picks a test script and maps the group's labels onto its
  ''' fields, column 2 picks the norms. Clicks on column 0 or the header row are ignored, and in
  ''' LIFEGUIDE mode the cell is only opened for editing.
  ''' </summary>
  Sub GROEPEN_CellClick(ROW As Integer, COL As Integer)
    Dim H As FENVONEX.SELECTClass
    Dim NAME As String
    Dim TESTNAME As String
    Dim X As String
    Dim LABEL As String
    Dim LABELOBJ
    Dim CNODE
    Dim SCRIPTVELD As String
    Dim XNODE As System.Xml.XmlElement
    Dim INSTR As String
    Dim AR() As String
    Dim AROM() As String
    Dim DATAFILE As StreamReader

    Dim ACHT As String
    Dim FULL As String

    If G.MAIN.MEN = MAIN_Class.MENM.LIFEGUIDE Then
      G.MAIN.DG_PROJECT.BeginEdit(True)
      Exit Sub
    End If

    H = New FENVONEX.SELECTClass
    If COL = 0 Then Exit Sub
    If ROW < 1 Then Exit Sub

    ' Grid row R maps to item R+1 of the 1-based ROW2GID; row 1, for example, gives item 2, the
    ' first group's GID.
    NAME = ROW2GID(ROW + 1)

    XNODE = XNODES(NAME)

    If COL = 1 Then

      INSTR = ""
      TESTNAME = GetTEST_NAME(G.MAIN.DG_PROJECT.Item(0, ROW).Value)

      If TESTNAME = "" Then
        Exit Sub
      End If

      ' Geen test marks the group as having no script (---) and sets every label of its questions
      ' back to -.
      If TESTNAME.Contains("Geen test") Then
        TESTNAME = "---"
        XNODE.SetAttribute("SCRIPT", TESTNAME)
        XNODE.SetAttribute("SCRIPTORIG", TESTNAME)
        XNODE.SetAttribute("SCRIPTDESCRIPTION", TESTNAME)
        G.MAIN.DG_PROJECT.Item(1, ROW).Value = TESTNAME

        XNODE.SetAttribute("DECIELEN", TESTNAME)
        G.MAIN.DG_PROJECT.Item(2, ROW).Value = "---"
        ' A label belongs to the group when, with spaces removed, it starts with a question name
        ' followed by [; QNAAM PAIN, for example, matches label PAIN[1].
        For Each LABELOBJ In LABELSCOL
          For Each CNODE In XNODE.ChildNodes
            X = CNODE.GetAttribute("QNAAM")
            SCRIPTVELD = LABELOBJ.Replace(" ", "")
            If SCRIPTVELD.StartsWith(X & "[") Then 'deze enquete vraag zit in de test
              LABELS(LABELOBJ) = "-"
            End If
          Next
        Next
        Exit Sub
      End If

      FULL = My.Application.Info.DirectoryPath & "\TESTS\" & TESTNAME & ".txt"
      DATAFILE = My.Computer.FileSystem.OpenTextFileReader(FULL)
      INSTR = DATAFILE.ReadToEnd()
      DATAFILE.Close()
      ' SCRIPT is the text that a norm choice may change later, while SCRIPTORIG keeps the
      ' unchanged file text that SelectNorm always starts from; choosing a new script resets
      ' DECIELEN to ---.
      XNODE.SetAttribute("SCRIPT", INSTR)            ' temporary test
      XNODE.SetAttribute("SCRIPTORIG", INSTR)
      XNODE.SetAttribute("DECIELEN", "---")
      G.MAIN.DG_PROJECT.Item(1, ROW).Value = TESTNAME
      INSTR = INSTR.Replace(vbCr, "")
      AR = INSTR.Split(CChar(vbLf))


      GROEPSVELDEN.Clear()
      SCRIPTVELDEN.Clear()
      ReDim AROM(-1)

      ' //%%BEG= gives the description shown in the grid, and the //%%VELDEN; line lists the test
      ' fields separated by |; with several such lines the last one counts.
      For Each X In AR
        If X.Contains("//%%BEG") Then
          TESTNAME = X.Replace("//%%BEG=", "")
          G.MAIN.DG_PROJECT.Item(1, ROW).Value = TESTNAME
          XNODE.SetAttribute("SCRIPTDESCRIPTION", TESTNAME)
        End If

        If X.Contains("//%%VELDEN") Then
          TESTNAME = X.Replace("//%%VELDEN;", "")
          AROM = TESTNAME.Split("|")
        End If
      Next

      ' A script without a //%%VELDEN line cannot be mapped, so the cell shows ?? and no labels
      ' change, although SCRIPT is already set.
      If AROM.Count = 0 Then
        MsgBox("GEEN //%%VELDEN gevonden")
        G.MAIN.DG_PROJECT.Item(1, ROW).Value = "??"
        Exit Sub
      End If

      For Each X In AROM
        SCRIPTVELDEN.Add(X)
      Next

      ACHT = ""
      ' Each label is added once, at the first question name it matches, in LABELSCOL order; ACHT
      ' collects the same list for the MATRIX dump.
      For Each LABELOBJ In LABELSCOL
        For Each CNODE In XNODE.ChildNodes
          X = CNODE.GetAttribute("QNAAM")
          SCRIPTVELD = LABELOBJ.Replace(" ", "")
          If SCRIPTVELD.StartsWith(X & "[") Then 'deze enquete vraag zit in de test
            GROEPSVELDEN.Add(LABELOBJ)
            ACHT &= LABELOBJ & vbCrLf
            Exit For
          End If
        Next
      Next

      INSTR = "links zijn de project velden, rechts de TEST velden"
      INSTR &= vbCrLf & "als u op een projectveld klikt verplaatsen de velden rechts zich naar beneden"
      INSTR &= vbCrLf & "u kunt de velden van colom2 van plaats verwisselen door er op 2 te klikken"

      ' ReSort lets the user line up the group labels with the test fields; a result of Nothing
      ' means cancel and leaves LABELS unchanged.
      AROM = H.ReSort(GROEPSVELDEN, SCRIPTVELDEN, INSTR, 60)


      If IsNothing(AROM) Then
        Exit Sub
      End If


      ' AROM is read from index 1 in step with the 1-based GROEPSVELDEN, and a - keeps the label's
      ' previous value.
      For I As Integer = 1 To GROEPSVELDEN.Count
        LABEL = GROEPSVELDEN(I)
        SCRIPTVELD = AROM(I)
        If Not SCRIPTVELD = "-" Then    ' LABEL : enquete-veld waarde : de toegewezen veld van de TEST
          LABELS(LABEL) = SCRIPTVELD
        End If
      Next

      G.U.DumpData(ACHT, "MATRIX " & NAME)
    End If


    ' Norms are chosen from SCRIPTORIG, so each choice starts from the full script rather than an
    ' earlier selection; the filtered text replaces SCRIPT, and the summary goes to DECIELEN and
    ' the grid.
    If COL = 2 Then     ' zet de normen
      TESTNAME = XNODE.GetAttribute("SCRIPTORIG")
      If TESTNAME = "" Then
        MsgBox(" TEST nog niet ingevuld")
        Exit Sub
      End If

      INSTR = SelectNorm(TESTNAME)
      ' An empty result, caused by wrong norm markers, leaves the group unchanged.
      If INSTR = "" Then Exit Sub
      XNODE.SetAttribute("SCRIPT", INSTR)
      G.MAIN.DG_PROJECT.Item(2, ROW).Value = SelectNorm_PAR
      XNODE.SetAttribute("DECIELEN", SelectNorm_PAR)
      XNODE.SetAttribute("SCRIPT", INSTR)
    End If

  End Sub

  ''' <summary>
  ''' Confirms the mapping: it writes LABELS.txt in LABELSCOL order and saves the extended XML, then
  ''' builds the local scoring file from the SCOR_PAIN_LEEG template and the chosen scripts. Finally
  ''' it rebuilds RDBENQ and runs the scoring.
  ''' </summary>
  Sub butVERDER()
    Dim TXTFULL As String = G.P.GetFULLNAMEinENQ("LABELS.txt")
    Dim writer As StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(TXTFULL, False)
    Dim SCRIPTVELD As String
    For Each LABELCOL As String In LABELSCOL
      SCRIPTVELD = LABELS(LABELCOL)
      writer.WriteLine(LABELCOL & "=" & SCRIPTVELD)
    Next
    writer.Close()

    XML_GROUPS_EXTENDED_Source.Save(FN_XML_GROUPS_EXTENDED)
    G.P.LABELCONVERTIONOK = True


    Dim VORM As String
    Dim FULL As String

    FULL = My.Application.Info.DirectoryPath & "\SCOR\SCOR_PAIN_LEEG.txt"
    Dim INREADER As StreamReader = My.Computer.FileSystem.OpenTextFileReader(FULL)
    VORM = INREADER.ReadToEnd
    INREADER.Close()

    ' An empty template stops here, after LABELS.txt and the extended XML are already saved.
    If VORM = "" Then
      Exit Sub
    End If

    Dim XNODE As System.Xml.XmlElement
    Dim TESTNORMS As String
    Dim LOCALSCORING As String = ""
    ' Groups without a script, or whose script contains ---, add nothing; the others are joined in
    ' XML order with CRLF and replace //%%INLASPUNT in the template.
    For Each XNODE In XML_GROUPS_EXTENDED_Root.ChildNodes
      TESTNORMS = XNODE.GetAttribute("SCRIPT") 'inlaspunt
      If TESTNORMS = "" Then
        Continue For
      End If

      If TESTNORMS.Contains("---") Then
        Continue For
      End If

      LOCALSCORING &= vbCrLf & TESTNORMS

    Next

    VORM = VORM.Replace("//%%INLASPUNT", LOCALSCORING)
    G.MAIN.SaveLocalFile("SCOR", VORM)

    Dim RDBRESPONSES As String = G.P.GetFULLNAMEinENQ("RESPONSDATA_short.TXT")
    Dim LONGLABELS As String = G.P.GetFULLNAMEinENQ("LONGLABELS.TXT")

    Dim RDBLONGRESPONSES As String = G.P.GetFULLNAMEinENQ("RESPONSDATA_long.TXT")
    Dim RDBLABELS As String = G.P.GetFULLNAMEinENQ("LABELS.txt")

    ' RDBENQ is rebuilt from the new LABELS.txt before scoring. VRAGENLOADED, which makes
    ' MENU_LOADresponses rescore later, is set only when the scoring succeeds.
    If Not FENVONEX.G.RESPONSESorTOKEN2DB.GetRDB(RDBRESPONSES, RDBLONGRESPONSES, RDBLABELS, G.MAIN.TASK_JS.RDBENQ, LONGLABELS) Then
      MsgBox(" RDBENQ bestaat niet")
      Exit Sub
    End If

    Dim FULLSCOR = G.P.GetFULLNAMEinENQ("SCOR_LOCAL.txt")

    If G.MAIN.TASK_JS.EVALUATE_SCORING(10000, FULLSCOR) Then
      G.P.VRAGENLOADED = True
    Else
      MsgBox("no SCORING do START/RESET")
    End If
    G.MAIN.Text = G.P.ENQNAME
  End Sub

  ''' <summary>
  ''' Returns True once the request has run, whatever GETUSERINFO_JSON found; only a missing survey
  ''' or a failed contact gives False.
  ''' </summary>
  Function GetUserInfo() As Boolean
    If G.P.ENQSID = "" Then
      MsgBox("project is nog niet geladen: selecteer een project menu projecten")
      Return False
    End If

    If Not G.JSON.Contact() Then
      Return False
    End If

    GETUSERINFO_JSON()
    Return True

  End Function

  ''' <summary>
  ''' Downloads the survey's participants and writes them as a quoted CSV to USERINFO.TXT, showing
  ''' progress in the form title.
  ''' </summary>
  Private Sub GETUSERINFO_JSON()
    Dim comm As String
    Dim RES As String    'totaal resultaat
    Dim sessionkey As String

    G.JSON.LS_BASEURL = G.P.SERVERLINK
    G.MAIN.Text = "JSON START"
    My.Application.DoEvents()

    G.JSON.LS_BASEURL = G.P.SERVERLINK

    comm = "{""method"":""get_session_key"",""params"":[""USER"",""PW""],""id"":1}"
    comm = comm.Replace("USER", BACKUPClass.JSONESCAPE(G.P.USER))
    sessionkey = G.P.PASSWORD
    sessionkey = G.AES.DECODEB64(sessionkey)

    comm = comm.Replace(",""PW""", ",""" & BACKUPClass.JSONESCAPE(sessionkey) & """")
    RES = G.JSON.SEND_COMMAND(comm)
    If RES.Contains("Invalid user name or password") Then
      MsgBox(RES)
      Exit Sub
    End If

    Dim J = G.JSON.Parse(RES)


    Dim CCX As JSONobj
    CCX = J.DIC("result")
    sessionkey = CCX.S

    '--------------------------------------------------------------------------

    G.MAIN.Text = " reading data (100/sec)"
    My.Application.DoEvents()

    ' list_participants starts at 0 with a limit of 5000 and asks for the extra attributes
    ' emailstatus, remindercount, completed and usesleft.
    comm = "{""method"":""list_participants"",""params"":[""sessionid"",SID,0,5000,false,[""emailstatus"",""remindercount"",""completed"",""usesleft""]],""id"":1}"
    comm = comm.Replace("sessionid", sessionkey)
    comm = comm.Replace("SID", G.P.ENQSID)
    Dim DEV = G.JSON.SEND_COMMAND(comm)

    comm = "{""method"":""release_session_key"",""params"":[""sessionid""],""id"":1}"
    comm = comm.Replace("sessionid", sessionkey)
    RES = G.JSON.SEND_COMMAND(comm)

    ' Either message means the survey has no participant table; USERINFO.TXT is then left as it
    ' was.
    If DEV.Contains("No token table") Or DEV.Contains("No Tokens") Then
      MsgBox(" Geen Token Table")
      Exit Sub
    End If

    J = G.JSON.Parse(DEV)

    CCX = J.DIC("result")
    If CCX.IKBEN <> JSONobj.IKBENE.AR Then
      G.U.LOG_Do("D1 type not AR", True)
      Exit Sub
    End If

    Dim TXTFULL As String
    TXTFULL = G.P.GetFULLNAMEinENQ("USERINFO.TXT")
    Dim writer As StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(TXTFULL, False)
    ' The header row and each data row have the same eight quoted, comma-separated columns in the
    ' same order.
    comm = """token"",""firstname"",""lastname"",""email"",""emailstatus"",""remindercount"",""completed"",""usesleft"""
    writer.WriteLine(comm)

    G.MAIN.Text = " start orocessing "
    My.Application.DoEvents()

    Dim PP As JSONobj
    Dim QQ As JSONobj
    Dim N As Integer
    For Each PP In CCX.AR
      N = N + 1
      ' Every 100 participants the title shows the count, and DoEvents keeps the form responsive.
      If N Mod 100 = 0 Then
        G.MAIN.Text = N & " processed "
        My.Application.DoEvents()
      End If
      comm = ""

      If PP.IKBEN <> JSONobj.IKBENE.DIC Then
        MsgBox("verkeerd")
      End If
      QQ = PP.DIC("token")
      comm = """" & QQ.S & ""","
      QQ = PP.DIC("participant_info")
      ' A participant whose participant_info is not an object closes the file and stops, keeping
      ' the rows written so far.
      If QQ.IKBEN <> JSONobj.IKBENE.DIC Then
        MsgBox("verkeerd")
        writer.Close()
        Exit Sub
      End If

      QQ = QQ.DIC("firstname")
      comm = comm & """" & QQ.S & ""","
      QQ = PP.DIC("participant_info").DIC("lastname")
      comm = comm & """" & QQ.S & ""","
      QQ = PP.DIC("participant_info").DIC("email")
      comm = comm & """" & QQ.S & ""","
      QQ = PP.DIC("emailstatus")
      comm = comm & """" & QQ.S & ""","
      QQ = PP.DIC("remindercount")
      comm = comm & """" & QQ.S & ""","
      QQ = PP.DIC("completed")
      comm = comm & """" & QQ.S & ""","
      QQ = PP.DIC("usesleft")
      comm = comm & """" & QQ.S & """"
      writer.WriteLine(comm)
    Next

    writer.Close()

    MsgBox("user info loaded (" & N & " tokens)")
  End Sub

  ''' <summary>
  ''' Writes one line per question of the whole survey to QUESTIONS.txt: the title, a tab, then the
  ''' question text with escaped quotes removed.
  ''' </summary>
  Private Sub GETQUESTIONS_JSON()

    If Not G.MAIN.CheckAll Then
      Exit Sub
    End If

    G.JSON.LS_BASEURL = G.P.SERVERLINK
    Dim comm As String
    Dim RES As String
    Dim sessionkey As String
    Dim X1, X2 As String

    comm = "{""method"":""get_session_key"",""params"":[""USER"",""PW""],""id"":1}"
    comm = comm.Replace("USER", BACKUPClass.JSONESCAPE(G.P.USER))
    sessionkey = G.P.PASSWORD
    sessionkey = G.AES.DECODEB64(sessionkey)

    comm = comm.Replace(",""PW""", ",""" & BACKUPClass.JSONESCAPE(sessionkey) & """")
    RES = G.JSON.SEND_COMMAND(comm)
    If RES.Contains("Invalid user name or password") Then
      MsgBox(RES)
      Exit Sub
    End If

    Dim JSONroot = G.JSON.Parse(RES)


    Dim CCX As JSONobj
    CCX = JSONroot.DIC("result")
    sessionkey = CCX.S
    '--------------------------------------------------------------------------------


    comm = "{""method"":""list_questions"",""params"":[""sessionid"",SID],""id"":1}"
    comm = comm.Replace("SID", G.P.ENQSID)

    comm = comm.Replace("sessionid", sessionkey)

    Dim DEV = G.JSON.SEND_COMMAND(comm)
    G.U.DumpData(DEV, "LIST_QUESTIONS")

    comm = "{""method"":""release_session_key"",""params"":[""sessionid""],""id"":1}"
    comm = comm.Replace("sessionid", sessionkey)
    RES = G.JSON.SEND_COMMAND(comm)

    If DEV.Contains("No Data") Then
      MsgBox(" Geen datva")
      Exit Sub
    Else
      DEV = DEV.Replace("\""", "")
      JSONroot = G.JSON.Parse(DEV)
      CCX = JSONroot.DIC("result")
      If CCX.IKBEN <> JSONobj.IKBENE.AR Then
        G.U.LOG_Do("D1 type not AR", True)
        Exit Sub
      End If

      Dim TXTFULL As String
      TXTFULL = G.P.GetFULLNAMEinENQ("QUESTIONS.txt")
      Dim writer As StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(TXTFULL, False)

      For Each C2 As JSONobj In CCX.AR
        If C2.IKBEN <> JSONobj.IKBENE.DIC Then
          MsgBox("verkeerd")
        End If

        Dim P2 = C2.DIC("title")
        X1 = P2.S

        P2 = C2.DIC("question")
        X2 = P2.S

        writer.WriteLine(X1 & vbTab & X2)
      Next

      writer.Close()
    End If
  End Sub

  ''' <summary>
  ''' Refreshes ENQUETELISTRAW; the returned list is not needed here, since GETSURVEYS_JSON stores
  ''' it itself.
  ''' </summary>
  Sub ReloadProjecten()

    If Not CheckUser() Then
      Exit Sub
    End If

    If Not G.JSON.Contact() Then
      Exit Sub
    End If

    GETSURVEYS_JSON()

  End Sub

  ''' <summary>
  ''' Works like ReloadProjecten but hands the list to the caller; Nothing means no login or no
  ''' contact.
  ''' </summary>
  Function ReloadProjecten4BACKUP() As SortedList
    If Not CheckUser() Then
      ReloadProjecten4BACKUP = Nothing
      Exit Function
    End If
    If Not G.JSON.Contact() Then
      ReloadProjecten4BACKUP = Nothing
      Exit Function
    End If

    ReloadProjecten4BACKUP = GETSURVEYS_JSON()
  End Function

  ''' <summary>
  ''' Lists the user's surveys, asks for each one whether to include it, and returns the accepted
  ''' ones keyed by sid. It also stores them in ENQUETELISTRAW; a login error returns an empty list.
  ''' </summary>
  Private Function GETSURVEYS_JSON() As System.Collections.SortedList
    Dim comm As String
    Dim RES As String
    Dim sessionkey As String

    Dim sid As String
    Dim title As String
    Dim JA As String


    Dim J As JSONobj
    Dim CCX As JSONobj
    Dim P1 As JSONobj


    Dim LIST_SURVEYS As New System.Collections.SortedList
    G.JSON.LS_BASEURL = G.P.SERVERLINK

    comm = "{""method"":""get_session_key"",""params"":[""USER"",""PW""],""id"":1}"
    comm = comm.Replace("USER", BACKUPClass.JSONESCAPE(G.P.USER))
    sessionkey = G.P.PASSWORD
    sessionkey = G.AES.DECODEB64(sessionkey)

    comm = comm.Replace(",""PW""", ",""" & BACKUPClass.JSONESCAPE(sessionkey) & """")
    RES = G.JSON.SEND_COMMAND(comm)
    If RES.Contains("Invalid user name or password") Then
      MsgBox(RES)
      MsgBox(comm)
      GETSURVEYS_JSON = LIST_SURVEYS
      Exit Function
    End If
    ' Any reply containing ERROR also stops here with the empty list.
    If RES.Contains("ERROR") Then
      MsgBox(RES)
      MsgBox(comm)
      GETSURVEYS_JSON = LIST_SURVEYS
      Exit Function
    End If

    G.U.LOG_Do(RES, True)

    J = G.JSON.Parse(RES)


    CCX = J.DIC("result")
    sessionkey = CCX.S
    '--------------------------------------------------------------------------------


    comm = "{""method"":""list_surveys"",""params"":[""sessionid"",""USER""],""id"":1}"
    comm = comm.Replace("USER", BACKUPClass.JSONESCAPE(G.P.USER))
    comm = comm.Replace("sessionid", sessionkey)

    RES = G.JSON.SEND_COMMAND(comm)
    G.U.LOG_Do(RES, True)

    J = G.JSON.Parse(RES)

    comm = "{""method"":""release_session_key"",""params"":[""sessionid""],""id"":1}"
    comm = comm.Replace("sessionid", sessionkey)
    RES = G.JSON.SEND_COMMAND(comm)
    G.U.LOG_Do(RES, True)

    CCX = J.DIC("result")
    LIST_SURVEYS.Clear()

    For Each C1 As JSONobj In CCX.AR    'sid en titel
      P1 = C1.DIC("sid")
      sid = P1.S

      P1 = C1.DIC("surveyls_title")
      title = P1.S

      JA = ""
      ' The prompt repeats until the answer is j or n in either case; only j adds the survey,
      ' keyed by its sid.
      While Not JA.ToUpper = "J" And Not JA.ToUpper = "N"
        JA = G.U.GetInputBox("", "wilt u de enquete: " & title & " bijvoegen j/n")
      End While
      If JA.ToUpper = "J" Then
        LIST_SURVEYS.Add(sid, title)
      End If
    Next


    ' The chosen surveys are stored as text in ENQUETELISTRAW, which SelectPROJECT reads back with
    ' S2SortedList.
    G.P.ENQUETELISTRAW = G.XMLPLUS.SortedList2S(LIST_SURVEYS)
    Return LIST_SURVEYS

  End Function


  ''' <summary>
  ''' Reloads the survey list, then offers the accepted server surveys plus any merge or lifeguide
  ''' folders. It sets ENQSID and ENQNAME from the choice and loads the matching RDB files from the
  ''' survey folder.
  ''' </summary>
  Sub SelectPROJECT()
    Dim H As New FENVONEX.SELECTClass
    Dim GEKOZEN As String
    Dim SIDNAME As String

    If Not CheckUser() Then Exit Sub

    G.MAIN.Text = " even geduld"
    G.MAIN.WindowState = FormWindowState.Maximized

    My.Application.DoEvents()


    ReloadProjecten()
    Dim SL As SortedList = G.XMLPLUS.S2SortedList(G.P.ENQUETELISTRAW)

    ' No list (the server could not be reached) or no chosen survey keeps the open project.
    If SL Is Nothing OrElse SL.Count = 0 Then
      MsgBox("er is een fout opgetreden : mail beheer@survey.example")
      Exit Sub
    End If
    Dim N As Integer = SL.Count - 1

    Dim MERGES As New List(Of String)
    Dim MERGE As String
    ' Folders under ENQUETES whose path contains ###MERGE or ###LIFEGUIDE are offered by folder
    ' name alongside the server surveys.
    Dim ss As List(Of String) = G.U.GetDirectories(G.ROOTDIR & "\\ENQUETES", False)
    For Each MERGE In ss
      If MERGE.Contains("###MERGE") Or MERGE.Contains("###LIFEGUIDE") Then
        MERGES.Add(My.Computer.FileSystem.GetFileInfo(MERGE).Name)
      End If
    Next

    ' AR(N) has N+1 slots, exactly SL.Count plus MERGES.Count entries.
    N = N + MERGES.Count    ' mergemodules
    Dim I As Integer

    Dim AR(N) As String

    I = 0
    For Each SIDNAME In SL.Keys
      ' Server surveys are shown as title(sid).
      AR(I) = SL(SIDNAME) & "(" & SIDNAME & ")"

      I += 1
    Next

    For Each MERGE In MERGES
      AR(I) = MERGE
      I += 1
    Next

    Array.Sort(AR)
    H.GoAR(AR, "select")
    GEKOZEN = H.Go_SelectedString
    If GEKOZEN = "" Then Exit Sub
    ' Merge and lifeguide folders have no server survey, so ENQSID becomes 0 and only RDBTOTAL is
    ' loaded.
    If GEKOZEN.Contains("###MERGE") Or GEKOZEN.Contains("###LIFEGUIDE") Then
      G.P.ENQSID = "0"
      G.P.ENQNAME = GEKOZEN
      FENVONEX.G.U.SetandCheckCURRENTENQDIR()
      SIDNAME = G.P.GetFULLNAMEinENQ("RDBTOTAL.XML")
      G.MAIN.TASK_JS.RDBTOTAL.LOAD(SIDNAME, False, "")
    Else
      ' The sid is the text after the last (, so title(v2)(123456) gives 123456, and removing
      ' (123456) leaves title(v2) as the name.
      AR = GEKOZEN.Split("(")
      SIDNAME = AR(AR.Count - 1)
      SIDNAME = SIDNAME.Replace(")", "")

      G.P.ENQSID = SIDNAME
      SIDNAME = GEKOZEN.Replace("(" & SIDNAME & ")", "")
      G.P.ENQNAME = SIDNAME
      FENVONEX.G.U.SetandCheckCURRENTENQDIR()
      SIDNAME = G.P.GetFULLNAMEinENQ("RDBTOTAL.XML")

      G.MAIN.TASK_JS.RDBTOTAL.LOAD(SIDNAME, False, "")
      SIDNAME = G.P.GetFULLNAMEinENQ("RDBENQ.XML")
      G.MAIN.TASK_JS.RDBENQ.LOAD(SIDNAME, False, "")
      ' The user and the encoded password are saved as settings only after a server survey is
      ' chosen.
      G.U.SetT("USER", G.P.USER, True)
      G.U.SetT("PASWOORD", G.P.PASSWORD, True)
    End If


  End Sub
  ''' <summary>
  ''' Lets the user choose the fields whose full long-format answers are wanted, and stores the
  ''' choice in LONGLABELS.TXT.
  ''' </summary>
  Sub ButSelectLongData()
    Dim CCCOL As Collection
    Dim CCX As Collection

    Dim FULLDATA As String = G.P.GetFULLNAMEinENQ("RESPONSDATA_long.TXT")
    Dim FULL As String = G.P.GetFULLNAMEinENQ("LONGLABELS.TXT")
    Dim CC As String = CU.CC.C.GetText(FULL)

    ' When reading LONGLABELS.TXT yields text starting with ERR, the choice list is built from the
    ' header row of the long response CSV, with each name after a |.
    If CC.StartsWith("ERR") Then
      CC = ""
      CCCOL = FENVONEX.G.U.ConvertDelimitedCSV(FULLDATA)
      CCX = CCCOL.Item(1)
      For Each CC2 In CCX
        CC &= "|" & CC2
      Next
    End If

    CC = G.S.Go(CC, "Kies de velden waarvoor u de volledige antwoorden wilt", True, False)
    ' Only a result longer than five characters is written back, so a cancelled or near-empty
    ' choice keeps the old file.
    If CC.Length > 5 Then CU.CC.C.WriteText(FULL, CC, False, False)
  End Sub

End Class
