Imports LANLETEC
''' <summary>
''' Reports (Rapport menu) through TASK_RAPPORT_Class, in a root of their own with project P1.
''' </summary>
Public Class RAPPORTTests
    ''' <summary>
    ''' A fresh root per test, holding project P1.
    ''' </summary>
    Private ROOT As String = Path.Combine(Path.GetTempPath(), "RAPP" & Guid.NewGuid().ToString("N"))
    Private ENQ As String = Path.Combine(ROOT, "ENQUETES", "P1")
    Private R As TASK_RAPPORT_Class
    Private M As MAIN_Class

    ''' <summary>
    ''' R is the shared G.TASK_RAPP, so the same object serves every test. Only M is new for each
    ''' instance.
    ''' </summary>
    Public Sub New()
        Using D As New DIALOGS()
            M = New MAIN_Class
        End Using
        R = G.TASK_RAPP
        G.MYROOTMAP = ROOT
        CU.G.ROOTDIR = ROOT
        Directory.CreateDirectory(ENQ)
        CU.G.P.CURRENTENQDIR = "P1"
    End Sub

    ''' <summary>
    ''' Reads a non-public property of M, such as a control, as type T.
    ''' </summary>
    Private Function C(Of T)(NAME As String) As T
        Return M.GetType().GetProperty(NAME, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(M)
    End Function

    ' A parameter file as JAVESCRIPTclass.SaveParameters writes it.
    Private Sub PAR(N As Integer, KEY As String, DATA As String)
        ' N is the selection number, so PAR2 belongs to the selection made by M_SELECTIE_GO(2).
        File.WriteAllText(Path.Combine(ENQ, "PAR" & N & ".XML"), $"<?xml version=""1.0""?><!DOCTYPE XML[]><XML UPDATE=""V1""><GENERAL><PAR KEY=""{KEY}"" DATA=""{DATA}"" /></GENERAL><GRAF /></XML>")
    End Sub

    ' Opens a new report with this text and reads its markers.
    Private Sub NEWREPORT(TEXT As String)
        ' "NIEUW" answers the open prompt by starting a new report.
        Using D As New DIALOGS("NIEUW")
            R.menuOPENorClose()
        End Using
        C(Of RichTextBox)("RTF_RAPPORT").Text = TEXT
        R.REFRESHSCHERM()
    End Sub

    Private Function CELL(COL As Integer, Optional ROW As Integer = 0) As String
        ' The columns are marker, project, selection number, key and data, as the check on
        ' KlikProcess shows.
        Return CStr(C(Of DataGridView)("DG1")(COL, ROW).Value)
    End Function

    <Fact>
    Public Sub OpenRapport_NewIsSavedUnderANameReopenedAndNoDropsChanges()
        Dim RTF = C(Of RichTextBox)("RTF_RAPPORT")
        Dim MOPEN = C(Of ToolStripMenuItem)("M_RAPPORT_OPEN")
        ' In order, the answers start a new report, confirm saving it under name A, reopen A,
        ' refuse saving the changed text, and reopen A.
        Using D As New DIALOGS("NIEUW", DialogResult.Yes, "A", "A", DialogResult.No, "A")
            R.menuOPENorClose()
            Assert.Equal(MAIN_Class.MENM.RAPPORT, M.MEN)
            Assert.Equal("Sluit rapport", MOPEN.Text)
            Assert.True(C(Of ToolStripMenuItem)("M_RAPPORT_SHOW").Available)
            RTF.Text = "x {M1} y"
            R.menuOPENorClose()
            Assert.Equal("Open rapport", MOPEN.Text)
            Assert.True(File.Exists(Path.Combine(ENQ, "REP_A.XML")) And File.Exists(Path.Combine(ENQ, "REP_A.rtf")))
            R.menuOPENorClose()
            Assert.Equal("A", M.CurrentReport)
            RTF.Text = "weg"
            R.menuOPENorClose()
            Assert.Equal("", M.CurrentReport)
            R.menuOPENorClose()
            Assert.Equal("x {M1} y", RTF.Text.TrimEnd())
        End Using
    End Sub

    <Fact>
    Public Sub RefreshScherm_ListsTheMarkersOfTheTextAndDropsGoneOnes()
        NEWREPORT("a {M1} b {M2} c")
        Assert.Equal({"M1", "M2"}, {CELL(0), CELL(0, 1)})
        C(Of RichTextBox)("RTF_RAPPORT").Text = "a {M2} {M3}"
        R.REFRESHSCHERM()
        Assert.Equal({"M2", "M3"}, {CELL(0), CELL(0, 1)})
        Assert.Equal(2, C(Of DataGridView)("DG1").RowCount)
        ' ABCDEFGHIJK has 11 characters, and the message shows it without the opening brace.
        C(Of RichTextBox)("RTF_RAPPORT").Text = "{ABCDEFGHIJK}"
        Using D As New DIALOGS()
            R.REFRESHSCHERM()
            Assert.Equal({"ABCDEFGHIJK} is te lang"}, D.TEXTS)
        End Using
    End Sub

    <Fact>
    Public Sub KlikProcess_LinksAMarkerToAParameterOfTheLastSelectionAndRefreshDataReloadsIt()
        ' Makes selection 2 from a one-row table, so that its parameters can be linked.
        CU.G.P.ENQSID = "0"
        File.WriteAllText(Path.Combine(ENQ, "RDBTOTAL.XML"), "<XML><V N1=""A"" /><R N1=""1"" /></XML>")
        Using D As New DIALOGS()
            G.DT.M_SELECTIE_GO(2)
        End Using
        PAR(2, "GEM", "4.5")
        NEWREPORT("{M1}")
        ' KlikProcess fills row 0 from the project option and key GEM. butREFRESHDATA rereads
        ' PAR2, so the edited value 5 shows.
        Using D As New DIALOGS("1 selecteer huidig PROJECT en GO", "GEM")
            R.KlikProcess(0, 1)
        End Using
        Assert.Equal({"M1", "P1", "2", "GEM", "4.5"}, Enumerable.Range(0, 5).Select(Function(I) CELL(I)).ToArray())
        PAR(2, "GEM", "5")
        R.butREFRESHDATA()
        Assert.Equal("5", CELL(4))
        ' Selection 3 has no parameter file. A PAR2 without GEM, and then a deleted PAR2, each
        ' give their own message; Skip(2) passes over the first two box texts.
        Using D As New DIALOGS("P1", "3")
            R.KlikProcess(0, 1)
            PAR(2, "SD", "1")
            R.butREFRESHDATA()
            File.Delete(Path.Combine(ENQ, "PAR2.XML"))
            R.butREFRESHDATA()
            Assert.Equal({" geen parameters gevonden", "parameter GEM bestaat niet meer", ROOT & "\ENQUETES\P1\PAR2.XML not found"}, D.TEXTS.Skip(2).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub ShowRapport_FillsInTheDataAndShowsTheFieldsAgainWhichAreSaved()
        ' A saved report with marker M1 linked to GEM = 4.5.
        File.WriteAllText(Path.Combine(ENQ, "REP_S.XML"), "<XML><PAR MARKER=""M1"" ENQ=""P1"" ENQGONUMMER=""2"" KEY=""GEM"" DATA=""4.5"" S=""T"" /></XML>")
        Dim RTF = C(Of RichTextBox)("RTF_RAPPORT")
        Using D As New DIALOGS("S", DialogResult.Yes, DialogResult.Yes)
            R.menuOPENorClose()
            RTF.Text = "Score {M1}, nog eens {M1} punten."
            ' Each call switches between filled-in values and markers. Every occurrence of M1 is
            ' replaced.
            R.myShowREPORT()
            Assert.Equal("Score 4.5, nog eens 4.5 punten.", RTF.Text.TrimEnd())
            R.myShowREPORT()
            Assert.Equal("Score {M1}, nog eens {M1} punten.", RTF.Text.TrimEnd())
            R.myShowREPORT()
            R.menuOPENorClose()
        End Using
        ' The report was saved while showing values, yet the saved text holds the markers.
        RTF.LoadFile(Path.Combine(ENQ, "REP_S.rtf"))
        Assert.Equal("Score {M1}, nog eens {M1} punten.", RTF.Text.TrimEnd())
    End Sub
End Class
