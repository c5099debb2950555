' Builds a grouped table from the survey records held in G.MAIN.TASK_JS.RDBTOTAL, and keeps each
' table in its own XML file in the enquiry folder. The file holds the field list with a type per
' field (VELDEN), the chosen row-label and column fields (WORK/RIJLABELS, WORK/KOLOMMEN) and a
' tree (WORK/CTREE) that groups record values under each combination of selected row-label
' categories. Opening a table runs these steps in order: load the file, refresh the categories,
' rebuild CTREE, refill the button panels, fill the DT_WORK grid. Each later step reads the
' XmlElement fields that the earlier steps set. Edits made through the panels and dialogs change
' the XML in place, rerun the later steps and save the whole document again. The filled grid can
' be drawn as a bar or line chart, printed, or copied to the clipboard as tab-separated text.
Imports System.Xml
Imports System.Windows.Forms.DataVisualization.Charting
Imports System.Drawing.Imaging
Imports System.Drawing.Printing

''' <summary>
''' One instance works on one table at a time. Each call uses the elements found by the last
''' LoadDraaitabelData, so no other method may run before a table has been selected.
''' </summary>
Public Class DT_Class


    ''' <summary>
    ''' Number of the table now loaded, or -1 if none is loaded. SelectDT saves the old table only
    ''' when this is not -1 and differs from the new number.
    ''' </summary>
    Private CURRENTNUMMER As Integer = -1
    ''' <summary>
    ''' The one XML document that every element field below belongs to. New elements must be created
    ''' from it before they can be appended.
    ''' </summary>
    Private DRAAITABELsource As New XmlDocument
    ''' <summary>
    ''' The document's root &lt;XML&gt; element. It holds VELDEN and WORK, and it can carry the
    ''' SELECTIENAAM attribute.
    ''' </summary>
    Private DRAAITABELRoot As XmlElement
    ''' <summary>
    ''' Full path of DRAAITABEL&lt;n&gt;.XML. SaveDraaitabelData writes the whole document back to
    ''' this path.
    ''' </summary>
    Private DRAAITABEL_FN As String
    ''' <summary>
    ''' VELDEN element: one V child per database field, with name K and type T ("C", "V" or "S"
    ''' after classification), plus a LIJST attribute that picks which types are listed.
    ''' </summary>
    Private VELDEN As XmlElement
    ''' <summary>
    ''' WORK element under the root. It holds the RIJLABELS, KOLOMMEN and CTREE elements.
    ''' </summary>
    Private WORK As XmlElement
    ''' <summary>
    ''' RIJLABEL children in display order. Each has field name K and CATMODE ("CAT" or "NUM"), and
    ''' holds CAT children with key K and selection flag S.
    ''' </summary>
    Private RIJLABELS As XmlElement
    ''' <summary>
    ''' KOLOM children in display order. Each has field name K and STAT, a statistic code read by
    ''' PutCTREEinTABEL.
    ''' </summary>
    Private KOLOMMEN As XmlElement
    ''' <summary>
    ''' Rebuilt on each refresh. It holds one LB1 per row-label combination, and under each LB1 one
    ''' LB2 per matching record, with that record's column values.
    ''' </summary>
    Private CTREE As XmlElement
    Private RIJLABEL As XmlElement

    Private MYCURRENTENQ As String = ""
    Private CategoriesSeries As New Collection
    Private Categories As SortedList
    Private CategoryIsGetal As Boolean
    Private Loaded As Boolean = False
    ''' <summary>
    ''' Chart kind set by Draw and read in DrawSub. Only "BAR" and "LIJN" set a chart type; any
    ''' other value leaves the series at the chart's default.
    ''' </summary>
    Private MTYPE As String

#Region "INIT"
    ''' <summary>
    ''' Entry point for opening table NUMMER. When ENQSID is zero or below, RDBTOTAL.XML is first
    ''' loaded from the enquiry folder, and if that file is missing the table is not opened. The
    ''' number is stored under LAST_SELECTIE_GO before the table is shown.
    ''' </summary>
    Sub M_SELECTIE_GO(ByVal NUMMER As Integer)
        Dim ENQSID As String = CU.G.P.ENQSID
        If CInt(ENQSID) <= 0 Then
            Dim NF As String = CU.G.P.GetFULLNAMEinENQ("RDBTOTAL.XML")
            If Not My.Computer.FileSystem.FileExists(NF) Then
                MsgBox("RDBTOTAL.XML bestaat nog niet")
                Exit Sub
            End If
            G.MAIN.TASK_JS.RDBTOTAL.LOAD(NF, False, "")
        End If
        CU.G.U.SetT("LAST_SELECTIE_GO", CStr(NUMMER), True)
        SelectDT(NUMMER)
    End Sub
#End Region

#Region "selctie"


    ''' <summary>
    ''' ROW -1 means a header cell was clicked. Calculate lays out the row-label columns first and
    ''' the KOLOMMEN columns after them. So with two row labels, a click on column 1 opens the
    ''' row-label dialog for RIJLABELS child 1, and a click on column 3 changes the statistic of
    ''' KOLOMMEN child 1.
    ''' </summary>
    Sub DT_WORK_ColumnHeaderMouseClick(ByVal ROW As Integer, ByVal COL As Integer)
        Dim RIJLABELSCOUNT As Integer = RIJLABELS.ChildNodes.Count
        If ROW = -1 And COL < RIJLABELSCOUNT Then
            RIJLABEL_CLICK(COL)
        End If
        If ROW = -1 And COL >= RIJLABELSCOUNT Then
            KOLOM_CLICK(COL)
        End If
        ' Column 0 is set back to not sortable after each header click.
        G.MAIN.DT_WORK.Columns(0).SortMode = DataGridViewColumnSortMode.NotSortable


    End Sub

    ''' <summary>
    ''' Only a right click does anything here; DT_WORK_CopyCellen checks the button.
    ''' </summary>
    Sub DT_WORK_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        DT_WORK_CopyCellen(sender, e)
    End Sub

    ''' <summary>
    ''' LIJST="ALL" lists fields of every type;
    ''' LoadorReloadDraaitabelData_VELDEN_inXML_pan_DT_VELDEN adds the type-S fields below the C and
    ''' V fields.
    ''' </summary>
    Sub but_DT_VELDEN_SELECT_ALL_Click()
        VELDEN.SetAttribute("LIJST", "ALL")
        LoadorReloadDraaitabelData_VELDEN_inXML_pan_DT_VELDEN()
    End Sub

    ''' <summary>
    ''' Any LIJST value other than "ALL" lists only the type-C and type-V fields. The reload also
    ''' saves the file.
    ''' </summary>
    Sub but_DT_VELDEN_SELECT_SCHAAL_Click()
        VELDEN.SetAttribute("LIJST", "SCHAAL")
        LoadorReloadDraaitabelData_VELDEN_inXML_pan_DT_VELDEN()
    End Sub

    ''' <summary>
    ''' InputBox gets the current name as its title and an empty default. An empty answer, which is
    ''' also what Cancel returns, leaves the name unchanged.
    ''' </summary>
    Sub butNAAM()
        Dim DTKNAAM As String = ""
        If DRAAITABELRoot.HasAttribute("SELECTIENAAM") Then
            DTKNAAM = DRAAITABELRoot.GetAttribute("SELECTIENAAM")
        End If
        DTKNAAM = InputBox("Geef een naam aan deze selectie", DTKNAAM, "", -1, -1)
        If DTKNAAM = "" Then Exit Sub
        DRAAITABELRoot.SetAttribute("SELECTIENAAM", DTKNAAM)
        SaveDraaitabelData()
        G.MAIN.UpdateSelectie()
    End Sub

    Sub butBARCHART()
        Draw("BAR")
    End Sub

    Sub butLIJNGRAFIEK()
        Draw("LIJN")
    End Sub

    ''' <summary>
    ''' Lays out the screen from the form size, then loads table NUMMER. BH is 90% of the form
    ''' height; StepH and StepW are thousandths of BH and of the form width, used as margins.
    ''' Example for a 1200×800 form: BH=720, the work box is 900 wide and 504 high (70% of BH),
    ''' StepW=1.2, so the grid is 900-12=888 wide.
    ''' </summary>
    Private Sub SelectDT(ByVal NUMMER As Integer)


        G.MAIN.HideAll()
        G.MAIN.pan_DT_VELDEN.Controls.Clear()
        G.MAIN.pan_DT_KOLOMMEN.Controls.Clear()

        ' The table that was open is written to its own file before DRAAITABEL_FN is pointed at
        ' the new number.
        If CURRENTNUMMER <> -1 And CURRENTNUMMER <> NUMMER Then
            SaveDraaitabelData()
        End If
        G.MAIN.DT_WORK.Show()

        Dim BW As Double
        Dim BH As Double
        Dim SHARE As Double = 0.7
        G.MAIN.gb_DT_WORK.Left = 0
        G.MAIN.gb_DT_WORK.Top = 30
        G.MAIN.gb_DT_WORK.Width = Math.Round(G.MAIN.Width / 4 * 3, 0)
        BH = G.MAIN.Height  'hoogte canvasrtc
        BH = BH * 0.9
        Dim StepH As Double = BH / 1000
        BW = G.MAIN.Width
        Dim StepW As Double = BW / 1000
        G.MAIN.gb_DT_WORK.Height = BH * SHARE

        G.MAIN.DT_WORK.Width = Math.Round(G.MAIN.gb_DT_WORK.Width - StepW * 10, 0)
        G.MAIN.DT_WORK.Height = Math.Round(G.MAIN.gb_DT_WORK.Height - StepH * 30, 0)

        G.MAIN.gb_DT_VELDEN.Show()
        G.MAIN.gb_DT_WORK.Show()
        G.MAIN.gb_DT_VELDEN.Left = Math.Round(G.MAIN.gb_DT_WORK.Width + StepW * 5, 0)
        G.MAIN.gb_DT_VELDEN.Height = Math.Round(BH, 0)
        ' The chart buttons sit on the bottom edge of BH, and butNAAM sits one button height above
        ' them. The row-label and column boxes are then sized to end just above these buttons.
        G.MAIN.butBARCHART.Top = Math.Round(BH - G.MAIN.butBARCHART.Height, 0)
        G.MAIN.butLIJNGRAFIEK.Top = Math.Round(BH - G.MAIN.butLIJNGRAFIEK.Height, 0)
        G.MAIN.butNAAM.Top = G.MAIN.butBARCHART.Top - G.MAIN.butBARCHART.Height

        G.MAIN.gb_DT_VELDEN.Top = G.MAIN.gb_DT_WORK.Top
        G.MAIN.gb_DT_VELDEN.Width = Math.Round(G.MAIN.Width - G.MAIN.DT_WORK.Width - StepW * 30, 0)  'breedte_DG1
        G.MAIN.pan_DT_VELDEN.Height = Math.Round(BH * SHARE - G.MAIN.pan_DT_VELDEN.Top, 0)
        G.MAIN.pan_DT_VELDEN.Width = Math.Round(G.MAIN.gb_DT_VELDEN.Width - StepW * 10, 0)

        G.MAIN.gb_DT_RIJLABELS.Top = Math.Round(G.MAIN.pan_DT_VELDEN.Top + G.MAIN.pan_DT_VELDEN.Height + StepH * 5, 0)
        G.MAIN.gb_DT_RIJLABELS.Height = Math.Round(BH - G.MAIN.gb_DT_RIJLABELS.Top - G.MAIN.butBARCHART.Height - G.MAIN.butNAAM.Height - StepH * 5, 0)
        G.MAIN.gb_DT_RIJLABELS.Width = Math.Round(G.MAIN.gb_DT_VELDEN.Width / 2 - StepW * 10, 0)
        G.MAIN.pan_DT_RIJLABELS.Width = Math.Round(G.MAIN.gb_DT_RIJLABELS.Width - StepW * 10, 0)
        G.MAIN.pan_DT_RIJLABELS.Height = Math.Round(G.MAIN.gb_DT_RIJLABELS.Height - StepH * 30, 0)

        G.MAIN.gb_DT_KOLOMMEN.Top = G.MAIN.gb_DT_RIJLABELS.Top
        G.MAIN.gb_DT_KOLOMMEN.Left = Math.Round(G.MAIN.gb_DT_VELDEN.Width / 2, 0)
        G.MAIN.gb_DT_KOLOMMEN.Width = Math.Round(G.MAIN.gb_DT_RIJLABELS.Width - StepW * 5, 0)
        G.MAIN.gb_DT_KOLOMMEN.Height = G.MAIN.gb_DT_RIJLABELS.Height
        G.MAIN.pan_DT_KOLOMMEN.Width = Math.Round(G.MAIN.gb_DT_KOLOMMEN.Width - StepW * 10, 0)
        G.MAIN.pan_DT_KOLOMMEN.Height = Math.Round(G.MAIN.gb_DT_KOLOMMEN.Height - StepH * 30, 0)

        G.MAIN.butNAAM.Width = Math.Round(G.MAIN.gb_DT_VELDEN.Width - StepW * 10, 0)
        G.MAIN.butBARCHART.Width = Math.Round(G.MAIN.gb_DT_VELDEN.Width / 2 - StepW * 10, 0)
        G.MAIN.butLIJNGRAFIEK.Width = G.MAIN.butBARCHART.Width
        G.MAIN.butLIJNGRAFIEK.Left = G.MAIN.butNAAM.Left + G.MAIN.butNAAM.Width - G.MAIN.butLIJNGRAFIEK.Width


        ' Each step reads what the one before built. A failure stops here and leaves the screen as
        ' far as it got; a table whose load stopped is not saved back when the next one opens.
        If Not LoadDraaitabelData(NUMMER) Then CURRENTNUMMER = -1 : Exit Sub
        If Not LoadorReloadDraaitabelData_RIJLABELS() Then Exit Sub
        If Not LoadorReloadDraaitabelLB1andFillCTREE() Then Exit Sub
        LoadorReload_RIJLABELS_KOLOMMEN()
        Calculate()

        ' The button caption is only changed when a name exists; otherwise it keeps the text from
        ' before. CurrentSelect gets "" when there is no name.
        Dim SELECTIENAAM As String = ""
        If DRAAITABELRoot.HasAttribute("SELECTIENAAM") Then
            SELECTIENAAM = DRAAITABELRoot.GetAttribute("SELECTIENAAM")
            G.MAIN.butNAAM.Text = "Selectie naam: " & SELECTIENAAM
        End If
        G.MAIN.CurrentSelect = SELECTIENAAM
        G.MAIN.SelectIsVisible = True
        G.MAIN.UpdateTitel()
        ' Header clicks open the row-label and statistic dialogs (see DT_WORK_ColumnHeaderMouseClick), so the
        ' columns must not sort on click.
        For I As Integer = 0 To G.MAIN.DT_WORK.ColumnCount - 1
            G.MAIN.DT_WORK.Columns(I).SortMode = DataGridViewColumnSortMode.NotSortable
        Next


    End Sub

    ''' <summary>
    ''' For example, NUMBER 3 reads DRAAITABEL3.XML. A missing file gives a document with only an
    ''' empty &lt;XML&gt; root. CURRENTNUMMER is set before the load, so SelectDT can reset it when
    ''' this returns False.
    ''' </summary>
    Private Function LoadDraaitabelData(ByVal NUMBER As Integer) As Boolean
        CURRENTNUMMER = NUMBER
        Dim NEWDT As String
        NEWDT = "<?xml version=""1.0""?><!DOCTYPE XML[]><XML></XML>"
        DRAAITABEL_FN = CU.G.P.GetFULLNAMEinENQ("DRAAITABEL" & NUMBER & ".XML")
        ' With no resolver set, the DOCTYPE and any external references in the file are not
        ' fetched while loading.
        DRAAITABELsource.XmlResolver = Nothing
        If My.Computer.FileSystem.FileExists(DRAAITABEL_FN) Then
            DRAAITABELsource.Load(DRAAITABEL_FN)
            DRAAITABELRoot = DRAAITABELsource.DocumentElement
        Else
            DRAAITABELsource.LoadXml(NEWDT)
            DRAAITABELRoot = DRAAITABELsource.DocumentElement
        End If

        Return LoadorReloadDraaitabelData_VELDEN_inXML_pan_DT_VELDEN()
    End Function

    ''' <summary>
    ''' Writes the whole document, CTREE included, to the current table's file. This is called after
    ''' nearly every change, so the file tracks the screen.
    ''' </summary>
    Private Function SaveDraaitabelData() As Boolean
        DRAAITABELsource.Save(DRAAITABEL_FN)
        Return True
    End Function

    ''' <summary>
    ''' Finds or creates VELDEN, WORK and the three WORK children, and stores them in the fields. It
    ''' then checks or builds the field list and fills the field panel. It returns False when the
    ''' table had to be wiped or LABELS.txt is missing, and SelectDT then stops.
    ''' </summary>
    Private Function LoadorReloadDraaitabelData_VELDEN_inXML_pan_DT_VELDEN() As Boolean

        Dim E As XmlElement
        Dim VNAAM As String
        Dim VTYPE As String
        Dim V_SL As New SortedList
        Dim FND_VELDEN As Boolean = False
        Dim FND_WORK As Boolean = False
        Dim FND_RIJLABELS As Boolean = False
        Dim FND_KOLOMMEN As Boolean = False
        Dim FND_CTREE As Boolean = False
        VELDEN = Nothing
        WORK = Nothing
        RIJLABELS = Nothing
        KOLOMMEN = Nothing


        ' Only direct children of the root are searched. If a name occurs twice, the later element
        ' is the one kept.
        For Each E In DRAAITABELRoot.ChildNodes
            If E.Name = "VELDEN" Then
                FND_VELDEN = True
                VELDEN = E
            End If
            If E.Name = "WORK" Then
                FND_WORK = True
                WORK = E
            End If
        Next
        If Not FND_WORK Then
            WORK = DRAAITABELsource.CreateElement("WORK")
            DRAAITABELRoot.AppendChild(WORK)
        End If

        For Each E In WORK.ChildNodes
            If E.Name = "RIJLABELS" Then
                FND_RIJLABELS = True
                RIJLABELS = E
            End If
            If E.Name = "KOLOMMEN" Then
                FND_KOLOMMEN = True
                KOLOMMEN = E
            End If

            If E.Name = "CTREE" Then
                FND_CTREE = True
                CTREE = E
            End If

        Next
        If Not FND_RIJLABELS Then
            RIJLABELS = DRAAITABELsource.CreateElement("RIJLABELS")
            WORK.AppendChild(RIJLABELS)
        End If
        If Not FND_KOLOMMEN Then
            KOLOMMEN = DRAAITABELsource.CreateElement("KOLOMMEN")
            WORK.AppendChild(KOLOMMEN)
        End If

        If Not FND_CTREE Then
            CTREE = DRAAITABELsource.CreateElement("CTREE")
            WORK.AppendChild(CTREE)
        End If


        ' A new field list gets one V per database field with the temporary type "I". The
        ' LABELS.txt pass below then replaces that type.
        If Not FND_VELDEN Then
            VELDEN = DRAAITABELsource.CreateElement("VELDEN")
            DRAAITABELRoot.AppendChild(VELDEN)
            For Each VNAAM In G.MAIN.TASK_JS.RDBTOTAL.V
                E = DRAAITABELsource.CreateElement("V")
                E.SetAttribute("K", VNAAM)
                E.SetAttribute("T", "I")
                VELDEN.AppendChild(E)
            Next
        Else
            ' A database field that the stored list lacks empties the whole document and saves it,
            ' so the table starts over on its next open. Stored fields that the database no longer
            ' has are not checked here.
            For Each E In VELDEN.ChildNodes
                V_SL(E.GetAttribute("K")) = "T"  'v-aanwezig in de database
            Next
            For Each VNAAM In G.MAIN.TASK_JS.RDBTOTAL.V
                If Not V_SL.ContainsKey(VNAAM) Then
                    MsgBox(" Sommige velden zijn niet meer aanwezig. De draaitabel wordt verwijderd")

                    While DRAAITABELRoot.ChildNodes.Count > 0
                        DRAAITABELRoot.RemoveChild(DRAAITABELRoot.FirstChild)
                    End While
                    SaveDraaitabelData()
                    G.MAIN.DT_WORK.Rows.Clear()
                    Return False
                End If

            Next
        End If
        ' LABELS.txt lines read "left=right", and lines without "=" are skipped. A field whose
        ' name appears as a right side (other than "-") becomes "S". Otherwise a field whose name
        ' appears as a left side becomes "V", and any other field becomes "C". For example, with
        ' the line "Q1=AGE", field AGE becomes S and Q1 becomes V.
        Dim ALLES_CAT As SortedList
        If Not FND_VELDEN Then
            'probeer alles te detecteren als categorie of schaal

            ALLES_CAT = New SortedList
            Dim SL_CAT_LABELS As New SortedList
            Dim CATLABELS As String
            CATLABELS = CU.G.P.GetFULLNAMEinENQ("LABELS.txt")
            If Not My.Computer.FileSystem.FileExists(CATLABELS) Then
                MsgBox(" LABELS.txt niet gevonden")
                Return False
            End If
            Dim TF As IO.StreamReader
            Dim A() As String
            TF = My.Computer.FileSystem.OpenTextFileReader(CATLABELS)
            ALLES_CAT.Clear()
            Do While TF.EndOfStream = False
                VNAAM = TF.ReadLine
                If VNAAM.Contains("=") Then
                    ' A(1) is only the text between the first and second "=", so anything after a
                    ' second "=" is ignored.
                    A = VNAAM.Split("="c)
                    ALLES_CAT(A(0)) = A(1)
                    If A(1) <> "-" Then
                        SL_CAT_LABELS(A(1)) = A(0)
                    End If
                End If
            Loop
            TF.Close()
            For Each E In VELDEN.ChildNodes
                VNAAM = E.GetAttribute("K")
                If SL_CAT_LABELS.ContainsKey(VNAAM) Then
                    E.SetAttribute("T", "S")
                Else
                    If ALLES_CAT.ContainsKey(VNAAM) Then
                        E.SetAttribute("T", "V")
                    Else
                        E.SetAttribute("T", "C")
                    End If
                End If
            Next

        End If

        Dim I As Integer = 0
        G.MAIN.but_DT_VELDEN_SELECT_ALL.BackColor = G.MAIN.butVERDER.BackColor
        G.MAIN.but_DT_VELDEN_SELECT_SCHAAL.BackColor = G.MAIN.butVERDER.BackColor

        ' Until a list is chosen with one of the two select buttons, the field panel stays as
        ' SelectDT cleared it. The file is not saved on this path.
        If Not VELDEN.HasAttribute("LIJST") Then
            G.MAIN.pan_DT_RIJLABELS.Controls.Clear()
            G.MAIN.pan_DT_KOLOMMEN.Controls.Clear()
            'nog geen lijst gekozen
            Return True
        End If
        G.MAIN.pan_DT_VELDEN.Controls.Clear()
        ' Buttons are stacked one G.BUTHEIGHT apart. Each Tag holds its V element so that
        ' VELDEN_click knows which field was clicked.
        For Each E In VELDEN.ChildNodes
            VNAAM = E.GetAttribute("K")
            VTYPE = E.GetAttribute("T")
            If VTYPE = "C" Or VTYPE = "V" Then
                Dim Bv As New Button
                Bv.Height = G.BUTHEIGHT
                Bv.Width = G.MAIN.pan_DT_VELDEN.Width - 30
                Bv.Top = I
                Bv.Tag = E
                I = I + G.BUTHEIGHT
                Bv.Text = VNAAM
                G.MAIN.pan_DT_VELDEN.Controls.Add(Bv)
                AddHandler Bv.Click, AddressOf VELDEN_click
            End If
        Next
        Dim VSELECTIE As String = VELDEN.GetAttribute("LIJST")
        If VSELECTIE = "ALL" Then
            For Each E In VELDEN.ChildNodes
                VNAAM = E.GetAttribute("K")
                VTYPE = E.GetAttribute("T")
                If VTYPE = "S" Then
                    Dim Bv As New Button
                    Bv.Height = G.BUTHEIGHT
                    Bv.Width = G.MAIN.pan_DT_VELDEN.Width - 30
                    Bv.Top = I
                    Bv.Tag = E
                    I = I + G.BUTHEIGHT
                    Bv.Text = VNAAM
                    G.MAIN.pan_DT_VELDEN.Controls.Add(Bv)
                    AddHandler Bv.Click, AddressOf VELDEN_click
                End If
            Next

            G.MAIN.but_DT_VELDEN_SELECT_ALL.BackColor = Color.LightSalmon
        Else
            G.MAIN.but_DT_VELDEN_SELECT_SCHAAL.BackColor = Color.LightSalmon

        End If

        ReloadRIJLABELSofKOLOMMEN(G.MAIN.pan_DT_RIJLABELS, RIJLABELS)
        ReloadRIJLABELSofKOLOMMEN(G.MAIN.pan_DT_KOLOMMEN, KOLOMMEN)
        SaveDraaitabelData()
        Return True
    End Function

    ''' <summary>
    ''' Brings the CAT children of each non-numeric row label in line with the values in the data.
    ''' On the first pass, the first record decides whether the label is numeric. Values that are
    ''' new get a CAT that starts selected, and CATs whose value no longer occurs are removed. A
    ''' label with CATMODE "NUM" keeps its ranges and is not scanned.
    ''' </summary>
    Public Function LoadorReloadDraaitabelData_RIJLABELS() As Boolean
        Dim C As XmlElement
        Dim K As XmlElement
        Dim ROW As Integer
        Dim CATSL As SortedList
        Dim CAT As String
        Dim Ckol As New Collection
        Dim CATMODE As String

        If RIJLABELS.ChildNodes.Count = 0 Then Return True

        For Each K In RIJLABELS.ChildNodes
            If K.HasAttribute("CATMODE") Then
                CATMODE = K.GetAttribute("CATMODE")
            Else
                CATMODE = ""
            End If
            'CATMODE bewaren
            If CATMODE = "NUM" Then
            Else
                ' T is a "seen in the data" mark. It is cleared first so that, after the scan,
                ' only values that still occur carry it.
                For Each C In K.ChildNodes
                    If C.HasAttribute("T") Then
                        C.RemoveAttribute("T")
                    End If
                Next
                ' CATSL is looked up by category value below and yields the existing CAT element
                ' for that value.
                CATSL = FENVONEX.G.XMLPLUS.GetSortedListFromXML(K, "K")
                Dim VN As String = K.GetAttribute("K")
                For ROW = 0 To G.MAIN.TASK_JS.RDBTOTAL.ROWS - 1
                    G.MAIN.TASK_JS.RDBTOTAL.SELECTROW(ROW)
                    CAT = G.MAIN.TASK_JS.RDBTOTAL.D(VN)
                    ' Only the first record is tested, because CATMODE is fixed right after. If
                    ' that value is numeric the user chooses. Yes replaces all CATs with one range
                    ' 1 (KMIN -1000, KMAX 1000) and ends the scan.
                    If CATMODE = "" Then
                        If IsNumeric(CAT) Then

                            If MsgBox("Is " & VN & " een getal?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                                While K.ChildNodes.Count > 0
                                    K.RemoveChild(K.FirstChild)
                                End While
                                K.SetAttribute("NUMCAT", "-1000TOT1000")
                                K.SetAttribute("CATMODE", "NUM")
                                C = DRAAITABELsource.CreateElement("CAT")
                                K.AppendChild(C)
                                C.SetAttribute("K", 1)
                                C.SetAttribute("KMIN", -1000)
                                C.SetAttribute("KMAX", 1000)
                                C.SetAttribute("S", "T")
                                CATMODE = "NUM"
                                Exit For
                            Else
                                CATMODE = "CAT"
                                K.SetAttribute("CATMODE", "CAT")
                            End If
                        Else
                            CATMODE = "CAT"
                            K.SetAttribute("CATMODE", "CAT")
                        End If

                    End If
                    If CATMODE = "CAT" Then

                        ' An existing CAT keeps its S flag, so an earlier selection survives. For
                        ' example, stored A and B with data B and C gives B (S unchanged), a new C
                        ' with S="T", and A removed below.
                        If CATSL.ContainsKey(CAT) Then
                            C = CATSL(CAT)
                            C.SetAttribute("T", "T")
                        Else
                            C = DRAAITABELsource.CreateElement("CAT")
                            K.AppendChild(C)
                            C.SetAttribute("K", CAT)
                            C.SetAttribute("T", "T")
                            C.SetAttribute("S", "T")
                            CATSL.Add(CAT, C)
                        End If
                    Else 'numcat

                    End If
                Next
                ' Removal runs in two passes because nodes cannot be removed from ChildNodes while
                ' it is being enumerated.
                If CATMODE = "CAT" Then
                    Ckol.Clear()
                    For Each C In K.ChildNodes
                        If Not C.HasAttribute("T") Then Ckol.Add(C)
                    Next
                    For Each C In Ckol
                        K.RemoveChild(C)
                    Next
                End If
            End If
        Next


        SaveDraaitabelData()
        Return True
    End Function

    ''' <summary>
    ''' Clears and rebuilds CTREE from the selected categories of each row label and from every
    ''' record. Records whose categories are not all selected get no LB2, so they are left out of
    ''' the table.
    ''' </summary>
    Public Function LoadorReloadDraaitabelLB1andFillCTREE() As Boolean
        Dim CLB2 As New List(Of List(Of String))
        Dim CLB2INF As New List(Of List(Of String))
        Dim WAARDE As String
        Dim KL2 As XmlElement
        Dim KL3 As XmlElement
        Dim K As XmlElement

        CTREE.RemoveAll()
        If RIJLABELS.ChildNodes.Count = 0 Then Return True
        For Each KL2 In RIJLABELS.ChildNodes
            Dim WL As New List(Of String)
            Dim WLINF As New List(Of String)
            Dim ISNUMCAT As Boolean = False
            If KL2.HasAttribute("CATMODE") Then
                WAARDE = KL2.GetAttribute("CATMODE")
                If WAARDE = "NUM" Then ISNUMCAT = True
            End If
            ' Only CATs with S="T" take part. For NUM labels, the display text adds the range, for
            ' example "1(-1000-1000)", while the key stays the index.
            For Each KL3 In KL2.ChildNodes
                WAARDE = KL3.GetAttribute("K")
                Dim S As String = KL3.GetAttribute("S")
                Dim WSEL As String
                If ISNUMCAT Then
                    WSEL = WAARDE & "(" & KL3.GetAttribute("KMIN") & "-" & KL3.GetAttribute("KMAX") & ")"
                Else
                    WSEL = WAARDE
                End If
                If S = "T" Then
                    WL.Add(WAARDE)
                    WLINF.Add(WSEL)

                End If
            Next
            ' CLB2 and CLB2INF are filled in the same order, so the two combination lists are
            ' paired by position when the LB1 elements are made below.
            CLB2.Add(WL)
            CLB2INF.Add(WLINF)
        Next

        Dim WRIJL As List(Of String) = FENVONEX.G.XMLPLUS.GetConcatenateWoorden(CLB2)
        Dim WRIJLINF As List(Of String) = FENVONEX.G.XMLPLUS.GetConcatenateWoorden(CLB2INF)

        Dim LB1 As XmlElement
        Dim WSL As New SortedList


        ' Each combination becomes one LB1, with the key K used for record lookup and the display
        ' text KINF. SortedList.Add throws if two combinations give the same key.
        For I As Integer = 0 To WRIJL.Count - 1
            WAARDE = WRIJL(I)
            LB1 = DRAAITABELsource.CreateElement("LB1")
            CTREE.AppendChild(LB1)
            LB1.SetAttribute("K", WAARDE)
            WSL.Add(WAARDE, LB1)
            WAARDE = WRIJLINF(I)
            LB1.SetAttribute("KINF", WAARDE)
        Next

        'we lopen  over alle categorieen

        Dim RIJLVL As New List(Of String)
        Dim RIJLVLNUMCATINDEX As New List(Of List(Of List(Of Double)))
        Dim NUMCATSL As List(Of List(Of Double))
        Dim IR As Integer
        IR = RIJLABELS.ChildNodes.Count - 1
        For Each KL2 In RIJLABELS.ChildNodes
            WAARDE = KL2.GetAttribute("K")
            RIJLVL.Add(WAARDE)
            If KL2.HasAttribute("CATMODE") Then
                WAARDE = KL2.GetAttribute("CATMODE")
            Else
                WAARDE = ""
            End If

            If WAARDE = "NUM" Then
                Dim NUMCAT As String = KL2.GetAttribute("NUMCAT")
                NUMCATSL = FENVONEX.G.XMLPLUS.GetNUMCATindexLOAD(NUMCAT)
                RIJLVLNUMCATINDEX.Add(NUMCATSL)

            Else
                RIJLVLNUMCATINDEX.Add(Nothing)
            End If
        Next

        ' Each record's key is built from the row-label values in RIJLABELS order, joined by ";".
        ' For example, SEX=M with REGION=North gives "M;North", and it only joins an LB1 when that
        ' exact key exists.
        For ROWE As Integer = 0 To G.MAIN.TASK_JS.RDBTOTAL.ROWS - 1

            G.MAIN.TASK_JS.RDBTOTAL.SELECTROW(ROWE)
            Dim WLBKEY As String
            Dim B As Boolean = True
            WLBKEY = ""
            For IRI As Integer = 0 To IR
                WAARDE = RIJLVL(IRI)
                WAARDE = G.MAIN.TASK_JS.RDBTOTAL.D(WAARDE)


                ' "%" is doubled before ";" becomes "%C", so a value such as "a;b" ("a%Cb") cannot
                ' split the key and cannot be confused with a value that already held "%C" (it
                ' becomes "%%C").
                WAARDE = WAARDE.Replace("%", "%%")
                WAARDE = WAARDE.Replace(";", "%C")

                If Not IsNothing(RIJLVLNUMCATINDEX(IRI)) Then
                    ' As in the statistics and charts, a comma is turned into a dot and Val reads
                    ' it whatever the culture: "2,5" and "2.5" give 2.5, and an empty cell gives 0.
                    WAARDE = WAARDE.Replace(",", ".")
                    Dim DO1 As Double = Val(WAARDE)
                    WAARDE = FENVONEX.G.XMLPLUS.GetNUMCATIndex(RIJLVLNUMCATINDEX(IRI), DO1)
                End If
                If B Then
                    WLBKEY = WAARDE
                Else
                    WLBKEY = WLBKEY + ";" + WAARDE
                End If
                B = False

            Next
            ' LB2 records the record index in I, and the column values in K1, K2, … in KOLOMMEN
            ' order. PutCTREEinTABEL reads them back with the same numbering.
            If WSL.ContainsKey(WLBKEY) Then
                LB1 = WSL(WLBKEY)
                KL2 = DRAAITABELsource.CreateElement("LB2")
                LB1.AppendChild(KL2)

                Dim waarde1 As String
                KL2.SetAttribute("I", ROWE)
                Dim IT As Integer = 0
                For Each KL3 In KOLOMMEN.ChildNodes
                    WAARDE = KL3.GetAttribute("K")
                    waarde1 = G.MAIN.TASK_JS.RDBTOTAL.D(WAARDE)
                    IT += 1

                    KL2.SetAttribute("K" & IT, waarde1)
                Next
            End If
        Next
        Return True

    End Function
    ''' <summary>
    ''' Rebuilds the row-label and column panels from the XML without touching the field panel or
    ''' the data.
    ''' </summary>
    Private Function LoadorReload_RIJLABELS_KOLOMMEN() As Boolean
        G.MAIN.but_DT_VELDEN_SELECT_ALL.BackColor = G.MAIN.butVERDER.BackColor
        G.MAIN.but_DT_VELDEN_SELECT_SCHAAL.BackColor = G.MAIN.butVERDER.BackColor
        G.MAIN.pan_DT_RIJLABELS.Controls.Clear()
        G.MAIN.pan_DT_KOLOMMEN.Controls.Clear()
        ReloadRIJLABELSofKOLOMMEN(G.MAIN.pan_DT_RIJLABELS, RIJLABELS)
        ReloadRIJLABELSofKOLOMMEN(G.MAIN.pan_DT_KOLOMMEN, KOLOMMEN)
        Return True
    End Function


#Region "Labels nametjes"
    'click op veld in de veldenlijst
    Private Sub VELDEN_click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim B As Button = Nothing
        B = sender
        Dim VELD As XmlElement = B.Tag
        Dim SELECT_CD As New FENVONEX.SELECTClass
        ' GOR is tested for the option text. A cancelled choice contains neither option, so
        ' nothing is added, but the table is still saved and recomputed below.
        Dim GOR As String = SELECT_CD.Go(";Dit veld gebruiken als Rijlabel;Dit veld toevoegen als Kolom", "Selecteer (om een kolom te verwijderen klikt u op de kolom onderaan)", False)
        Dim Eb As XmlElement
        ' A field can be used only once as a row label; a duplicate exits before anything is saved
        ' or recomputed.
        If GOR.Contains("Rijlabel") Then
            ' rijlabel toevoegen
            For Each Eb In RIJLABELS.ChildNodes
                Dim StrR As String = Eb.GetAttribute("K")
                Dim StrV As String = VELD.GetAttribute("K")
                If StrR = StrV Then
                    MsgBox("VELD is al aanwezig")
                    Exit Sub
                End If
            Next
            Eb = DRAAITABELsource.CreateElement("RIJLABEL")
            RIJLABELS.AppendChild(Eb)
            Eb.SetAttribute("K", VELD.GetAttribute("K"))
            Eb.SetAttribute("CATEGORIE", "F")
            ReloadRIJLABELSofKOLOMMEN(G.MAIN.pan_DT_RIJLABELS, RIJLABELS)
        End If

        ' A field may be added as a column more than once. Each column starts with STAT "TEL", the
        ' first option in KOLOM_CLICK.
        If GOR.Contains("Kolom") Then
            ' kolom toevoegen
            Eb = DRAAITABELsource.CreateElement("KOLOM")
            KOLOMMEN.AppendChild(Eb)
            Eb.SetAttribute("K", VELD.GetAttribute("K"))
            Eb.SetAttribute("STAT", "TEL")
            ReloadRIJLABELSofKOLOMMEN(G.MAIN.pan_DT_KOLOMMEN, KOLOMMEN)
        End If

        SaveDraaitabelData()
        LoadorReloadDraaitabelData_RIJLABELS()
        LoadorReloadDraaitabelLB1andFillCTREE()
        Calculate()
    End Sub

    'click op veld in de selctie Rijlabels
    Private Sub LABEL_click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim B As Button = Nothing
        B = sender
        Dim SELECT_CD As New FENVONEX.SELECTClass
        Dim LBL As XmlElement = B.Tag
        Dim PARENT As XmlElement = LBL.ParentNode
        Dim NEXTE As XmlElement


        SELECT_CD.Go("|verwijder label|verplaats naar boven|verplaats naar beneden", "wat wilt u doen?", False)
        Select Case SELECT_CD.Go_SelectedIndex
            Case 0
                PARENT.RemoveChild(LBL)

            Case 1
                ' The neighbour is found before LBL is removed and is then used as the anchor for
                ' reinsertion, so LBL moves exactly one place. Row-label order sets both the key
                ' order in CTREE and the order of the grid columns.
                NEXTE = LBL.PreviousSibling
                If IsNothing(NEXTE) Then
                    MsgBox("label staat al vooraan")
                    Exit Sub
                End If
                PARENT.RemoveChild(LBL)
                PARENT.InsertBefore(LBL, NEXTE)
            Case 2
                NEXTE = LBL.NextSibling
                If IsNothing(NEXTE) Then
                    MsgBox("label staat al achteraan")
                    Exit Sub
                End If
                PARENT.RemoveChild(LBL)
                PARENT.InsertAfter(LBL, NEXTE)


        End Select
        ' Any other choice, such as closing the menu, changes nothing but still rebuilds and
        ' recomputes.
        ReloadRIJLABELSofKOLOMMEN(G.MAIN.pan_DT_RIJLABELS, RIJLABELS)
        ReloadRIJLABELSofKOLOMMEN(G.MAIN.pan_DT_KOLOMMEN, KOLOMMEN)
        LoadorReloadDraaitabelData_RIJLABELS()
        LoadorReloadDraaitabelLB1andFillCTREE()
        Calculate()

    End Sub

    ''' <summary>
    ''' Replaces the panel buttons with one per child of LABELS, in XML order. Each button's Tag is
    ''' its element, so LABEL_click can act on it.
    ''' </summary>
    Private Sub ReloadRIJLABELSofKOLOMMEN(ByVal pan As Panel, ByVal LABELS As XmlElement)
        Dim B As Button
        Dim TELLER As Integer = 0
        Dim BTN As Button
        pan.Controls.Clear()
        For Each E As XmlElement In LABELS.ChildNodes
            BTN = New Button
            BTN.Height = G.BUTHEIGHT
            BTN.Width = pan.Width - 30
            BTN.Top = TELLER
            BTN.Left = 20
            BTN.Tag = E
            BTN.Text = E.GetAttribute("K")
            pan.Controls.Add(BTN)
            TELLER += G.BUTHEIGHT
            AddHandler BTN.Click, AddressOf LABEL_click
        Next
    End Sub


    ''' <summary>
    ''' KOL is both the grid column and the RIJLABELS index. The dialog gets the live document and
    ''' elements, so category selections made in it change DRAAITABELsource directly. Bisque marks
    ''' categories with S="T".
    ''' </summary>
    Sub RIJLABEL_CLICK(ByVal KOL As Integer)
        Dim F As New DT_CALC_RIJLAB_SEL_Class
        F.RIJLABELS = RIJLABELS
        F.RIJLABEL = RIJLABELS.ChildNodes(KOL)
        F.DRAAITABELsource = DRAAITABELsource
        Dim CATMODE As String
        If F.RIJLABEL.HasAttribute("CATMODE") Then
            CATMODE = F.RIJLABEL.GetAttribute("CATMODE")
        Else
            CATMODE = ""
        End If
        If CATMODE = "NUM" Then
            F.butGENNUMCAT.Visible = True
            F.butLEEFTIJD.Visible = True
        Else
            F.butGENNUMCAT.Visible = False
            F.butLEEFTIJD.Visible = False
        End If
        Dim CATSTR As String = RIJLABELS.GetAttribute("CATEGORIE")
        If CATSTR = "T" Then
            F.Text = "Categorie geselecteerd"
        Else
            F.Text = "Data geselecteerd"
        End If

        F.txtFILTER.Text = ""
        Dim E As XmlElement
        Dim I As Integer = 0
        Dim Bv As New Button
        ' The default back color of a fresh button is passed on as the unselected color for the
        ' dialog's category buttons.
        F.NOCOLOR = Bv.BackColor
        For Each E In F.RIJLABEL.ChildNodes
            CATSTR = E.GetAttribute("K")
            Bv = New Button
            Bv.Height = G.BUTHEIGHT
            Bv.Width = F.pan.Width - 30
            Bv.Top = I
            Bv.Tag = E
            I = I + G.BUTHEIGHT
            If CATMODE = "NUM" Then
                Bv.Text = E.GetAttribute("K") & "(" & E.GetAttribute("KMIN") & "TOT" & E.GetAttribute("KMAX") & ")"
            Else
                Bv.Text = CATSTR
            End If
            Dim STATUS As String
            STATUS = E.GetAttribute("S")
            If STATUS = "T" Then
                Bv.BackColor = Color.Bisque
            End If

            F.pan.Controls.Add(Bv)
            AddHandler Bv.Click, AddressOf F.CAT_click
        Next
        F.ShowDialog()
        ' CTREE and the grid are only rebuilt for the CATEGORIE and OK results; CANCEL and IDLE
        ' leave the table as it was.
        Select Case F.RSTATUS
            Case DT_CALC_RIJLAB_SEL_Class.RSTATUS_SEL.CANCEL

            Case DT_CALC_RIJLAB_SEL_Class.RSTATUS_SEL.IDLE

            Case DT_CALC_RIJLAB_SEL_Class.RSTATUS_SEL.CATEGORIE, DT_CALC_RIJLAB_SEL_Class.RSTATUS_SEL.OK
                'kolom toevoegen
                LoadorReloadDraaitabelData_RIJLABELS()
                LoadorReloadDraaitabelLB1andFillCTREE()
                Calculate()

        End Select
        F.Dispose()

    End Sub

    ''' <summary>
    ''' Grid column KOL minus the number of row labels gives the KOLOMMEN index. For example, with
    ''' two row labels, column 2 is the first column. The menu options map in order to TEL, GEM,
    ''' MAX, MIN and STD.
    ''' </summary>
    Sub KOLOM_CLICK(ByVal KOL As Integer)
        Dim SELECT_CD As New FENVONEX.SELECTClass
        Dim E As XmlElement = KOLOMMEN.ChildNodes(KOL - RIJLABELS.ChildNodes.Count)
        SELECT_CD.Go("|Aantal|Gemiddelde waarde|Maximum waarde|Minimum waarde|Standaard deviatie", "wat wilt u berekenen?", False)
        Select Case SELECT_CD.Go_SelectedIndex
            Case 0
                E.SetAttribute("STAT", "TEL")
            Case 1
                E.SetAttribute("STAT", "GEM")
            Case 2
                E.SetAttribute("STAT", "MAX")
            Case 3
                E.SetAttribute("STAT", "MIN")
            Case 4
                E.SetAttribute("STAT", "STD")

        End Select
        Calculate()

    End Sub
#End Region


#End Region

    ''' <summary>
    ''' Sizes the grid to one column per row label plus one per column field, each 200 wide, fills
    ''' it from CTREE and saves. EditProgrammatically stops the user from typing into the cells.
    ''' </summary>
    Sub Calculate()
        Dim COLCOUNT As Integer = RIJLABELS.ChildNodes.Count + KOLOMMEN.ChildNodes.Count

        G.MAIN.DT_WORK.EditMode = DataGridViewEditMode.EditProgrammatically
        G.MAIN.DT_WORK.Rows.Clear()
        G.MAIN.DT_WORK.ColumnHeadersVisible = True
        G.MAIN.DT_WORK.ColumnCount = COLCOUNT
        For C1 As Integer = 0 To COLCOUNT - 1
            G.MAIN.DT_WORK.Columns(C1).Width = 200
        Next
        PutCTREEinTABEL()


        SaveDraaitabelData()


    End Sub

    ''' <summary>
    ''' Fills DT_WORK from CTREE in one of two modes. With CATEGORIE="T" on RIJLABELS there is one
    ''' row per LB1, with a statistic per column; otherwise there is one row per LB2 with the raw
    ''' values. With no row labels the grid is left empty.
    ''' </summary>
    Sub PutCTREEinTABEL()
        Dim R As Integer
        Dim X As Integer
        Dim KolomNummer As Integer
        Dim WKOLNAAM As String
        Dim LB1 As XmlElement
        Dim LB2 As XmlElement
        Dim L As XmlElement
        Dim K As XmlElement
        Dim B As Boolean
        Dim KolCount, RijLabelCount As Integer
        Dim KolStat As New Collection

        KolCount = KOLOMMEN.ChildNodes.Count
        RijLabelCount = RIJLABELS.ChildNodes.Count
        If RIJLABELS.ChildNodes.Count = 0 Then Exit Sub
        WKOLNAAM = RIJLABELS.GetAttribute("CATEGORIE")
        If WKOLNAAM = "T" Then
            B = True
        Else
            B = False
        End If

        ' KolStat is a VB Collection, which is 1-based, hence the "+ 1" wherever it is read
        ' below.
        For KolomNummer = 1 To KolCount
            LB2 = KOLOMMEN.ChildNodes(KolomNummer - 1)
            KolStat.Add(LB2.GetAttribute("STAT"))
        Next
        ' Counts the rows needed. For example, three LB1 holding 2, 0 and 4 records give 3 rows in
        ' summary mode and 6 in raw mode; an empty LB1 still gets a row in summary mode. One more
        ' row is added on top of that count.
        X = 0
        For Each LB1 In CTREE.ChildNodes
            If B Then
                X = X + 1
            Else
                X = X + LB1.ChildNodes.Count
            End If
        Next
        R = 0
        Dim Stile As New DataGridViewCellStyle

        G.MAIN.DT_WORK.RowCount = X + 1
        For Each L In RIJLABELS.ChildNodes
            WKOLNAAM = L.GetAttribute("K")
            ' Only the first row-label header says which mode is shown.
            If R = 0 Then
                If B Then
                    WKOLNAAM = WKOLNAAM + ": categorieën"
                Else
                    WKOLNAAM = WKOLNAAM + ": data"
                End If
            End If
            G.MAIN.DT_WORK.Columns(R).HeaderCell.Value = WKOLNAAM
            Stile.BackColor = G.COL_RIJLABELS
            G.MAIN.DT_WORK.Columns(R).HeaderCell.Style = Stile

            R = R + 1
        Next
        G.MAIN.DT_WORK.EnableHeadersVisualStyles = False
        ' R starts at -1 so the first increment writes to grid row 0.
        R = -1
        For KolomNummer = 0 To KolCount - 1
            LB2 = KOLOMMEN.ChildNodes(KolomNummer)
            If B Then

                ' KolStat is 1-based, so column index KolomNummer reads item KolomNummer+1.
                G.MAIN.DT_WORK.Columns(KolomNummer + RijLabelCount).HeaderCell.Value = LB2.GetAttribute("K") & ":" & G.DT_STAT.Label(KolStat(KolomNummer + 1))
            Else
                G.MAIN.DT_WORK.Columns(KolomNummer + RijLabelCount).HeaderCell.Value = LB2.GetAttribute("K")
            End If
            G.MAIN.DT_WORK.Columns(KolomNummer + RijLabelCount).HeaderCell.Style.BackColor = G.COL_KOLOMMEN

        Next

        For Each LB1 In CTREE.ChildNodes
            WKOLNAAM = LB1.GetAttribute("KINF")
            Dim WAARDEN() As String

            ' KINF parts fill the row-label columns in order, one part per row label.
            WAARDEN = WKOLNAAM.Split(";"c)

            If B Then
                R = R + 1
                'rijlabels weergeven
                For CX As Integer = 0 To WAARDEN.Count - 1
                    G.MAIN.DT_WORK.Item(CX, R).Value = WAARDEN(CX)
                Next
                For KolomNummer = 0 To KolCount - 1
                    ' Column KolomNummer is computed over attribute K<KolomNummer+1> of the LB2
                    ' elements under this LB1, matching the numbering in
                    ' LoadorReloadDraaitabelLB1andFillCTREE.
                    G.MAIN.DT_WORK.Item(KolomNummer + RijLabelCount, R).Value = G.DT_STAT.Stat(KolStat(KolomNummer + 1), "K" & KolomNummer + 1, LB1)
                Next

            Else
                For Each LB2 In LB1.ChildNodes
                    R = R + 1
                    'rijlabels weergeven
                    For CX As Integer = 0 To WAARDEN.Count - 1
                        G.MAIN.DT_WORK.Item(CX, R).Value = WAARDEN(CX)
                    Next

                    X = 0
                    For KolomNummer = 0 To KolCount - 1
                        X = X + 1
                        WKOLNAAM = LB2.GetAttribute("K" & X)
                        G.MAIN.DT_WORK.Item(KolomNummer + RijLabelCount, R).Value = WKOLNAAM
                    Next
                Next
            End If
        Next
        ' Clears the selection of the top-left cell.
        G.MAIN.DT_WORK.Item(0, 0).Selected = False


    End Sub


    ''' <summary>
    ''' Prints the chart on one landscape page. PaperSize is in hundredths of an inch, so 826×1169
    ''' is A4.
    ''' </summary>
    Sub M_RAPPORT_PRINT_GRAF_Click()

        If G.MAIN.CHART_GRAPH.Visible = False Then
            MsgBox("U kunt een grafiek enkel printen als hij aanwezig is op het scherm")
            Exit Sub
        End If

        Dim pd As New PrintDocument

        'Declare PrintPage event handler.
        AddHandler pd.PrintPage, AddressOf pd_PrintPage
        'The PrintPage method will raise the PrintPage event.
        Dim prfont As New Font("Arial", 12)
        G.MAIN.CHART_GRAPH.Font = prfont

        pd.DefaultPageSettings.Landscape = True
        pd.DefaultPageSettings.PaperSize = New PaperSize("a4", 826, 1169)

        pd.Print()
    End Sub


    ''' <summary>
    ''' Paints the chart into a 1000×700 area at the page's top left, in the page's default units.
    ''' HasMorePages stays False, so one page is printed.
    ''' </summary>
    Private Sub pd_PrintPage(ByVal sender As Object, ByVal ev As PrintPageEventArgs)
        Dim prfont As New Font("Arial", 12)
        Dim rec As New Rectangle(10, 10, 1000, 700)
        G.MAIN.CHART_GRAPH.Printing.PrintPaint(ev.Graphics, rec)
        prfont.Dispose()

    End Sub
    ''' <summary>
    ''' vol=True fills the form width less 40 and the height below butVERDER less 100. False uses
    ''' half the form's width and height. Setting VERDERTASK to "GRAPH" ties butVERDER to the chart.
    ''' </summary>
    Private Sub ReloadControl(ByVal vol As Boolean)
        G.MAIN.CHART_GRAPH.Left = G.MAIN.butVERDER.Left
        G.MAIN.CHART_GRAPH.Top = G.MAIN.butVERDER.Top + G.MAIN.butVERDER.Height + 10
        If vol Then
            G.MAIN.CHART_GRAPH.Width = G.MAIN.Width - 40
            G.MAIN.CHART_GRAPH.Height = G.MAIN.Height - G.MAIN.CHART_GRAPH.Top - 100
        Else

            G.MAIN.CHART_GRAPH.Width = G.MAIN.Width / 2
            G.MAIN.CHART_GRAPH.Height = G.MAIN.Height / 2
        End If

        G.MAIN.CHART_GRAPH.Show()
        G.MAIN.butVERDER.Show()
        G.MAIN.DG1.Hide()
        G.MAIN.DG3.Hide()
        G.MAIN.VERDERTASK = "GRAPH"

    End Sub
    ''' <summary>
    ''' Makes one series per column after the row-label columns. The X value is the grid row number
    ''' and the Y value is the cell read as a number. Cells that are not numeric, including the
    ''' empty last row, plot as 0.
    ''' </summary>
    Sub DrawSub(ByVal vol As Boolean)
        ReloadControl(vol)
        G.MAIN.CHART_GRAPH.Series.Clear()
        G.MAIN.CHART_GRAPH.Titles.Clear()
        Dim SERIENAAM As String = "GEEN NAAM"
        If G.DT.DRAAITABELRoot.HasAttribute("SELECTIENAAM") Then
            SERIENAAM = G.DT.DRAAITABELRoot.GetAttribute("SELECTIENAAM")
        End If

        G.MAIN.CHART_GRAPH.ResetAutoValues()
        G.MAIN.CHART_GRAPH.Series.Clear()
        G.MAIN.CHART_GRAPH.Titles.Add(SERIENAAM)

        Dim KOLCOUNT As Integer = G.MAIN.DT_WORK.ColumnCount - 1

        Dim Waarde As String
        Dim CC As Integer
        Dim RIJC As Integer
        Dim TEL_POGING As Integer
        Dim WAARDE_DOUBLE As Double

        Dim SERIE As Series
        Dim RIJCOUNT As Integer = G.MAIN.DT_WORK.RowCount
        For KOLCOUNTUSED = RIJLABELS.ChildNodes.Count To KOLCOUNT
            SERIE = New Series
            SERIENAAM = G.MAIN.DT_WORK.Columns(KOLCOUNTUSED).HeaderText
            SERIE.Name = SERIENAAM
            If MTYPE = "LIJN" Then
                SERIE.ChartType = SeriesChartType.Line
            End If
            If MTYPE = "BAR" Then
                SERIE.ChartType = SeriesChartType.Column
            End If
            For RIJC = 0 To RIJCOUNT - 1
                Waarde = G.MAIN.DT_WORK.Item(KOLCOUNTUSED, RIJC).Value
                If Not IsNumeric(Waarde) Then
                    WAARDE_DOUBLE = 0
                Else
                    ' A comma is turned into a dot and Val reads it regardless of culture, so
                    ' "2,5" plots as 2.5.
                    Waarde = Waarde.Replace(",", ".")
                    WAARDE_DOUBLE = Val(Waarde)

                End If

                SERIE.Points.AddXY(RIJC, WAARDE_DOUBLE)

            Next
            'naam controleren

            For TEL_POGING = 1 To 5
                Try
                    G.MAIN.CHART_GRAPH.Series.Add(SERIE)
                Catch ex As Exception
                    SERIE.Name = SERIE.Name + "_"
                    Continue For
                End Try
                Exit For
            Next


        Next


        G.MAIN.CHART_GRAPH.BringToFront()

    End Sub
    ''' <summary>
    ''' Draws at half size first, saves that image as temp/t.png under G.MYROOTMAP, then redraws at
    ''' full size for the screen. The saved image therefore has half the form's size.
    ''' </summary>
    Sub Draw(ByVal MTYPE_ As String)

        MTYPE = MTYPE_

        DrawSub(False)
        G.MAIN.CHART_GRAPH.SaveImage(G.MYROOTMAP & "/temp/t.png", ImageFormat.Png)

        DrawSub(True)




    End Sub
    Sub CHART_GRAPH_Click()
        G.MAIN.CHART_GRAPH.Hide()
    End Sub
    ''' <summary>
    ''' Right click only. Rows are joined with CRLF and cells with tabs. The text is shown in a
    ''' message box before it goes to the clipboard. An empty result only clears the clipboard.
    ''' </summary>
    Private Sub DT_WORK_CopyCellen(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        Dim SELECT_CB As New FENVONEX.SELECTClass
        Dim SELECTIE As String
        Dim MINROW, MINCOL As Integer

        If e.Button = Windows.Forms.MouseButtons.Right Then
            SELECTIE = SELECT_CB.Go("|copy cellen|copy volledige tabel", "kies", False)
            If SELECTIE = "" Then Exit Sub
            If SELECTIE.Contains("cellen") Then
                'selected cells
                Dim MAXROW, MAXCOL As Integer
                Dim COLU, ROWU As Integer
                Dim SELCELLS As DataGridViewSelectedCellCollection
                MINROW = -1
                SELECTIE = ""
                SELCELLS = G.MAIN.DT_WORK.SelectedCells
                If SELCELLS.Count = 0 Then Exit Sub
                ' The copied block is the rectangle spanned by the selected cells, so unselected
                ' cells inside it are copied too. For example, cells (col 1,row 2) and (col 3,row
                ' 4) give rows 2–4 and columns 1–3, a 3×3 block.
                MINROW = SELCELLS(0).RowIndex
                MAXROW = MINROW
                MINCOL = SELCELLS(0).ColumnIndex
                MAXCOL = MINCOL
                For TT = 0 To SELCELLS.Count - 1
                    ROWU = SELCELLS(TT).RowIndex
                    If ROWU < MINROW Then MINROW = ROWU
                    If ROWU > MAXROW Then MAXROW = ROWU
                    COLU = SELCELLS(TT).ColumnIndex
                    If COLU < MINCOL Then MINCOL = COLU
                    If COLU > MAXCOL Then MAXCOL = COLU

                Next
                For ROWACT = MINROW To MAXROW
                    If ROWACT > MINROW Then SELECTIE += vbCrLf
                    For COLACT = MINCOL To MAXCOL
                        If COLACT = MINCOL Then
                            SELECTIE &= G.MAIN.DT_WORK.Item(COLACT, ROWACT).Value
                        Else
                            SELECTIE = SELECTIE & vbTab & G.MAIN.DT_WORK.Item(COLACT, ROWACT).Value
                        End If
                    Next
                Next
                MsgBox(SELECTIE)
                Clipboard.Clear()
                If SELECTIE <> "" Then Clipboard.SetText(SELECTIE)
            End If

            If SELECTIE.Contains("volledige") Then
                Dim MAXROW As Integer
                Dim MAXCOL As Integer
                MAXROW = -1
                SELECTIE = ""
                ' All rows and columns are copied, also those scrolled out of view.
                MAXCOL = G.MAIN.DT_WORK.ColumnCount
                MAXROW = G.MAIN.DT_WORK.RowCount
                For ROWACT = 0 To MAXROW - 1
                    ' In this branch MINROW and MINCOL keep their default 0. So row 0 starts
                    ' without a line break and column 0 without a tab, and the empty last grid row
                    ' is copied as well.
                    If ROWACT > MINROW Then SELECTIE += vbCrLf
                    For COLACT = 0 To MAXCOL - 1
                        If COLACT = MINCOL Then
                            SELECTIE &= G.MAIN.DT_WORK.Item(COLACT, ROWACT).Value
                        Else
                            SELECTIE = SELECTIE & vbTab & G.MAIN.DT_WORK.Item(COLACT, ROWACT).Value
                        End If
                    Next
                Next
                MsgBox(SELECTIE)
                Clipboard.Clear()
                If SELECTIE <> "" Then Clipboard.SetText(SELECTIE)

            End If
        End If

    End Sub


End Class
