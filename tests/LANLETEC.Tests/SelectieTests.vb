''' <summary>
''' Selectie 1-6 (LANLETEC.DT_Class): each test gets its own root with survey folder DEMO (ENQSID 0, so
''' M_SELECTIE_GO loads RDBTOTAL.XML itself) and a fresh LANLETEC.DT_Class on the shown main window.
''' </summary>
Public Class SelectieTests
    ''' <summary>
    ''' Path of the DEMO survey folder in the current test's root, set by START.
    ''' </summary>
    Private ENQ As String

    Private Sub START(Optional SLOT As Integer = 1)
        Using D As New DIALOGS()
            ' The window is rebuilt only when none exists yet or an earlier test has closed it.
            If LANLETEC.G.MAIN Is Nothing OrElse LANLETEC.G.MAIN.IsDisposed Then Dim M As New LANLETEC.MAIN_Class
        End Using
        Dim ROOT = Path.Combine(Path.GetTempPath(), "SEL" & Guid.NewGuid().ToString("N"))
        ENQ = Path.Combine(ROOT, "ENQUETES", "DEMO")
        Directory.CreateDirectory(Path.Combine(ENQ, "HISTORY"))
        Directory.CreateDirectory(Path.Combine(ROOT, "temp"))
        LANLETEC.G.MYROOTMAP = ROOT : CU.G.ROOTDIR = ROOT
        CU.G.P.ENQNAME = "DEMO" : CU.G.P.ENQSID = "0" : CU.G.P.CURRENTENQDIR = "DEMO"
        Dim R = ""
        ' Each line gives id, GESLACHT, LEEFTIJD, Q1 and Q2; SCHAAL1 is written as Q1+Q2, and row
        ' 6 has no age.
        For Each L In {"1,M,15,2,3", "2,V,24.5,4,1", "3,M,35,1,1", "4,V,45,3,4", "5,M,70,5,5", "6,V,,2,2"}
            Dim A = L.Split(","c)
            R &= $"<R N1=""{A(0)}"" N2=""{A(1)}"" N3=""{A(2)}"" N4=""{A(3)}"" N5=""{A(4)}"" N6=""{CInt(A(3)) + CInt(A(4))}"" />"
        Next
        ' The V element names the columns N1 to N6, and each R element is one response.
        File.WriteAllText(Path.Combine(ENQ, "RDBTOTAL.XML"), "<?xml version=""1.0""?><!DOCTYPE XML[]><XML><V N1=""id"" N2=""GESLACHT"" N3=""LEEFTIJD"" N4=""Q1"" N5=""Q2"" N6=""SCHAAL1"" />" & R & "</XML>")
        ' Q1 and Q2 belong to SCHAAL1, while - marks fields that belong to no scale.
        File.WriteAllLines(Path.Combine(ENQ, "LABELS.txt"), {"Q1=SCHAAL1", "Q2=SCHAAL1", "GESLACHT=-", "LEEFTIJD=-"})
        ' A new DT_Class for each test keeps state from earlier slots from carrying over.
        LANLETEC.G.DT = New LANLETEC.DT_Class
        LANLETEC.G.MAIN.Show()
        ' A fixed size keeps the grid and chart layout the same on every run; the chart test
        ' expects an image half this width.
        LANLETEC.G.MAIN.SetBounds(0, 0, 1900, 1000)
        LANLETEC.G.DT.M_SELECTIE_GO(SLOT)
    End Sub

    ''' <summary>
    ''' Returns the first control of that name anywhere in the main window, cast to T, and throws if
    ''' there is none.
    ''' </summary>
    Private Function C(Of T As Control)(N As String) As T
        Return CType(LANLETEC.G.MAIN.Controls.Find(N, True)(0), T)
    End Function
    ''' <summary>
    ''' Searches depth-first through the menu strip and every drop-down, and returns Nothing when no
    ''' item has the name.
    ''' </summary>
    Private Function MENU(N As String, Optional L As ToolStripItemCollection = Nothing) As ToolStripItem
        For Each I As ToolStripItem In If(L, C(Of MenuStrip)("MenuStrip1").Items)
            Dim F = If(I.Name = N, I, If(TypeOf I Is ToolStripMenuItem, MENU(N, CType(I, ToolStripMenuItem).DropDownItems), Nothing))
            If F IsNot Nothing Then Return F
        Next
        Return Nothing
    End Function
    Private Function BUT(PAN As String, TXT As String) As Button
        ' Returns the first button in the panel whose text matches, and throws if there is none.
        Return C(Of Panel)(PAN).Controls.OfType(Of Button).First(Function(B) B.Text = TXT)
    End Function
    Private Function XML(Optional SLOT As Integer = 1) As Xml.XmlDocument
        ' With XmlResolver set to Nothing, no external resource named by a DOCTYPE is loaded.
        Dim X As New Xml.XmlDocument With {.XmlResolver = Nothing}
        X.Load(Path.Combine(ENQ, "DRAAITABEL" & SLOT & ".XML"))
        Return X
    End Function
    ''' <summary>Header texts, then each filled grid row, cells joined by "|".</summary>
    Private Function GRID() As List(Of String)
        Dim W = C(Of DataGridView)("DT_WORK")
        Dim L As New List(Of String) From {String.Join("|", W.Columns.Cast(Of DataGridViewColumn).Select(Function(K) K.HeaderText))}
        For Each RW As DataGridViewRow In W.Rows
            ' Rows whose first cell is empty, such as the grid's new-row line, are left out.
            If CStr(RW.Cells(0).Value) <> "" Then L.Add(String.Join("|", RW.Cells.Cast(Of DataGridViewCell).Select(Function(K) CStr(K.Value))))
        Next
        Return L
    End Function
    ''' <summary>Clicks a field (or a row-label/column button) and answers the list that follows.</summary>
    Private Function CLICK(B As Button, ParamArray ANSWERS() As Object) As List(Of String)
        Using D As New DIALOGS(ANSWERS)
            B.PerformClick()
            Return D.TEXTS
        End Using
    End Function
    Private Function HEADER(COL As Integer, ParamArray ANSWERS() As Object) As List(Of String)
        Using D As New DIALOGS(ANSWERS)
            ' The grid's protected header handler is called by reflection with row -1, as a left
            ' click on the header of column COL would call it.
            GetType(DataGridView).GetMethod("OnColumnHeaderMouseClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(C(Of DataGridView)("DT_WORK"), {New DataGridViewCellMouseEventArgs(COL, -1, 5, 5, New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))})
            Return D.TEXTS
        End Using
    End Function
    Private Sub TABLE(RIJLABEL As String, ParamArray KOLOMMEN() As String)
        ' All fields get buttons first, so that any field can then be clicked.
        LANLETEC.G.DT.but_DT_VELDEN_SELECT_ALL_Click()
        CLICK(BUT("pan_DT_VELDEN", RIJLABEL), "Dit veld gebruiken als Rijlabel")
        For Each K In KOLOMMEN
            CLICK(BUT("pan_DT_VELDEN", K), "Dit veld toevoegen als Kolom")
        Next
    End Sub

    <Fact>
    Public Sub Selectie_NewSlotStartsEmpty_ListButtonsChooseTheFields_SavedSlotReopens()
        START(2)
        Dim X = XML(2)
        ' A new slot lists every field with a type letter: id as C, SCHAAL1 as S and the rest as
        ' V.
        Assert.Equal("id=C GESLACHT=V LEEFTIJD=V Q1=V Q2=V SCHAAL1=S", String.Join(" ", X.SelectNodes("/XML/VELDEN/V").Cast(Of Xml.XmlElement).Select(Function(V) V.GetAttribute("K") & "=" & V.GetAttribute("T"))))
        Assert.Equal(0, X.SelectSingleNode("/XML/WORK/RIJLABELS").ChildNodes.Count)
        Assert.Empty(C(Of Panel)("pan_DT_VELDEN").Controls)
        ' The scale button shows 5 field buttons and the all button shows 6, and the list choice
        ' is saved as LIJST.
        LANLETEC.G.DT.but_DT_VELDEN_SELECT_SCHAAL_Click()
        Assert.Equal(5, C(Of Panel)("pan_DT_VELDEN").Controls.Count)
        LANLETEC.G.DT.but_DT_VELDEN_SELECT_ALL_Click()
        Assert.Equal(6, C(Of Panel)("pan_DT_VELDEN").Controls.Count)
        Assert.Equal("ALL", XML(2).SelectSingleNode("/XML/VELDEN/@LIJST").Value)
        CLICK(BUT("pan_DT_VELDEN", "GESLACHT"), "Dit veld gebruiken als Rijlabel")
        ' Reopening slot 2 with a new DT_Class restores the buttons and the row label from
        ' DRAAITABEL2.XML.
        LANLETEC.G.DT = New LANLETEC.DT_Class
        LANLETEC.G.DT.M_SELECTIE_GO(2)
        Assert.Equal(6, C(Of Panel)("pan_DT_VELDEN").Controls.Count)
        ' The data rows are ordered by the row label, M before V.
        Assert.Equal({"GESLACHT: data", "M", "M", "M", "V", "V", "V"}, GRID())
    End Sub

    <Fact>
    Public Sub Fields_BecomeRowLabelsOrColumns_ButtonsRemoveAndMoveThem()
        START()
        TABLE("GESLACHT", "Q1")
        ' A field that is already a row label is refused.
        Using D As New DIALOGS("Dit veld gebruiken als Rijlabel")
            BUT("pan_DT_VELDEN", "GESLACHT").PerformClick()
            Assert.Contains("VELD is al aanwezig", D.TEXTS)
        End Using
        ' The No answers the numeric question, so id becomes a text row label.
        CLICK(BUT("pan_DT_VELDEN", "id"), "Dit veld gebruiken als Rijlabel", DialogResult.No)
        ' Rows sort on GESLACHT and then on id, and Q1 follows each row: id 1 has 2, id 3 has 1
        ' and id 5 has 5.
        Assert.Equal({"GESLACHT: data|id|Q1", "M|1|2", "M|3|1", "M|5|5", "V|2|4", "V|4|3", "V|6|2"}, GRID())
        CLICK(BUT("pan_DT_RIJLABELS", "id"), "verplaats naar boven")
        Assert.Equal("id: data|GESLACHT|Q1", GRID()(0))
        Using D As New DIALOGS("verplaats naar boven")
            BUT("pan_DT_RIJLABELS", "id").PerformClick()
            ' Moving the first label up again is refused.
            Assert.Contains("label staat al vooraan", D.TEXTS)
        End Using
        CLICK(BUT("pan_DT_RIJLABELS", "id"), "verplaats naar beneden")
        CLICK(BUT("pan_DT_KOLOMMEN", "Q1"), "verwijder label")
        ' Moving id down puts GESLACHT first again, and removing Q1 leaves only the row labels.
        Assert.Equal("GESLACHT id", String.Join(" ", XML().SelectNodes("//RIJLABEL/@K").Cast(Of Xml.XmlAttribute).Select(Function(A) A.Value)))
        Assert.Equal({"GESLACHT: data|id"}, GRID().Take(1))
    End Sub

    <Fact>
    Public Sub RowLabelHeader_CategoriesAndFilter_GiveOneRowPerSelectedCategory()
        START()
        TABLE("GESLACHT", "Q1", "Q2")
        ' Category mode gives one row per GESLACHT value with a count per column: three M and
        ' three V.
        HEADER(0, "Categorie / data", "Selecteer categorieen")
        Assert.Equal({"GESLACHT: categorieën|Q1:Aantal|Q2:Aantal", "M|3|3", "V|3|3"}, GRID())
        ' Deselecting all and ticking V keeps only V, and the CAT S flags save M as F and V as T.
        HEADER(0, "Selecteer geen", "V", "OK")
        Assert.Equal({"GESLACHT: categorieën|Q1:Aantal|Q2:Aantal", "V|3|3"}, GRID())
        Assert.Equal("F T", String.Join(" ", XML().SelectNodes("//RIJLABEL/CAT/@S").Cast(Of Xml.XmlAttribute).Select(Function(A) A.Value)))
    End Sub

    <Fact>
    Public Sub StatisticHeader_ChoosesTheStatisticOfTheColumn()
        START()
        TABLE("GESLACHT", "Q1")
        HEADER(0, "Categorie / data", "Selecteer categorieen")
        Dim GOT As New List(Of String)
        For Each S In {"Gemiddelde waarde", "Maximum waarde", "Minimum waarde", "Standaard deviatie", "Aantal"}
            HEADER(1, S)
            GOT.AddRange(GRID())
        Next
        ' For M, Q1 is 2, 1, 5: mean 8/3 = 2.67, and sample deviation √((4/9+25/9+49/9)/2) =
        ' √(13/3) = 2.08. For V, Q1 is 4, 3, 2: mean 3, deviation 1.
        Assert.Equal({"GESLACHT: categorieën|Q1:Gemiddelde", "M|2.67", "V|3",
                      "GESLACHT: categorieën|Q1:Maxima", "M|5", "V|4",
                      "GESLACHT: categorieën|Q1:Minima", "M|1", "V|2",
                      "GESLACHT: categorieën|Q1:StDev", "M|2.08", "V|1",
                      "GESLACHT: categorieën|Q1:Aantal", "M|3", "V|3"}, GOT)
        ' The last statistic chosen, Aantal, is saved as TEL.
        Assert.Equal("TEL", XML().SelectSingleNode("//KOLOM/@STAT").Value)
    End Sub

    <Fact>
    Public Sub NumericRowLabel_RangesFromTheDialogAreSavedInNUMCATS()
        START()
        LANLETEC.G.DT.but_DT_VELDEN_SELECT_ALL_Click()
        ' Answering Yes makes LEEFTIJD a numeric row label.
        Assert.Contains("Is LEEFTIJD een getal?", CLICK(BUT("pan_DT_VELDEN", "LEEFTIJD"), "Dit veld gebruiken als Rijlabel", DialogResult.Yes))
        CLICK(BUT("pan_DT_VELDEN", "Q1"), "Dit veld toevoegen als Kolom")
        HEADER(0, "Categorie / data", "Selecteer categorieen")
        ' Before any ranges are set, all six rows fall into one wide category.
        Assert.Equal({"LEEFTIJD: categorieën|Q1:Aantal", "1(-1000-1000)|6"}, GRID())
        HEADER(0, "Leeftijd categorien", "OK")
        ' Worked: the ages 15, 24.5, 35, 45 and 70 fall one each in 11-20 and 20-30, two in 30-65
        ' and one in 65-110, so 0-11 stays empty; the row without an age counts nowhere.
        Assert.Equal({"1(0-11)|Geen items", "2(11-20)|1", "3(20-30)|1", "4(30-65)|2", "5(65-110)|1"}, GRID().Skip(1))
        ' Custom ranges replace the defaults, with 15 and 24.5 up to 25 and the other three above
        ' it, and they are saved per field in NUMCATS.
        HEADER(0, "Pas waarden aan", DialogResult.Yes, "0TOT25;25TOT110", "OK")
        Assert.Equal({"1(0-25)|2", "2(25-110)|3"}, GRID().Skip(1))
        Assert.Equal("0TOT25;25TOT110", FENVONEX.G.U.NUMCATS("LEEFTIJD"))
    End Sub

    <Fact>
    Public Sub NumericRanges_AndKeyCombinations_FollowTheirRules()
        Dim X = FENVONEX.G.XMLPLUS
        Dim L = X.GetNUMCATindexLOAD("0TOT18;18TOT40")
        ' A range includes its upper bound and leaves out its lower one: 18 falls in range 1 and
        ' 18.5 in range 2, while 0 and 41 lie outside both and give -1.
        Assert.Equal({"-1", "1", "2", "-1"}, {0, 18, 18.5, 41}.Select(Function(V) X.GetNUMCATIndex(L, V)))
        Using D As New DIALOGS()
            ' Reversed bounds and a trailing ; each give Nothing and one message.
            Assert.Null(X.GetNUMCATindexLOAD("18TOT0"))
            Assert.Null(X.GetNUMCATindexLOAD("0TOT18;"))
            Assert.Equal({"18TOT0 getal volgorde is verkeerd", "0TOT18; is verkeerd"}, D.TEXTS)
        End Using
        ' Every combination of one word from each list is joined with ;, where a ; inside a word
        ' is written as %C and a % as %%.
        Dim W = X.GetConcatenateWoorden(New List(Of List(Of String)) From {New List(Of String) From {"a;b", "c%"}, New List(Of String) From {"x", "y"}})
        Assert.Equal({"a%Cb;x", "a%Cb;y", "c%%;x", "c%%;y"}, W)
    End Sub

    <Fact>
    Public Sub DT_STAT_ComputesEachModeOverTheRowsOfOneGroup()
        Dim X As New Xml.XmlDocument
        X.LoadXml("<LB1><LB2 K1=""2"" K2=""a"" K3=""7""/><LB2 K1=""4,5"" K2="""" K3=""""/><LB2 K1="""" K2=""b"" K3=""""/></LB1>")
        Dim S = LANLETEC.G.DT_STAT
        ' K1 holds 2, 4,5 and an empty value. TEL counts all three rows, and the other modes use
        ' the two numbers: mean 3.25, sample deviation 1.25·√2 = 1.77.
        Assert.Equal({"3", "3.25", "4.5", "2", "1.77"}, {"TEL", "GEM", "MAX", "MIN", "STD"}.Select(Function(M) S.Stat(M, "K1", X.DocumentElement)))
        ' Letters give NONUM, a single number gives INVALID for the deviation, a missing attribute
        ' gives a mean of 0, and an unknown mode gives ?.
        Assert.Equal({"NONUM", "NONUM", "INVALID", "0", "?"}, {S.Stat("GEM", "K2", X.DocumentElement), S.Stat("STD", "K2", X.DocumentElement), S.Stat("STD", "K3", X.DocumentElement), S.Stat("GEM", "K4", X.DocumentElement), S.Stat("X", "K1", X.DocumentElement)})
        ' A group without any rows gives Geen items.
        Assert.Equal("Geen items", S.Stat("TEL", "K1", X.CreateElement("LB1")))
    End Sub

    <Fact>
    Public Sub RightClick_CopiesSelectedCellsOrTheTableAsTabSeparatedText()
        START()
        Dim W = C(Of DataGridView)("DT_WORK")
        ' The empty table of a new slot copies nothing.
        Using D As New DIALOGS("copy volledige tabel")
            ' A right click asks kies, and the empty table copies an empty text.
            LANLETEC.G.DT.DT_WORK_MouseDown(W, New MouseEventArgs(MouseButtons.Right, 1, 5, 5, 0))
            Assert.Equal({"kies", ""}, D.TEXTS)
        End Using
        TABLE("GESLACHT", "Q1", "Q2")
        HEADER(0, "Categorie / data", "Selecteer categorieen")
        ' The rebuilt table has no cell selected: nothing to copy.
        Using D As New DIALOGS("copy cellen")
            LANLETEC.G.DT.DT_WORK_MouseDown(W, New MouseEventArgs(MouseButtons.Right, 1, 5, 5, 0))
            Assert.Equal({"kies"}, D.TEXTS)
        End Using
        W.ClearSelection()
        ' Two cells in different rows and columns are selected, and the copy comes out as two
        ' tab-separated lines.
        W(1, 0).Selected = True : W(2, 1).Selected = True
        Using D As New DIALOGS("copy cellen")
            LANLETEC.G.DT.DT_WORK_MouseDown(W, New MouseEventArgs(MouseButtons.Right, 1, 5, 5, 0))
            Assert.Equal("3" & vbTab & "3" & vbCrLf & "3" & vbTab & "3", D.TEXTS(1))
        End Using
        Assert.Equal("3" & vbTab & "3" & vbCrLf & "3" & vbTab & "3", Clipboard.GetText())
        ' Rows scrolled out of view are copied too.
        W.Height = W.ColumnHeadersHeight + W.RowTemplate.Height + 4
        Using D As New DIALOGS("copy volledige tabel")
            LANLETEC.G.DT.DT_WORK_MouseDown(W, New MouseEventArgs(MouseButtons.Right, 1, 5, 5, 0))
            Assert.StartsWith("M" & vbTab & "3" & vbTab & "3" & vbCrLf & "V" & vbTab & "3" & vbTab & "3", D.TEXTS(1))
        End Using
    End Sub

    <Fact>
    Public Sub SelectieNaam_IsSavedInTheSlot_AndShownInMenuButtonAndTitle()
        START(3)
        Using D As New DIALOGS("Per geslacht")
            LANLETEC.G.DT.butNAAM()
        End Using
        Using D As New DIALOGS(DialogResult.Cancel)
            ' Cancel on the second name dialog keeps the name saved the first time.
            LANLETEC.G.DT.butNAAM()
        End Using
        Assert.Equal("Per geslacht", XML(3).DocumentElement.GetAttribute("SELECTIENAAM"))
        Assert.Equal("Selectie3: Per geslacht", MENU("M_SELECTIE_GO3").Text)
        ' Reopening the slot shows the name on the button and in the title, after the survey name
        ' and the last update.
        LANLETEC.G.DT.M_SELECTIE_GO(3)
        Assert.Equal("Selectie naam: Per geslacht", C(Of Button)("butNAAM").Text)
        Assert.Equal("DEMO(0)  Laatste Update: NOOIT | Select: Per geslacht", LANLETEC.G.MAIN.Text)
    End Sub

    <Fact>
    Public Sub Charts_ShowOneSeriesPerStatisticColumn_SaveTempPng_AndHideOnClick()
        START()
        TABLE("GESLACHT", "Q1", "Q2")
        HEADER(0, "Categorie / data", "Selecteer categorieen")
        Dim CH = C(Of Control)("CHART_GRAPH")
        ' Two statistic columns give two series.
        LANLETEC.G.DT.butBARCHART()
        Assert.True(CH.Visible)
        ' The saved half-size image has the colours of the first two series only.
        Using B As New Drawing.Bitmap(Path.Combine(CU.G.ROOTDIR, "temp", "t.png"))
            Assert.Equal(LANLETEC.G.MAIN.Width \ 2, B.Width)
            Dim COLS As New HashSet(Of Integer)
            For X = 0 To B.Width - 1 Step 3
                For Y = 0 To B.Height - 1 Step 3
                    COLS.Add(B.GetPixel(X, Y).ToArgb() And &HFFFFFF)
                Next
            Next
            ' Colours are compared without alpha, and the third colour belongs to no series in
            ' this table.
            Assert.Equal({True, True, False}, {&H418CF0, &HFCB441, &HE0400A}.Select(Function(K) COLS.Contains(K)))
        End Using
        LANLETEC.G.DT.butLIJNGRAFIEK()
        Assert.True(CH.Visible)
        ' A click on the chart hides it.
        LANLETEC.G.DT.CHART_GRAPH_Click()
        Assert.False(CH.Visible)
    End Sub

    <Fact>
    Public Sub PrintGrafiek_PrintsTheShownChartOnTheDefaultPrinter()
        START()
        TABLE("GESLACHT", "Q1")
        Using D As New DIALOGS()
            ' Printing with no chart on screen only shows a message.
            MENU("M_RAPPORT_PRINT_GRAF").PerformClick()
            Assert.Equal({"U kunt een grafiek enkel printen als hij aanwezig is op het scherm"}, D.TEXTS)
        End Using
        ' The test expects the default printer to write one new file into the PDF folder under
        ' HOME, and polls for up to 30 seconds.
        Dim PDF = Path.Combine(Environment.GetEnvironmentVariable("HOME"), "PDF")
        Dim BEFORE = If(Directory.Exists(PDF), Directory.GetFiles(PDF).Length, 0)
        LANLETEC.G.DT.butBARCHART()
        MENU("M_RAPPORT_PRINT_GRAF").PerformClick()
        Dim T = Stopwatch.StartNew()
        While (Not Directory.Exists(PDF) OrElse Directory.GetFiles(PDF).Length = BEFORE) And T.Elapsed.TotalSeconds < 30
            Threading.Thread.Sleep(500)
        End While
        Assert.Equal(BEFORE + 1, Directory.GetFiles(PDF).Length)
    End Sub

    <Fact>
    Public Sub HelpItems_ShowTheirTexts()
        START()
        MENU("HELP_SELECTIE").PerformClick()
        ' The help opens as a single RTF window.
        Dim H = Application.OpenForms.OfType(Of LANLETEC.RTF_Class).Single()
        Dim R = H.Controls.Find("MYRTF", True)(0)
        Assert.Contains("Draaitabellen", R.Text)
        ' The text box ends 10 pixels inside the client area, so its edge and scrollbar show.
        Assert.Equal({H.ClientSize.Width - 10, H.ClientSize.Height - 10}, {R.Right, R.Bottom})
        ' The window is hidden so that the next help items can open.
        H.Hide()
        Using D As New DIALOGS()
            MENU("HELP_SELECTIE_GRAFIEKEN").PerformClick()
            MENU("QUICKHELP").PerformClick()
            ' The chart help and the quick help both show as messages.
            Assert.StartsWith("bar/lijn grafieken", D.TEXTS(0))
            Assert.StartsWith("LANLETEC V5.2.6 (6 FEB 20)" & vbCrLf & "Snelle hulp", D.TEXTS(1))
        End Using
    End Sub

    <Fact>
    Public Sub SelectionDialogs_PasswordBoxStartsEmptyOnTheUsedForm_AndAPickMadeBeforeALeftRowClickIsDropped()
        START()
        Dim S As New FENVONEX.SELECTClass
        Using D As New DIALOGS("B", "geheim", "CANCEL")
            ' Go picks from a |-list whose first item is empty.
            Assert.Equal("B", S.Go("|A|B", "kies"))
            Assert.Equal("geheim", S.HInputbox("paswoord"))
            ' The second box starts empty, and CANCEL returns an empty string.
            Assert.Equal("", S.HInputbox("paswoord"))
        End Using
        ' Closing the dialogs leaves the main window enabled.
        Assert.True(LANLETEC.G.MAIN.Enabled)
        Dim L As New Collection, R As New Collection
        For Each T In {"A", "B", "C"} : L.Add(T) : Next
        For Each T In {"X", "Y"} : R.Add(T) : Next
        Using D As New DIALOGS("Y|B|X|OK")
            ' With the answers Y, B, X, OK the result is Nothing, X, -, Y, so B is not kept.
            Assert.Equal({Nothing, "X", "-", "Y"}, S.ReSort(L, R, "", 0))
        End Using
    End Sub

    <Fact>
    Public Sub SelectieAndProjectMenus_PreviousVersion_KeyLabel_TabulaRasa_Afsluiten()
        START()
        ' An empty history file is enough to offer one previous version.
        File.WriteAllText(Path.Combine(ENQ, "HISTORY", "240101120000_RDBTOTAL.XML"), "")
        ' The answers go in turn to the previous version, the merge key, the merge label and the
        ' selection name.
        Using D As New DIALOGS("240101120000", "tok", "lab", "Per geslacht")
            MENU("M_PROJECT_OLDVERSION").PerformClick()
            MENU("M_SELECTIE_KEY").PerformClick()
            MENU("M_SELECTIE_LABEL").PerformClick()
            LANLETEC.G.DT.butNAAM()
        End Using
        Assert.Equal("240101120000", CU.G.P.PREV_RDBTOTAL_DATE)
        Assert.Equal("Selecteer vorige om te vergelijken (240101120000)", MENU("M_PROJECT_OLDVERSION").Text)
        Assert.Equal({"tok", "lab"}, {CU.G.U.GetT("MERGEKEY", True), CU.G.U.GetT("MERGELABEL", True)})
        ' No keeps the files; Yes removes everything but RDBTOTAL.XML and resets the selection
        ' names in the menu.
        Using D As New DIALOGS(DialogResult.No, DialogResult.Yes)
            MENU("M_PROJECTEN_TABULARASA").PerformClick()
            Assert.True(File.Exists(Path.Combine(ENQ, "DRAAITABEL1.XML")))
            MENU("M_PROJECTEN_TABULARASA").PerformClick()
        End Using
        Assert.Equal({"RDBTOTAL.XML"}, Directory.GetFiles(ENQ).Select(Function(F) Path.GetFileName(F)))
        Assert.Equal("Selectie1", MENU("M_SELECTIE_GO1").Text)
        Using D As New DIALOGS()
            ' Opening slots 2 and 1 after the wipe writes no DRAAITABEL file.
            LANLETEC.G.DT.M_SELECTIE_GO(2)
            LANLETEC.G.DT.M_SELECTIE_GO(1)
        End Using
        Assert.Empty(Directory.GetFiles(ENQ, "DRAAITABEL*.XML"))
        ' No on quit keeps the window open, and Yes closes it.
        Using D As New DIALOGS(DialogResult.No, DialogResult.Yes)
            MENU("MH_QUIT").PerformClick()
            Assert.False(LANLETEC.G.MAIN.IsDisposed)
            MENU("MH_QUIT").PerformClick()
            Assert.True(LANLETEC.G.MAIN.IsDisposed)
        End Using
    End Sub
End Class
