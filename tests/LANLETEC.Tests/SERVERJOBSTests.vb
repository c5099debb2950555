''' <summary>
''' The jobs that talk to the survey server (Server-instellingen, Projecten, Selectie > load data,
''' Backup, GetUserInfo), run against the stand-in on a free loopback port.
''' </summary>
Public Class SERVERJOBSTests
    Private ReadOnly Property P As CU.PARAMETERClass
        Get
            Return CU.G.P
        End Get
    End Property

    ''' <summary>Main window, a fresh root folder, and USER logged in on LINK (not when LINK is "").</summary>
    Private Function START(LINK As String, Optional USER As String = "tester", Optional PW As String = "geheim") As String
        Using D As New DIALOGS()
            Dim M As New LANLETEC.MAIN_Class
        End Using
        ' The test host's BaseDirectory has no trailing separator, so the start read no SERVERS.json.
        CU.CC.C.SERVERS = CU.CC.C.ReadJSON(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SERVERS.json"))
        Dim ROOT = Path.Combine(Path.GetTempPath(), "SERVERJOBS_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(ROOT, "temp"))
        Directory.CreateDirectory(Path.Combine(ROOT, "ENQUETES"))
        CU.G.ROOTDIR = ROOT
        LANLETEC.G.MYROOTMAP = ROOT
        CU.G.LOGINERRORCNT = 0
        P.SERVERLINK = LINK
        P.CSVDELIM = ";"
        P.USER = USER
        P.PASSWORD = CU.G.AES.ENCODEB64(PW)
        P.USERISOK = LINK <> ""
        Return ROOT
    End Function

    Private Sub PROJECT(SID As String, NAAM As String)
        P.ENQSID = SID
        P.ENQNAME = NAAM
        FENVONEX.G.U.SetandCheckCURRENTENQDIR()
    End Sub

    Private Function GRID() As DataGridView
        Return LANLETEC.G.MAIN.Controls.Find("DG_PROJECT", True)(0)
    End Function

    <Fact>
    Public Sub SelectServer_SetsTheLinkAndTheCsvDelimiterOfItsVersion()
        START("")
        Dim LINKS = CU.CC.C.GetSERVERS().Split("|"c).Skip(1)
        For Each L In {LINKS.First(Function(X) CU.CC.C.GetSERVERVERSION(X) = 3), LINKS.First(Function(X) CU.CC.C.GetSERVERVERSION(X) = 2)}
            P.USERISOK = True
            Using D As New DIALOGS(L)
                LANLETEC.G.MAIN_PROJECT.ChangeServer()
            End Using
            Assert.Equal(L, P.SERVERLINK)
            Assert.Equal(If(L.Contains("/v3/"), ";", ","), P.CSVDELIM)
            Assert.False(P.USERISOK)
        Next
    End Sub

    <Fact>
    Public Sub ChangeUser_LogsInOnTheServer_AndAWrongPasswordIsRefused()
        Using S As New SURVEYSERVER()
            START(S.LINK)
            P.USERISOK = False
            Using D As New DIALOGS(CObj({"tester", "fout"}))
                LANLETEC.G.MAIN_PROJECT.ChangeUser()
                Assert.StartsWith("gebruikersnaam of paswoord zijn niet correct", D.TEXTS(1))
            End Using
            Assert.False(P.USERISOK)
            Assert.Equal(1, CU.G.LOGINERRORCNT)
            Using D As New DIALOGS(CObj({"tester", "geheim"}))
                LANLETEC.G.MAIN_PROJECT.ChangeUser()
                Assert.Contains("gebruikersnaam en paswoord is gevalideerd", D.TEXTS)
            End Using
            Assert.True(P.USERISOK)
            Assert.Equal("tester", P.USER)
            Assert.Equal("geheim", CU.G.AES.DECODEB64(P.PASSWORD))
        End Using
    End Sub

    <Fact>
    Public Sub ChangeUser_DEMO_NeedsTheDemoLink_AndLogsInAsDemouser()
        Using S As New SURVEYSERVER(2)
            START(S.LINK)
            P.USERISOK = False
            Using D As New DIALOGS(CObj({"DEMO", ""}))
                LANLETEC.G.MAIN_PROJECT.ChangeUser()
                Assert.StartsWith("Voor DEMO moet u", D.TEXTS(1))
            End Using
            Assert.False(P.USERISOK)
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
        For Each T In {("###ADMINON", ADMIN, True), ("###ADMINOFF", ADMIN, False), ("###DEVELOPERON", DEV, True), ("###DEVELOPEROFF", DEV, False),
                       ("###BACKUPON", BACKUP, True), ("###BACKUPOFF", BACKUP, False), ("###EXPON", EXP, True), ("###EXPOFF", EXP, False)}
            Using D As New DIALOGS(CObj({T.Item1, ""}))
                LANLETEC.G.MAIN_PROJECT.ChangeUser()
            End Using
            Assert.True(T.Item3 = T.Item2(), T.Item1)
        Next
        Using D As New DIALOGS(CObj({"###LIFEGUIDEON", ""}))
            LANLETEC.G.MAIN_PROJECT.ChangeUser()
        End Using
        Assert.True(Directory.Exists(Path.Combine(ROOT, "ENQUETES", "###LIFEGUIDE")))
    End Sub
End Class
