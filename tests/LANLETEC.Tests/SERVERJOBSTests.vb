''' <summary>
''' The jobs that talk to the survey server (Server-instellingen, Projecten, Selectie > load data,
''' Backup, GetUserInfo), run against the stand-in on a free loopback port.
''' </summary>
Public Class SERVERJOBSTests
    ''' <summary>
    ''' A short form for CU.G.P, read on each use so it always follows the current object.
    ''' </summary>
    Private ReadOnly Property P As CU.PARAMETERClass
        Get
            Return CU.G.P
        End Get
    End Property

    ''' <summary>Main window, a fresh root folder, and USER logged in on LINK (not when LINK is "").</summary>
    Private Function START(LINK As String, Optional USER As String = "tester", Optional PW As String = "geheim") As String
        ' The main window is built under DIALOGS so its start-up dialogs get answers; every START
        ' builds a new one.
        Using D As New DIALOGS()
            Dim M As New LANLETEC.MAIN_Class
        End Using
        ' The test host's BaseDirectory has no trailing separator, so the start read no SERVERS.json.
        CU.CC.C.SERVERS = CU.CC.C.ReadJSON(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SERVERS.json"))
        ' A GUID folder name gives each test its own temp and ENQUETES tree, and both CU.G.ROOTDIR
        ' and MYROOTMAP must point to it.
        Dim ROOT = Path.Combine(Path.GetTempPath(), "SERVERJOBS_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(ROOT, "temp"))
        Directory.CreateDirectory(Path.Combine(ROOT, "ENQUETES"))
        CU.G.ROOTDIR = ROOT
        LANLETEC.G.MYROOTMAP = ROOT
        ' The failed-login count starts at zero so that the wrong-password test can expect exactly
        ' 1.
        CU.G.LOGINERRORCNT = 0
        P.SERVERLINK = LINK
        P.CSVDELIM = ";"
        P.USER = USER
        ' The password is stored encoded, the same way ChangeUser leaves it after a good login.
        P.PASSWORD = CU.G.AES.ENCODEB64(PW)
        ' Without a link there is no server to log in on, so the user counts as not logged in.
        P.USERISOK = LINK <> ""
        Return ROOT
    End Function

    Private Sub PROJECT(SID As String, NAAM As String)
        P.ENQSID = SID
        P.ENQNAME = NAAM
        ' The survey folder follows from ENQSID and ENQNAME, so it is set only after both.
        FENVONEX.G.U.SetandCheckCURRENTENQDIR()
    End Sub

    Private Function GRID() As DataGridView
        ' The search covers child controls at every depth and takes the first match; it throws if
        ' the grid is missing.
        Return LANLETEC.G.MAIN.Controls.Find("DG_PROJECT", True)(0)
    End Function

    <Fact>
    Public Sub SelectServer_SetsTheLinkAndTheCsvDelimiterOfItsVersion()
        START("")
        ' The list is |-separated and its first item is skipped; the test tries the first
        ' version-3 link and the first version-2 link.
        Dim LINKS = CU.CC.C.GetSERVERS().Split("|"c).Skip(1)
        For Each L In {LINKS.First(Function(X) CU.CC.C.GetSERVERVERSION(X) = 3), LINKS.First(Function(X) CU.CC.C.GetSERVERVERSION(X) = 2)}
            P.USERISOK = True
            Using D As New DIALOGS(L)
                LANLETEC.G.MAIN_PROJECT.ChangeServer()
            End Using
            Assert.Equal(L, P.SERVERLINK)
            ' Version-3 links take ; as the CSV delimiter and the others a comma, and each switch
            ' of server here clears USERISOK, so a new login is needed.
            Assert.Equal(If(L.Contains("/v3/"), ";", ","), P.CSVDELIM)
            Assert.False(P.USERISOK)
        Next
    End Sub

    <Fact>
    Public Sub ChangeUser_LogsInOnTheServer_AndAWrongPasswordIsRefused()
        Using S As New SURVEYSERVER()
            START(S.LINK)
            ' The login dialog gets the user name and the password together as one answer.
            Using D As New DIALOGS(CObj({"tester", "fout"}))
                LANLETEC.G.MAIN_PROJECT.ChangeUser()
                ' The refusal is the second text shown, and the hourglass has to be hidden again
                ' afterwards.
                Assert.StartsWith("gebruikersnaam of paswoord zijn niet correct", D.TEXTS(1))
            End Using
            Assert.False(P.USERISOK)
            Assert.Equal(1, CU.G.LOGINERRORCNT)
            Assert.False(CU.CC.C.ZANDLOPERFRM.Visible)
            Using D As New DIALOGS()
                ' The load-data menu handler is private, so it is called by reflection; without a
                ' login it only shows a message.
                LANLETEC.G.MAIN.GetType().GetMethod("M_PROJECT_LOADDATA_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(LANLETEC.G.MAIN, {Nothing, EventArgs.Empty})
                Assert.Equal({" user/paswoord is nog niet ingesteld"}, D.TEXTS)
            End Using
            Assert.False(CU.CC.C.ZANDLOPERFRM.Visible)
            Using D As New DIALOGS(CObj({"tester", "geheim"}))
                LANLETEC.G.MAIN_PROJECT.ChangeUser()
                Assert.Contains("gebruikersnaam en paswoord is gevalideerd", D.TEXTS)
            End Using
            Assert.True(P.USERISOK)
            Assert.Equal("tester", P.USER)
            Assert.Equal("geheim", CU.G.AES.DECODEB64(P.PASSWORD))
        End Using
        ' A server that cannot read its users answers result null: no session key, no login.
        Dim DATA = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "NOUSERS_" & Path.GetRandomFileName())).FullName
        File.WriteAllText(Path.Combine(DATA, "users.json"), "x")
        Using S As New SURVEYSERVER(3, DATA)
            P.SERVERLINK = S.LINK
            P.USERISOK = False
            Using D As New DIALOGS(CObj({"tester", "geheim"}))
                LANLETEC.G.MAIN_PROJECT.ChangeUser()
                ' The login is tried three times before it gives up.
                Assert.Contains("kan geen verbinding met server maken na 3 pogingen", D.TEXTS)
            End Using
            Assert.False(P.USERISOK)
        End Using
    End Sub

    <Fact>
    Public Sub ChangeUser_DEMO_NeedsTheDemoLink_AndLogsInAsDemouser()
        Using S As New SURVEYSERVER(2)
            START(S.LINK)
            P.USERISOK = False
            ' DEMO on an ordinary link is refused, with a hint about what it needs.
            Using D As New DIALOGS(CObj({"DEMO", ""}))
                LANLETEC.G.MAIN_PROJECT.ChangeUser()
                Assert.StartsWith("Voor DEMO moet u", D.TEXTS(1))
            End Using
            Assert.False(P.USERISOK)
            ' Once the link holds the demo path, the same DEMO login succeeds and the user name
            ' becomes demouser.
            P.SERVERLINK = S.LINK.Replace("/index.php", "//www.survey.example/GHP200/index.php")
            Using D As New DIALOGS(CObj({"DEMO", ""}))
                LANLETEC.G.MAIN_PROJECT.ChangeUser()
            End Using
            Assert.True(P.USERISOK)
            Assert.Equal("demouser", P.USER)
        End Using
    End Sub

    <Fact>
    Public Sub ChangeUser_SwitchNamesSetTheirSetting()
        Dim ROOT = START("")
        Dim ADMIN = Function() P.ADMIN, DEV = Function() P.DEVELOPER, BACKUP = Function() CU.G.U.GetB("BACKUP"), EXP = Function() P.EXPERIMENTAL
        ' Each tuple holds the switch typed as user name, a getter for its setting, and the value
        ' that setting must have afterwards.
        For Each T In {("###ADMINON", ADMIN, True), ("###ADMINOFF", ADMIN, False), ("###DEVELOPERON", DEV, True), ("###DEVELOPEROFF", DEV, False),
                       ("###BACKUPON", BACKUP, True), ("###BACKUPOFF", BACKUP, False), ("###EXPON", EXP, True), ("###EXPOFF", EXP, False)}
            Using D As New DIALOGS(CObj({T.Item1, ""}))
                LANLETEC.G.MAIN_PROJECT.ChangeUser()
            End Using
            ' The switch name serves as the failure message.
            Assert.True(T.Item3 = T.Item2(), T.Item1)
        Next
        Using D As New DIALOGS(CObj({"###LIFEGUIDEON", ""}))
            LANLETEC.G.MAIN_PROJECT.ChangeUser()
        End Using
        ' The LIFEGUIDE switch creates its own survey folder under ENQUETES.
        Assert.True(Directory.Exists(Path.Combine(ROOT, "ENQUETES", "###LIFEGUIDE")))
    End Sub
    <Fact>
    Public Sub SelectProject_ListsTheChosenSurveysAndMergeFolders_AndCreatesTheSurveyFolder()
        Using S As New SURVEYSERVER()
            Dim ROOT = START(S.LINK)
            ' A ###-folder under ENQUETES is offered beside the surveys from the server.
            Directory.CreateDirectory(Path.Combine(ROOT, "ENQUETES", "###MERGE1"))
            ' After the answers j and n, picking the merge folder sets ENQSID to 0 and makes that
            ' folder the current one.
            Using D As New DIALOGS("j", "n", "###MERGE1")
                LANLETEC.G.MAIN_PROJECT.SelectPROJECT()
            End Using
            Assert.Equal("0", P.ENQSID)
            Assert.Equal("###MERGE1", P.CURRENTENQDIR)
            ' The listed entry is name(SID), and picking it fills ENQNAME and ENQSID separately.
            Using D As New DIALOGS("j", "n", "Welzijn voormeting(123456)")
                LANLETEC.G.MAIN_PROJECT.SelectPROJECT()
            End Using
            Assert.Equal("123456", P.ENQSID)
            Assert.Equal("Welzijn voormeting", P.ENQNAME)
            ' After the j and n answers, ENQUETELISTRAW holds 123456 and not 654321.
            Assert.Contains("123456", P.ENQUETELISTRAW)
            Assert.DoesNotContain("654321", P.ENQUETELISTRAW)
            Assert.True(Directory.Exists(Path.Combine(ROOT, "ENQUETES", P.CURRENTENQDIR)), P.CURRENTENQDIR)
            ' The folder name starts with the server host without its dots and ends with the user,
            ' the SID and the survey name, with spaces turned into underscores.
            Assert.StartsWith("127001_", P.CURRENTENQDIR)
            Assert.EndsWith("_tester_123456_Welzijn_voormeting", P.CURRENTENQDIR)
        End Using
    End Sub

    <Fact>
    Public Sub Parse_ReadsEmptyListsAndObjectsNumbersAndTrueFalse_AndMarksAReplyThatBreaksOff()
        START("")
        Using D As New DIALOGS()
            ' A well-formed reply shows no message.
            Dim R = FENVONEX.G.JSON.Parse("{""id"":1,""result"":{""lijst"":[],""object"":{},""min"":-2,""getallen"":[1.5],""ja"":true,""nee"":false},""error"":null}").DIC("result")
            Assert.Empty(D.TEXTS)
            Assert.Equal(CU.JSONobj.IKBENE.AR, R.DIC("lijst").IKBEN)
            Assert.Empty(R.DIC("lijst").AR)
            Assert.Equal(CU.JSONobj.IKBENE.DIC, R.DIC("object").IKBEN)
            Assert.Empty(R.DIC("object").DIC)
            Assert.Equal(-2, R.DIC("min").I)
            ' Numbers and booleans are kept as their text.
            Assert.Equal({"1.5", "true", "false"}, {R.DIC("getallen").AR(0).S, R.DIC("ja").S, R.DIC("nee").S})
            ' A bare x where a value should be makes the parse return FOUTJSON and show exactly
            ' one message.
            Assert.Equal(CU.JSONobj.IKBENE.FOUTJSON, FENVONEX.G.JSON.Parse("{""id"":1,""result"":{""a"":""b"",""c"":x}}").IKBEN)
            Assert.StartsWith("VAL error", Assert.Single(D.TEXTS))
        End Using
    End Sub

    <Fact>
    Public Sub LoadData_WritesGroupsAndShortAndLongResponses_AndShowsTheGroups()
        Using S As New SURVEYSERVER()
            START(S.LINK)
            PROJECT("123456", "Welzijn voormeting")
            Using D As New DIALOGS()
                ' The first item under Selectie loads or reloads the survey database.
                Dim MH As ToolStripMenuItem = LANLETEC.G.MAIN.MainMenuStrip.Items.Cast(Of ToolStripItem).First(Function(I) I.Text = "Selectie")
                MH.DropDownItems(0).PerformClick()   ' Laad/herlaad project database
            End Using
            Dim X As New Xml.XmlDocument
            X.Load(P.GetFULLNAMEinENQ("GROUPS.XML"))
            Assert.Equal({"Identificatie", "Stemming", "Afsluiting"}, X.SelectNodes("/XML/GROEP").Cast(Of Xml.XmlElement).Select(Function(E) E.GetAttribute("NAAM")))
            Assert.Equal({"STEM", "ENERGIE"}, X.SelectNodes("/XML/GROEP[@NAAM='Stemming']/Q").Cast(Of Xml.XmlElement).Select(Function(E) E.GetAttribute("QNAAM")))
            ' The short and long files hold the same 9 rows; row 2, column 5 is the coded answer V
            ' in the short files and the full text in the long ones.
            For Each F In {"RESPONSDATA_short.TXT", "RESPONSDATA_short.csv", "RESPONSDATA_long.TXT", "RESPONSDATA_long.csv"}
                Dim ROWS = FENVONEX.G.U.ConvertDelimitedCSV(P.GetFULLNAMEinENQ(F))
                Assert.Equal(9, ROWS.Count)
                Assert.Equal("KEY", ROWS(1)(4))
                Assert.Equal(If(F.Contains("short"), "V", "Vrouw"), ROWS(2)(5))
            Next
            ' Both flags are set, and the groups grid shows an empty first row and then one row
            ' per group.
            Assert.True(P.RESPONSESLOADED And P.GROEPENLOADED)
            Assert.Equal({"", "Identificatie", "Stemming", "Afsluiting"}, GRID().Rows.Cast(Of DataGridViewRow).Select(Function(R) CStr(R.Cells(0).Value)))
        End Using
    End Sub

    <Fact>
    Public Sub LoadResponses_UserNameWithPW_AndPasswordWithQuoteAndBackslash_LogIn()
        Dim DATA = Path.Combine(Path.GetTempPath(), "SERVERDATA_" & Path.GetRandomFileName())
        My.Computer.FileSystem.CopyDirectory(SURVEYSERVER.DATA, DATA)
        ' The password in users.json holds an escaped quote and backslash, and the same characters
        ' are typed at START.
        File.WriteAllText(Path.Combine(DATA, "users.json"), "{""users"": {""JPWouters"": ""ge\""he\\im""}}")
        Dim F = Path.Combine(DATA, "surveys", "123456.json")
        ' The survey is given to the new user as owner so that user may read it.
        File.WriteAllText(F, File.ReadAllText(F).Replace("""owners"": [""tester""", """owners"": [""JPWouters"""))
        Using S As New SURVEYSERVER(3, DATA)
            START(S.LINK, "JPWouters", "ge""he\im")
            PROJECT("123456", "Welzijn voormeting")
            Using D As New DIALOGS()
                Assert.True(LANLETEC.G.MAIN_PROJECT.MENU_LOADresponses())
                ' No message at all means both the login and the load went through.
                Assert.Empty(D.TEXTS)
            End Using
            Assert.True(File.Exists(P.GetFULLNAMEinENQ("RESPONSDATA_long.TXT")))
        End Using
    End Sub

    <Fact>
    Public Sub LoadGroups_UnknownSurvey_SaysNoData()
        Using S As New SURVEYSERVER()
            START(S.LINK)
            PROJECT("999999", "Onbekend")
            Using D As New DIALOGS()
                ' An unknown SID returns False and writes no GROUPS.XML.
                Assert.False(LANLETEC.G.MAIN_PROJECT.LOADGROEPENifNotLoaded())
                Assert.Equal({" geen data"}, D.TEXTS)
            End Using
            Assert.False(File.Exists(P.GetFULLNAMEinENQ("GROUPS.XML")))
        End Using
    End Sub

    <Fact>
    Public Sub LoadResponses_SurveyOfAnotherUser_SaysNoPermission()
        Using S As New SURVEYSERVER()
            ' This user does not own survey 654321.
            START(S.LINK, "demouser", "<DEMO_PASSWORD>")
            PROJECT("654321", "Welzijn nameting")
            Using D As New DIALOGS()
                Assert.False(LANLETEC.G.MAIN_PROJECT.MENU_LOADresponses())
                Assert.Equal({" geen data : hebt u wel het goede project gekozen?"}, D.TEXTS)
            End Using
            Assert.False(File.Exists(P.GetFULLNAMEinENQ("RESPONSDATA_short.TXT")))
        End Using
    End Sub

    <Fact>
    Public Sub Backup_CreatesTheChosenSurveys_SelectLoadsTheBackup_AndVerderScoresItThere()
        Using S As New SURVEYSERVER()
            Dim ROOT = START(S.LINK)
            PROJECT("654321", "Welzijn nameting")
            Dim LIVE = P.GetFULLNAMEinENQ("")
            ' The tables start in the live folder of 654321, and the test ends by checking that
            ' nothing was written there.
            LANLETEC.G.MAIN.TASK_JS.RDBTOTAL.LOAD(LIVE & "RDBTOTAL.XML", False, "")
            LANLETEC.G.MAIN.TASK_JS.RDBENQ.LOAD(LIVE & "RDBENQ.XML", False, "")
            ' Backups go under BACKUPS and then a folder named by the yyyyMMdd date.
            Dim DATUM = Format(Now, "yyyyMMdd")
            P.USERISOK = False
            ' Without a login the job stops with a message and leaves the date folder without
            ' subfolders.
            Using D As New DIALOGS()
                LANLETEC.G.BACKUP.BACKUPjob()
                Assert.Equal({" user/paswoord is nog niet ingesteld"}, D.TEXTS)
            End Using
            Assert.Empty(Directory.GetDirectories(Path.Combine(ROOT, "BACKUPS", DATUM)))
            P.USERISOK = True
            ' With the answers j and n only 123456 gets a backup folder, and afterwards ENQSID and
            ' the window title point to 654321 again.
            Using D As New DIALOGS("j", "n")
                LANLETEC.G.BACKUP.BACKUPjob()
            End Using
            Assert.Equal("654321", P.ENQSID)
            Assert.StartsWith("Welzijn nameting(654321)", LANLETEC.G.MAIN.Text)
            Dim USERDIR = Directory.GetDirectories(Path.Combine(ROOT, "BACKUPS", DATUM)).Single()
            Dim ENQDIR = Directory.GetDirectories(USERDIR).Single()
            Directory.CreateDirectory(Path.Combine(USERDIR & "2", "ANDERE"))   ' another user's backup folder, USERDIR's name in front
            Assert.EndsWith("_tester_123456_Welzijn_voormeting", ENQDIR)
            ' The backup holds the group and response files and no scoring tables.
            Assert.Equal({"GROUPS.XML", "GROUPS_EXTENDED.XML", "RESPONSDATA_long.TXT", "RESPONSDATA_long.csv", "RESPONSDATA_short.TXT", "RESPONSDATA_short.csv"},
                         Directory.GetFiles(ENQDIR).Select(Function(F) Path.GetFileName(F)).OrderBy(Function(F) F, StringComparer.Ordinal))
            ' Selectjob asks for the date, the user folder and the survey folder in that order;
            ' the extra folder checks that the user folder is matched by its full name.
            Using D As New DIALOGS(DATUM, Path.GetFileName(USERDIR), Path.GetFileName(ENQDIR))
                LANLETEC.G.BACKUP.Selectjob()
            End Using
            Assert.Equal(DATUM, P.BACKUPDATUM)
            Assert.Equal(Path.GetFileName(USERDIR) & "\" & Path.GetFileName(ENQDIR), P.CURRENTENQDIR)
            ' The reloaded backup shows unlabelled questions until a test is chosen.
            Assert.Equal("-", LANLETEC.G.MAIN_PROJECT.LABELS("ENERGIE[SQ004]"))
            Assert.Equal({"", "Identificatie", "Stemming", "Afsluiting"}, GRID().Rows.Cast(Of DataGridViewRow).Select(Function(R) CStr(R.Cells(0).Value)))
            Using D As New DIALOGS("STEMMING", "OK")
                LANLETEC.G.MAIN_PROJECT.GROEPEN_CellClick(2, 1)
            End Using
            Using D As New DIALOGS()
                LANLETEC.G.MAIN_PROJECT.butVERDER()
                ' The scoring runs on the backup: it writes RDBTOTAL.XML into ENQDIR and nothing
                ' into the live folder.
                Assert.DoesNotContain("no SCORING do START/RESET", D.TEXTS)
            End Using
            Assert.Equal(8, LANLETEC.G.MAIN.TASK_JS.RDBTOTAL.ROWS())
            Assert.True(File.Exists(Path.Combine(ENQDIR, "RDBTOTAL.XML")))
            Assert.Empty(Directory.GetFileSystemEntries(LIVE))
        End Using
    End Sub

    <Fact>
    Public Sub GetUserInfo_WritesTheParticipants_AndSaysWhenThereAreNone()
        Using S As New SURVEYSERVER()
            START(S.LINK)
            PROJECT("123456", "Welzijn voormeting")
            Using D As New DIALOGS()
                Assert.True(LANLETEC.G.MAIN_PROJECT.GetUserInfo())
                ' Nine tokens give one header line plus 9 rows, 10 lines in all.
                Assert.Equal({"user info loaded (9 tokens)"}, D.TEXTS)
            End Using
            Dim LINES = File.ReadAllLines(P.GetFULLNAMEinENQ("USERINFO.TXT"))
            Assert.Equal("""token"",""firstname"",""lastname"",""email"",""emailstatus"",""remindercount"",""completed"",""usesleft""", LINES(0))
            Assert.Equal(10, LINES.Length)
            PROJECT("654321", "Welzijn nameting")
            Using D As New DIALOGS()
                LANLETEC.G.MAIN_PROJECT.GetUserInfo()
                ' A survey without a token table shows a message and writes no file.
                Assert.Equal({" Geen Token Table"}, D.TEXTS)
            End Using
            Assert.False(File.Exists(P.GetFULLNAMEinENQ("USERINFO.TXT")))
        End Using
    End Sub
End Class
