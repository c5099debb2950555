''' <summary>
''' Scoring: choosing a test and norms per group, Verder (RDBENQ and RDBTOTAL), rescoring on reload,
''' long data, EVALUATE_ACTION, and the scoring rules the test scripts use.
''' </summary>
Public Class SCORINGTests
    ' A fresh root with survey 123456 chosen (as SelectPROJECT does) and loaded from the survey-server
    ' stand-in as Selectie > load data does.
    Private Shared Sub LOAD(S As SURVEYSERVER)
        ' The main window is built once and reused by the later tests in the same run, and DIALOGS
        ' around the constructor answers whatever the start-up shows.
        If G.MAIN Is Nothing Then
            Using New DIALOGS()
                Dim M As New MAIN_Class
            End Using
        End If
        ' ROOT runs before the survey settings below because it resets BACKUPDATUM and
        ' CURRENTENQDIR; SetandCheckCURRENTENQDIR then works from the ENQSID and ENQNAME set on
        ' the next lines.
        ROOT()
        G.P.SERVERLINK = S.LINK : G.P.CSVDELIM = ";" : G.P.USER = "tester" : G.P.PASSWORD = G.AES.ENCODEB64("geheim")
        G.P.USERISOK = True : G.P.ENQSID = "123456" : G.P.ENQNAME = "Welzijn voormeting"
        G.U.SetandCheckCURRENTENQDIR()
        ' Both tables are loaded from the survey folder just set, so whatever Verder later saves
        ' goes into this test's own root.
        G.MAIN.TASK_JS.RDBTOTAL.LOAD(G.P.GetFULLNAMEinENQ("RDBTOTAL.XML"), False, "")
        G.MAIN.TASK_JS.RDBENQ.LOAD(G.P.GetFULLNAMEinENQ("RDBENQ.XML"), False, "")
        Using New DIALOGS()
            ' AndAlso stops at the first step that returns False, so the assert fails on the
            ' groups, the responses or STELVRAGENIN, whichever did not succeed.
            Assert.True(G.MAIN_PROJECT.LOADGROEPENifNotLoaded() AndAlso G.MAIN_PROJECT.MENU_LOADresponses() AndAlso G.MAIN_PROJECT.MENU_STELVRAGENIN())
        End Using
    End Sub

    Private Shared Sub ROOT()
        ' A random folder name keeps tests from sharing files; nothing here deletes the folder
        ' afterwards.
        CU.G.ROOTDIR = Path.Combine(Path.GetTempPath(), "SCORTESTS_" & Path.GetRandomFileName())
        Directory.CreateDirectory(Path.Combine(CU.G.ROOTDIR, "temp"))
        ' An empty BACKUPDATUM keeps the survey paths in the live ENQUETES tree rather than under
        ' a backup.
        G.P.BACKUPDATUM = "" : G.P.CURRENTENQDIR = "E1"
        Directory.CreateDirectory(Path.Combine(CU.G.ROOTDIR, "ENQUETES", "E1"))
    End Sub

    ' Group Stemming (grid row 2, GID 11) gets test STEMMING, its fields in the offered order.
    Private Shared Function STEMMING() As Xml.XmlElement
        Using New DIALOGS("STEMMING", "OK")
            ' Row 2, column 1 of the groups grid offers the list of tests; the two dialog answers
            ' pick STEMMING and confirm it.
            G.MAIN_PROJECT.GROEPEN_CellClick(2, 1)
        End Using
        Return G.MAIN_PROJECT.XML_GROUPS_EXTENDED_Root.SelectSingleNode("GROEP[@GID='11']")
    End Function

    ''' <summary>
    ''' Each row is a flat list of name/value pairs, so {"KEY","K1","SCORE","9"} adds one row with
    ''' KEY=K1 and SCORE=9; an odd-length row throws on ROW(I + 1). Passing one empty String() gives
    ''' a table with one row and no fields, which is how the tests give RDBCALC a row to write into.
    ''' </summary>
    Private Shared Function SD(ParamArray ROWS()() As String) As CU.CU_SD
        Dim R As New CU.CU_SD
        R.LOAD("", True, "")
        For Each ROW In ROWS
            R.ADDROW()
            For I = 0 To ROW.Length - 1 Step 2
                R.D(ROW(I), ROW(I + 1))
            Next
        Next
        Return R
    End Function

    <Fact>
    Public Sub Column1_ChoosesATestAndMapsTheSubQuestionsToItsFields_OrNoTest()
        Using S As New SURVEYSERVER()
            LOAD(S)
            Dim X = STEMMING()
            ' Choosing the test fills LABELS, mapping each sub-question to a field of the test in
            ' order; choosing "Geen test" afterwards sets SCRIPT to "---" and the labels back to
            ' "-".
            Assert.StartsWith("STEMMING: stemming en energie", X.GetAttribute("SCRIPTDESCRIPTION"))
            Assert.Equal("STEM_1", G.MAIN_PROJECT.LABELS("STEM[SQ001]"))
            Assert.Equal("ENERGIE_4", G.MAIN_PROJECT.LABELS("ENERGIE[SQ004]"))
            Using New DIALOGS("Geen test")
                G.MAIN_PROJECT.GROEPEN_CellClick(2, 1)
            End Using
            Assert.Equal("---", X.GetAttribute("SCRIPT"))
            Assert.Equal("-", G.MAIN_PROJECT.LABELS("STEM[SQ001]"))
        End Using
    End Sub

    <Fact>
    Public Sub Column2_KeepsTheChosenNormsAndCommentsOutTheOthers()
        Using S As New SURVEYSERVER()
            LOAD(S)
            Dim X = STEMMING()
            ' Yes is for the STEM norms and No for ENERGIE, so only STEM is listed in DECIELEN and
            ' the ENERGIE DEC call stays in the script behind //.
            Using New DIALOGS(DialogResult.Yes, DialogResult.No)
                G.MAIN_PROJECT.GROEPEN_CellClick(2, 2)
            End Using
            Assert.Equal("DECIELEN_STEM;", X.GetAttribute("DECIELEN"))
            Assert.Contains(vbCrLf & "S.DEC(""STEM_DEC""", X.GetAttribute("SCRIPT"))
            Assert.Contains(vbCrLf & "//S.DEC(""ENERGIE_DEC""", X.GetAttribute("SCRIPT"))
        End Using
    End Sub

    <Fact>
    Public Sub Verder_BuildsRDBENQAndWritesTheScoresToRDBTOTAL()
        Using S As New SURVEYSERVER()
            LOAD(S)
            STEMMING()
            Using New DIALOGS()
                G.MAIN_PROJECT.butVERDER()
            End Using
            ' Verder saves the labels, the extended groups, the local scoring and both tables into
            ' the survey folder.
            For Each F In {"LABELS.txt", "GROUPS_EXTENDED.XML", "SCOR_LOCAL.txt", "RDBENQ.XML", "RDBTOTAL.XML"}
                Assert.True(File.Exists(G.P.GetFULLNAMEinENQ(F)), F)
            Next
            Dim T = G.MAIN.TASK_JS.RDBTOTAL
            Assert.Equal(8, T.ROWS())
            ' Worked: STEM 2+3+4+2 = 11 with mean 2.75; ENERGIE (3+2+3+4)/4 = 3, times 10 gives
            ' 30.
            T.SELECTROW(0)    ' K001: STEM 2 3 4 2, ENERGIE 3 2 3 4
            Assert.Equal({"K001", "11", Format(2.75, "0.00"), Format(30, "0.00"), "7", "8"},
                         {T.D("KEY"), T.D("STEM_TOT"), T.D("STEM_GEM"), T.D("ENERGIE_GEM10"), T.D("STEM_DEC"), T.D("ENERGIE_DEC")})
            ' With only two STEM answers the total 7 is still given and classed in decile 3, but
            ' the STEM mean and the unanswered ENERGIE score both come out as 9999.
            T.SELECTROW(7)    ' K008: only STEM 3 4 answered
            Assert.Equal({"7", "9999", "9999", "3"}, {T.D("STEM_TOT"), T.D("STEM_GEM"), T.D("ENERGIE_GEM10"), T.D("STEM_DEC")})
        End Using
    End Sub

    <Fact>
    Public Sub Verder_ReportsAScriptErrorAsAMessage()
        Using S As New SURVEYSERVER()
            LOAD(S)
            ' The script reads a variable the responses do not have, so evaluating it fails.
            STEMMING().SetAttribute("SCRIPT", "S.R(""X"", """" + S.E(""NIETBESTAAND""));")
            Using D As New DIALOGS()
                G.MAIN_PROJECT.butVERDER()
                ' The failure is shown as a message and followed by the notice that no scoring
                ' took place, instead of escaping as an exception.
                Assert.Contains("var: NIETBESTAAND not found", D.TEXTS)
                Assert.Contains("no SCORING do START/RESET", D.TEXTS)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub LoadingDataAgainAfterVerder_RescoresTheNewResponses()
        ' The sample data is copied so that the edit below leaves the shared data folder
        ' untouched.
        Dim DATA = Path.Combine(Path.GetTempPath(), "SCORDATA_" & Path.GetRandomFileName())
        My.Computer.FileSystem.CopyDirectory(SURVEYSERVER.DATA, DATA)
        Using S As New SURVEYSERVER(3, DATA)
            LOAD(S)
            STEMMING()
            Using New DIALOGS()
                G.MAIN_PROJECT.butVERDER()
            End Using
            Dim F = Path.Combine(DATA, "surveys", "123456.json")
            Dim L = File.ReadAllLines(F)
            ' The K001 response is edited in place: STEM[SQ001] goes from 2 to 5 and
            ' ENERGIE[SQ004] from 4 to 1.
            Dim I = Array.FindIndex(L, Function(X) X.Contains("""K001"""))
            L(I) = L(I).Replace("""STEM[SQ001]"": ""2""", """STEM[SQ001]"": ""5""").Replace("""ENERGIE[SQ004]"": ""4""", """ENERGIE[SQ004]"": ""1""")
            File.WriteAllLines(F, L)
            Using D As New DIALOGS()
                Assert.True(G.MAIN_PROJECT.MENU_LOADresponses())
                ' Reloading the responses after a Verder reruns the scoring by itself and reports
                ' it.
                Assert.Contains("SCORING updated", D.TEXTS)
            End Using
            ' A fresh table read from disk shows that the new scores were saved, not only held in
            ' memory.
            Dim T As New CU.CU_SD
            T.LOAD(G.P.GetFULLNAMEinENQ("RDBTOTAL.XML"), False, "")
            T.SELECTROW(0)    ' K001 now: STEM 5 3 4 2, ENERGIE 3 2 3 1
            ' Worked: 5+3+4+2 = 14 with mean 3.5; ENERGIE (3+2+3+1)/4 = 2.25, times 10 gives 22.5;
            ' the total 14 now falls in decile 9.
            Assert.Equal({"14", Format(3.5, "0.00"), Format(22.5, "0.00"), "9"}, {T.D("STEM_TOT"), T.D("STEM_GEM"), T.D("ENERGIE_GEM10"), T.D("STEM_DEC")})
        End Using
    End Sub

    <Fact>
    Public Sub SelectLongData_SavesTheColumnsWhoseLongAnswersGetRDBTakes()
        Using S As New SURVEYSERVER()
            LOAD(S)
            ' The answer picks GESLACHT in the field list and confirms the choice.
            Using New DIALOGS("GESLACHT|OK")
                G.MAIN_PROJECT.ButSelectLongData()
            End Using
            ' The chosen field is saved between | marks with a & in front of it.
            Assert.Contains("|&GESLACHT|", File.ReadAllText(G.P.GetFULLNAMEinENQ("LONGLABELS.TXT")))
            Using New DIALOGS()
                G.MAIN_PROJECT.butVERDER()
            End Using
            Dim E = G.MAIN.TASK_JS.RDBENQ
            E.SELECTROW(0)
            ' After Verder, GESLACHT holds the long answer text, while LEEFTIJD, which was not
            ' chosen, keeps its plain value.
            Assert.Equal({"Vrouw", "34"}, {E.D("GESLACHT"), E.D("LEEFTIJD")})
        End Using
    End Sub

    <Fact>
    Public Sub EVALUATE_ACTION_SavesTheParametersOfTheScriptAndSortsItsOutput()
        ROOT()
        Dim J As New FENVONEX.JAVESCRIPTclass
        ' Scores are written with a decimal comma, as the tables hold them.
        J.RDBTOTAL = SD({"KEY", "K1", "SCORE", "2,25"}, {"KEY", "K2", "SCORE", "9"}, {"KEY", "K3", "SCORE", "2,5"})
        ' NXT_SELECT ALL/ALL lets the loop visit every row, and SORTSTRING sorts the written rows
        ' on SCORE, with D for descending.
        J.VELDEN = {"KEY", "SCORE"} : J.NXT_SELECT = {"ALL", "ALL"} : J.SORTSTRING = "SCORE|D"
        Assert.True(J.EVALUATE_ACTION("var N = 0; S.STRT(""RDBTOTAL""); while (S.NXT()) { N++; S.WA(); } S.SORT(); S.P(""AANTAL"", """" + N);", 7))
        ' The AANTAL value set in the script turns up in PAR7.XML, the number coming from the
        ' second argument of EVALUATE_ACTION.
        Assert.Contains("KEY=""AANTAL"" DATA=""3""", File.ReadAllText(G.P.GetFULLNAMEinENQ("PAR7.XML")))
        ' Output rows 2 to 4 in sorted order give K2 (9), K3 (2,5) and K1 (2,25), with column 1
        ' holding KEY.
        Assert.Equal({"K2", "K3", "K1"}, {2, 3, 4}.Select(Function(I) CStr(J.COLOUT(J.COLOUTSORT(I))(1))))
        ' Now only the row whose SCORE equals 2,5 is visited, so N collects K3 alone, and
        ' LoadParameters reads that value back from PAR7.XML.
        J.NXT_SELECT = {"SCORE", "2,5"}
        Assert.True(J.EVALUATE_ACTION("var N = ''; S.STRT(""RDBTOTAL""); while (S.NXT()) { N += S.T(""KEY""); } S.P(""GEKOZEN"", N);", 7))
        J.LoadParameters(7)
        Assert.Equal("K3", J.PAR_XML("GEKOZEN"))
    End Sub

    <Fact>
    Public Sub DEC_GivesTheClassOfTheFirstUpperBoundReached()
        Dim J As New FENVONEX.JAVESCRIPTclass
        J.RDBCALC = SD(New String() {})
        ' Ten bounds make ten classes. A score equal to a bound gets that bound's class (10 gives
        ' 1, 20 gives 2), 21 moves on to class 3, and 105, above every bound, gets 11.
        Dim CLASSES = {10, 20, 21, 100, 105}.Select(Function(SCORE)
                                                       J.DEC("D", SCORE, 10, 20, 30, 40, 50, 60, 70, 80, 90, 100)
                                                       Return J.RDBCALC.D("D")
                                                   End Function).ToArray()
        Assert.Equal({"1", "2", "3", "10", "11"}, CLASSES)
    End Sub

    <Fact>
    Public Sub SPSS_NeedsTheMinimumNumberOfAnswersElse9999()
        Dim J As New FENVONEX.JAVESCRIPTclass
        J.RDBCALC = SD(New String() {})
        ' C holds text and L is empty, so only A=3 and B=4 count as answers.
        J.RDBCURRENT = SD({"A", "3", "B", "4", "C", "x", "L", ""})
        ' The third argument is the least number of answers needed: two are enough for the mean
        ' 3.5, but three are not, which gives 9999.
        J.SPSS1("S1", "A,B,C", "2") : J.SPSS1("S1MIN", "A,B,C", "3")
        J.SPSS2("S2", "A,B,C", "2", "2") : J.SPSS2("S2MIN", "A,B,C", "3", "2")
        ' SPSS3 is expected to give 4.00 for A and B, and 0.00 rather than 9999 for C and L, where
        ' no answer is a number.
        J.SPSS3("S3", "A,B", "1") : J.SPSS3("S3LEEG", "C,L", "1")
        Assert.Equal({Format(3.5, "0.00"), "9999", Format(7, "0.00"), "9999", Format(4, "0.00"), Format(0, "0.00")},
                     {"S1", "S1MIN", "S2", "S2MIN", "S3", "S3LEEG"}.Select(Function(N) J.RDBCALC.D(N)))
    End Sub

    <Fact>
    Public Sub SPSS_TSK_ReversesItems4_8_12_16AndNeeds13Answers()
        Dim J As New FENVONEX.JAVESCRIPTclass
        J.RDBCALC = SD(New String() {})
        ' TSK_1 to TSK_13 are answered with 1, and TSK_14 to TSK_17 are left empty.
        J.RDBCURRENT = SD(Enumerable.Range(1, 17).SelectMany(Function(I) {"TSK_" & I, If(I <= 13, "1", "")}).ToArray())
        J.SPSS_TSK()    ' 10 plain items of 1 and items 4, 8, 12 reversed to 4: 22 / 13 * 17
        Assert.Equal(Format(22 / 13 * 17, "0.00"), J.RDBCALC.D("TSK_total2"))
        ' Clearing item 13 leaves 12 answers, one short of the 13 needed, so the total becomes
        ' 9999.
        J.RDBCURRENT.D("TSK_13", "")
        J.SPSS_TSK()
        Assert.Equal(Format(9999, "0.00"), J.RDBCALC.D("TSK_total2"))
    End Sub
End Class
