Imports System.Reflection

''' <summary>
''' The admin form (DEVELOPERClass), the DEVELOPER menu and the install jobs (INSTALL2015_Class), each
''' on files made here in a root of its own, which is also the working folder, so that the fixed
''' c:\, h:\ and X:\ paths of these jobs land in it.
''' </summary>
Public Class DeveloperTests
    Implements IDisposable
    ''' <summary>
    ''' Each test instance gets a root named by a fresh GUID, so runs never share files.
    ''' </summary>
    Private ReadOnly ROOT As String = Path.Combine(Path.GetTempPath(), "DEV_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly ENQ As String = Path.Combine(ROOT, "ENQUETES", "E")
    ''' <summary>
    ''' Install jobs read the program folder, so some tests put files there; Dispose and the Finally
    ''' block remove them.
    ''' </summary>
    Private ReadOnly PROGDIR As String = My.Application.Info.DirectoryPath
    Private ReadOnly OLDDIR As String = Environment.CurrentDirectory
    Private M As LANLETEC.MAIN_Class

    ''' <summary>
    ''' M is created inside DIALOGS so that any box opened during its construction is answered. The
    ''' shared root, temp folder and current project "E" are then pointed at ROOT.
    ''' </summary>
    Public Sub New()
        Using D As New DIALOGS()
            M = New LANLETEC.MAIN_Class
        End Using
        Directory.CreateDirectory(ENQ)
        Directory.CreateDirectory(Path.Combine(ROOT, "temp"))
        CU.G.ROOTDIR = ROOT
        FENVONEX.G.MYTEMP = ROOT & "\temp"
        CU.G.P.CURRENTENQDIR = "E"
        Environment.CurrentDirectory = ROOT
    End Sub

    ''' <summary>
    ''' The working folder is restored before ROOT is deleted, because Windows will not delete a
    ''' folder that is the current directory. The environment variables set by the install tests are
    ''' cleared so they do not leak into other tests.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.CurrentDirectory = OLDDIR
        Environment.SetEnvironmentVariable("USERPROFILE", Nothing)
        Environment.SetEnvironmentVariable("XDG_DESKTOP_DIR", Nothing)
        File.Delete(Path.Combine(PROGDIR, "a@b.txt"))
        Directory.Delete(ROOT, True)
    End Sub

    ''' <summary>
    ''' Calls the private handler NAME_Click with a Nothing sender. GetMethod returns Nothing for an
    ''' unknown name, so a misspelled name fails with a NullReferenceException.
    ''' </summary>
    Private Shared Sub CLICK(O As Object, NAME As String)
        O.GetType().GetMethod(NAME & "_Click", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(O, {Nothing, EventArgs.Empty})
    End Sub

    ''' <summary>
    ''' Reads a non-public instance property such as RTF_RAPPORT or M_JOB.
    ''' </summary>
    Private Shared Function FRIEND_(O As Object, NAME As String) As Object
        Return O.GetType().GetProperty(NAME, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(O)
    End Function

    ''' <summary>Loads a CU_SD table from rows of tab-separated values, the first row the names.</summary>
    Private Function RDB(T As CU.CU_SD, NAME As String, ParamArray ROWS() As String) As CU.CU_SD
        ' The first row becomes a V element and every later row an R element, with attributes N1,
        ' N2… in column order. "Toegangscode<TAB>Q1" gives <V N1="Toegangscode" N2="Q1"/>. Values
        ' are not escaped, so rows must not contain quotes, < or &.
        Dim FN = Path.Combine(ENQ, NAME)
        File.WriteAllText(FN, "<XML>" & String.Concat(ROWS.Select(Function(R, I) If(I = 0, "<V", "<R") &
            String.Concat(R.Split(ControlChars.Tab).Select(Function(X, J) $" N{J + 1}=""{X}""")) & "/>")) & "</XML>")
        T.LOAD(FN)
        Return T
    End Function

    ''' <summary>A survey export: two header lines, then the rows LINE2 and LINE3 (Q1, Q2 after ten fixed columns).</summary>
    Private Sub MINMAX(LINE2 As String, LINE3 As String)
        ' Ten fixed columns come before Q1 and Q2, so the answers sit at indexes 10 and 11 of each
        ' row that TESTROWS returns.
        Dim H = "id	token	submitdate	lastpage	startlanguage	seed	startdate	datestamp	ipaddr	refurl	Q1	Q2"
        File.WriteAllText(Path.Combine(ROOT, "temp", "MINMAX.csv"), $"Vragen{vbLf}{H}{vbLf}1	K1		1	nl	7					{LINE2}{vbLf}2	K2		1	nl	7					{LINE3}{vbLf}")
        ' A file that has only the two header lines.
        File.WriteAllText(Path.Combine(ROOT, "temp", "EMPTY.csv"), $"Vragen{vbLf}{H}")
    End Sub

    Private Function TESTROWS() As String()()
        ' The output starts with the title line, possibly after a byte order mark, then the header
        ' line; both are skipped.
        Dim L = File.ReadAllText(Path.Combine(ROOT, "temp", "TEST.csv")).Split(ControlChars.Lf)
        Assert.Equal("Vragen", L(0).TrimStart(ChrW(&HFEFF)))
        Return L.Skip(2).Select(Function(R) R.Split(ControlChars.Tab)).ToArray()
    End Function

    <Fact>
    Public Sub GenResponses_Writes300RowsWithinTheMinMaxBounds()
        ' Here the third line gives the lower bounds and the fourth the upper bounds, so Q1 must
        ' fall in 1..5 and Q2 in 0..10.
        MINMAX("1	0", "5	10")
        Using D As New DIALOGS()
            CLICK(New LANLETEC.DEVELOPERClass, "butGENRESPONSES")
            Assert.Equal("ok", D.TEXTS.Last())
        End Using
        Dim ROWS = TESTROWS()
        Assert.Equal(300, ROWS.Length)
        ' Rows start at id 20 with token K20 and end at K319, which is 300 respondents. The
        ' Distinct check fails if every row got the same value.
        Assert.Equal({"20", "K20", "", "1", "nl", "7"}, ROWS(0).Take(6))
        Assert.Equal("K319", ROWS(299)(1))
        Assert.All(ROWS, Sub(R) Assert.InRange(CInt(R(10)), 1, 5))
        Assert.All(ROWS, Sub(R) Assert.InRange(CInt(R(11)), 0, 10))
        Assert.True(ROWS.Select(Function(R) R(10)).Distinct().Count() > 1)
    End Sub

    <Fact>
    Public Sub GenDagboeken_Writes14RowsPerRespondentWithinTheBounds()
        ' This job takes the fourth line as the lower bound and the third as the upper bound.
        MINMAX("5	10", "1	0")
        Using D As New DIALOGS()
            CLICK(New LANLETEC.DEVELOPERClass, "butGENDAGEBOEKEN")
        End Using
        Dim ROWS = TESTROWS()
        ' 2800 rows is 14 rows for each of 200 respondents. Ids keep counting across respondents,
        ' so K1 has ids 20 to 33 and K2 starts at 34.
        Assert.Equal(2800, ROWS.Length)
        Assert.Equal({"20", "K1"}, ROWS(0).Take(2))
        Assert.Equal({"33", "K1"}, ROWS(13).Take(2))
        Assert.Equal({"34", "K2"}, ROWS(14).Take(2))
        Assert.All(ROWS, Sub(R) Assert.InRange(CInt(R(10)), 1, 5))
        Assert.All(ROWS, Sub(R) Assert.InRange(CInt(R(11)), 0, 10))
    End Sub

    <Fact>
    Public Sub XmlNaarCsv_And_Pivot_WriteTheTablesTabSeparated()
        ' The decimal comma in "2,5" must come out unchanged in the pivot file.
        RDB(M.TASK_JS.RDBENQ, "RDBENQ.XML", "Toegangscode	Q1", "AAA	1", "BBB	2")
        RDB(M.TASK_JS.RDBTOTAL, "RDBTOTAL.XML", "Toegangscode	SCORE", "AAA	2,5")
        Using D As New DIALOGS()
            Dim F As New LANLETEC.DEVELOPERClass
            CLICK(F, "butXML2CSV")
            CLICK(F, "butXML2CSVPIVOT")
            Assert.Equal("done", D.TEXTS.Last())
        End Using
        Assert.Equal($"Toegangscode	Q1{vbLf}AAA	1{vbLf}BBB	2{vbLf}", File.ReadAllText(Path.Combine(ENQ, "SPSSTEST.csv")))
        Assert.Equal($"Toegangscode	SCORE{vbLf}AAA	2,5{vbLf}", File.ReadAllText(Path.Combine(ENQ, "PIVOT_TEST.txt")))
    End Sub

    <Fact>
    Public Sub VergelijkMetSpss_ChecksEveryRowAndFindsAPlantedDifference()
        ' Three rows times the access code, Q1 and SCORE make the 9 checks in the message. The
        ' export writes 2.50 for 2,5 and 3.001 for 3, and both still match.
        RDB(M.TASK_JS.RDBTOTAL, "RDBTOTAL.XML", "Toegangscode	Q1	SCORE", "AAA	1	2,5", "BBB	2	3", "CCC	3	4.25")
        File.WriteAllText(Path.Combine(ENQ, "SPSSVELDEN.txt"), "Q1;SCORE" & vbCrLf)
        Dim DAT = Path.Combine(ENQ, "SPSSTESTOUT.dat")
        File.WriteAllText(DAT, "id	Toegangscode	Q1	SCORE" & vbCrLf & "1	AAA	1	2.50" & vbCrLf & "2	BBB	2	3.001" & vbCrLf & "3	CCC	3	4.25" & vbCrLf)
        ' The job's fixed c:\temp path resolves under ROOT because ROOT is the working folder.
        Dim LOG = Path.Combine(ROOT, "c:", "temp", "SPSSVERGELIJK.txt")
        Using D As New DIALOGS()
            Dim F As New LANLETEC.DEVELOPERClass
            CLICK(F, "butSPSSVERGELIJK")
            Assert.Equal("ok: 9 zijn gechecked: zie c:\temp\SPSSVERGELIJK.txt", D.TEXTS.Last())
            ' The last log line is the last pair that was compared.
            Assert.Equal("Toegangscode CCC CCC", File.ReadAllLines(LOG).Last())
            File.WriteAllText(DAT, File.ReadAllText(DAT).Replace("CCC	3	4.25", "CCC	3	4.3"))
            CLICK(F, "butSPSSVERGELIJK")
            ' 4.3 against 4.25 is reported as a difference, and the run stops there.
            Assert.Equal("4.3 en 4.25 verschillen", D.TEXTS.Last())
            Assert.Equal("SCORE 4.3 4.25", File.ReadAllLines(LOG).Last())
            ' A field listed in SPSSVELDEN that is missing from the table is reported by name.
            File.WriteAllText(Path.Combine(ENQ, "SPSSVELDEN.txt"), "Q1;GEEN")
            CLICK(F, "butSPSSVERGELIJK")
            Assert.Equal("GEEN niet gevonden", D.TEXTS.Last())
            File.WriteAllText(Path.Combine(ENQ, "SPSSVELDEN.txt"), "Q1;SCORE")
            ' A changed access code is reported with the export value first.
            File.WriteAllText(DAT, File.ReadAllText(DAT).Replace("BBB", "BBX"))
            CLICK(F, "butSPSSVERGELIJK")
            Assert.Equal("BBX en BBB verschillen", D.TEXTS.Last())
            File.WriteAllText(DAT, File.ReadAllText(DAT).Replace("BBX", "BBB").Replace("4.3", "4.25"))
            CLICK(F, "butSPSSVERGELIJK")
            Assert.StartsWith("ok: 9", D.TEXTS.Last())
            ' The access code as the first column of the export.
            File.WriteAllText(DAT, "Toegangscode	Q1	SCORE" & vbCrLf & "AAA	1	2.5" & vbCrLf & "BBB	2	3" & vbCrLf & "CCC	3	4.25" & vbCrLf)
            ' The export also matches when it has no leading id column.
            CLICK(F, "butSPSSVERGELIJK")
            Assert.StartsWith("ok: 9", D.TEXTS.Last())
        End Using
    End Sub

    <Fact>
    Public Sub Return_HidesTheAdminFormAndShowsTheMainWindow()
        Dim F As New LANLETEC.DEVELOPERClass
        F.Show()
        CLICK(F, "butRETURN")
        Assert.False(F.Visible)
        Assert.True(M.Visible)
        M.Hide()
    End Sub

    <Fact>
    Public Sub DeveloperMenu_Test1Help_AndDraaitafelWithNaarRapportOnlyWhenAReportIsOpen()
        M.Show()
        Dim RTF As Control = FRIEND_(M, "RTF_RAPPORT")
        RTF.Visible = False
        ' The answers are used in order: the text typed for TEST1, then OK, the result for the
        ' HELP box, and the button for the first DTEXP.
        Using D As New DIALOGS("CCCCCC", "OK", DialogResult.OK, "Naar Rapport")
            CLICK(M, "M_DEVELOPER_TEST1")
            ' Only the first entry takes the typed text; the other five stay empty.
            Assert.Equal({"CCCCCC", "", "", "", "", ""}, CType(M.GetType().GetField("TESTCOL2", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(M), List(Of String)))
            Assert.True(M.Enabled)
            CLICK(M, "M_DEVELOPER_HELP")
            Assert.StartsWith("VERGELIJK TEST RESULTATEN MET SPSS", D.TEXTS.Last())
            CLICK(M, "M_DEVELOPER_DTEXP")
            Assert.False(RTF.Visible)
            ' Tag 2 is what makes DTEXP offer the Naar Rapport button, which then shows the report
            ' text.
            FRIEND_(M, "M_JOB").Tag = 2
            D.ANSWERS.Enqueue("Naar Rapport")
            CLICK(M, "M_DEVELOPER_DTEXP")
            Assert.True(RTF.Visible)
            D.ANSWERS.Enqueue("Terug")
            CLICK(M, "M_DEVELOPER_DTEXP")
            Assert.True(M.Enabled)
        End Using
        M.Hide()
    End Sub

    <Fact>
    Public Sub DeveloperInstall_StagesTheProgramFolderAndWritesTheSedAndBatch()
        ' Check sees visualstudio.txt in the program folder. GoCreate then stages files under
        ' c:\temp\LANLETECBIN and writes LANLETEC.SED and create.bat. The Finally block removes
        ' the program folder files even when an assert fails.
        Dim I As New LANLETEC.INSTALL2015_Class With {.INSTALLNAME = "LANLETEC"}
        File.WriteAllText(Path.Combine(PROGDIR, "visualstudio.txt"), "")
        Try
            I.Check()
            Assert.True(I.ISVISUALSTUDIO)
            Using D As New DIALOGS()
                I.GoCreate()
                Assert.Equal("CREATE DONE", D.TEXTS.Last())
            End Using
        Finally
            File.Delete(Path.Combine(PROGDIR, "visualstudio.txt"))
            File.Delete(Path.Combine(PROGDIR, "create.bat"))
        End Try
        Dim TEMP = Path.Combine(ROOT, "c:", "temp")
        Dim SED = File.ReadAllLines(Path.Combine(TEMP, "LANLETEC.SED"))
        Assert.Equal("[Version]", SED(0))
        Assert.Contains("TargetName=c:\temp\" & Now.ToString("yyMMdd") & "_LANLETEC.EXE", SED)
        Dim STAGED = Directory.GetFiles(Path.Combine(TEMP, "LANLETECBIN")).Select(Function(F) Path.GetFileName(F)).ToList()
        ' The SED must list each staged file on a %FILE line, one per file.
        Assert.Equal(STAGED.Count, SED.Count(Function(L) L.StartsWith("%FILE")))
        For Each FN In {"LANLETEC.EXE", "ENV_BACKUP.XML", "LANLETEC_MODEL.SED", "ATHENA.TXT", "CREATE.BAT"}
            Assert.Contains(FN, STAGED)
            Assert.Contains(SED, Function(L) L.EndsWith("=""" & FN & """"))
        Next
        ' The marker file itself is left out of the staged files.
        Assert.DoesNotContain("VISUALSTUDIO.TXT", STAGED)
        Assert.Contains(STAGED, Function(F) F.StartsWith("cs@"))
        ' A staged ATHENA.TXT holds "F".
        Assert.Equal("F", File.ReadAllText(Path.Combine(TEMP, "LANLETECBIN", "ATHENA.TXT")).Trim())
        Assert.True(File.Exists(Path.Combine(TEMP, "create.bat")))
    End Sub

    <Fact>
    Public Sub Install_CopiesToTheUserProfileUnpacksDirFileNamesAndMakesEnvXmlAndShortcut()
        File.WriteAllText(Path.Combine(PROGDIR, "a@b.txt"), "AB")
        Environment.SetEnvironmentVariable("USERPROFILE", "X:\HOME")
        Environment.SetEnvironmentVariable("XDG_DESKTOP_DIR", ROOT)
        Using D As New DIALOGS()
            Dim I As New LANLETEC.INSTALL2015_Class With {.INSTALLNAME = "LANLETEC"}
            I.GoInstall()
            Assert.Equal("install OK", D.TEXTS.Last())
        End Using
        Dim DST = Path.Combine(ROOT, "X:", "HOME", "LANLETEC")
        Assert.Equal("AB", File.ReadAllText(Path.Combine(DST, "a", "b.txt")))
        Assert.False(File.Exists(Path.Combine(DST, "a@b.txt")))
        Assert.True(File.Exists(Path.Combine(DST, "LANLETEC.exe")))
        ' ENV.XML is created as a copy of ENV_BACKUP.XML.
        Assert.Equal(File.ReadAllText(Path.Combine(DST, "ENV_BACKUP.XML")), File.ReadAllText(Path.Combine(DST, "ENV.XML")))
        Assert.Contains("TargetPath=X:\HOME\LANLETEC\LANLETEC.exe", File.ReadAllLines(Path.Combine(ROOT, "LANLETEC.LNK")))
    End Sub

    <Fact>
    Public Sub Install_RefusesAUserProfileWithoutDriveLetter()
        ' A profile without a drive letter is refused, and no LANLETEC folder may appear anywhere
        ' under ROOT.
        Environment.SetEnvironmentVariable("USERPROFILE", "/home/tester")
        Using D As New DIALOGS()
            Dim I As New LANLETEC.INSTALL2015_Class With {.INSTALLNAME = "LANLETEC"}
            I.GoInstall()
            Assert.Equal("wrong user profile envirenmont variable: /home/tester   cannot install APPLICATION", D.TEXTS.Last())
        End Using
        Assert.Empty(Directory.GetDirectories(ROOT, "LANLETEC", SearchOption.AllDirectories))
    End Sub

    <Fact>
    Public Sub InstallAthena_InstallsIntoH_LogsAndEndsWithError999_OrStopsWithoutHTemp()
        File.WriteAllText(Path.Combine(PROGDIR, "a@b.txt"), "AB")
        Dim I As New LANLETEC.INSTALL2015_Class With {.INSTALLNAME = "LANLETEC"}
        Using D As New DIALOGS()
            ' Both runs throw. Without h:\temp the first run stops before installing anything;
            ' once h:\temp exists, the second installs, logs, and ends with "done" in the log.
            Assert.ThrowsAny(Of Exception)(Sub() I.GoInstall_ATHENA())
            Assert.Equal(" cannot access h:\temp : create and reinstall", D.TEXTS.Last())
            Assert.False(Directory.Exists(Path.Combine(ROOT, "h:", "LANLETEC")))
            Directory.CreateDirectory(Path.Combine(ROOT, "h:", "temp"))
            Assert.ThrowsAny(Of Exception)(Sub() I.GoInstall_ATHENA())
        End Using
        Dim LOG = File.ReadAllLines(Path.Combine(ROOT, "h:", "temp", "PSPHALOG1.TXT"))
        Assert.EndsWith("done", LOG.Last())
        Assert.Equal("AB", File.ReadAllText(Path.Combine(ROOT, "h:", "LANLETEC", "a", "b.txt")))
        Assert.True(File.Exists(Path.Combine(ROOT, "h:", "LANLETEC", "ENV.XML")))
        Assert.Contains("TargetPath=h:\LANLETEC\LANLETEC.exe", File.ReadAllLines(Path.Combine(ROOT, "h:", "LANLETEC.LNK")))
    End Sub
End Class
