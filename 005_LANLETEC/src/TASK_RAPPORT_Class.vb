' Edits a report stored as two files, an XML list of marker rows and an RTF text, shown in
' G.MAIN.RTF_RAPPORT with its rows listed in G.MAIN.DG1. menuOPEN loads a chosen pair or starts an
' empty list, and menuCLOSE writes both files under one name. Markers are {NAME} spans in the
' text: REFRESHSCHERM keeps one row per marker found, KlikProcess binds a row to a parameter from
' a PAR file's GENERAL section, and butREFRESHDATA rereads those values. myShowREPORT swaps the
' markers for their values, and the methods that read or save the text first switch back to the
' fields. All of them work on RAPRoot, which menuOPEN sets.
Imports FENVONEX
Imports CU

Public Class TASK_RAPPORT_Class

    ''' <summary>
    ''' A single document reused for every report. Load and LoadXml replace its content. With no
    ''' resolver, the DOCTYPE of a new report is not resolved.
    ''' </summary>
    Dim RAPsource As New Xml.XmlDocument With {.XmlResolver = Nothing}
    ''' <summary>
    ''' Root of the report. Each child is one row with MARKER, ENQ, ENQGONUMMER, KEY and DATA
    ''' attributes; REFRESHSCHERM also adds a working S flag.
    ''' </summary>
    Dim RAPRoot As Xml.XmlElement

    ''' <summary>
    ''' Full paths of the report's two files, built from the folder plus "REP_" and the name.
    ''' </summary>
    Dim FNXML As String
    Dim FNRTF As String
    ''' <summary>
    ''' Report name without prefix or extension; empty while a new report has no name yet.
    ''' </summary>
    Dim OPENFN As String

    ''' <summary>
    ''' Switches between the report with each {MARKER} replaced by its row's DATA and the report
    ''' with the fields; the text with the fields is kept while the values show.
    ''' </summary>
    Public Sub myShowREPORT()
        SHOWISON = Not SHOWISON
        If SHOWISON Then
            FIELDSRTF = G.MAIN.RTF_RAPPORT.Rtf
            For Each RE As Xml.XmlElement In RAPRoot.ChildNodes
                Dim MRK As String = "{" + RE.GetAttribute("MARKER") + "}"
                ' Mono's Find does not select what it finds, so it is selected here.
                Do While G.MAIN.RTF_RAPPORT.Find(MRK) >= 0
                    ' Each pass replaces the first remaining occurrence, so a marker used twice is
                    ' filled twice. For example, marker A1 gives the search text "{A1}", length 4.
                    G.MAIN.RTF_RAPPORT.Select(G.MAIN.RTF_RAPPORT.Find(MRK), MRK.Length)
                    G.MAIN.RTF_RAPPORT.SelectedText = RE.GetAttribute("DATA")
                Loop
            Next
        Else
            ' The whole text is replaced by the saved copy, so edits made while the values showed
            ' are dropped.
            G.MAIN.RTF_RAPPORT.Rtf = FIELDSRTF
        End If
        DOREFRESH()
    End Sub

    ''' <summary>
    ''' Starts False, so the first call shows the values.
    ''' </summary>
    Dim SHOWISON As Boolean = False
    Dim FIELDSRTF As String
    ''' <summary>
    ''' Lays the text box over the top 75% of the usable height and the grid beneath it. For
    ''' example, a window height of 860 gives hh = 800, text height 600, grid top 655 (600 + 50 + 5)
    ''' and grid height 135 (800 - 655 - 10).
    ''' </summary>
    Sub DOREFRESH()
        G.MAIN.RTF_RAPPORT.Top = 50
        Dim hh As Double = G.MAIN.Height - 60

        G.MAIN.RTF_RAPPORT.Height = hh * (0.75)

        G.MAIN.RTF_RAPPORT.Left = 0
        G.MAIN.RTF_RAPPORT.Width = G.MAIN.Width - 40

        G.MAIN.DG1.Left = G.MAIN.RTF_RAPPORT.Left
        G.MAIN.DG1.Top = (G.MAIN.RTF_RAPPORT.Height) + G.MAIN.RTF_RAPPORT.Top + 5

        G.MAIN.DG1.Width = G.MAIN.RTF_RAPPORT.Width
        G.MAIN.DG1.Height = hh - G.MAIN.DG1.Top - 10

        G.MAIN.RTF_RAPPORT.Visible = True
        G.MAIN.RTF_RAPPORT.BringToFront()


    End Sub

    ''' <summary>
    ''' Rebuilds the grid with one row per report row, in document order, so grid row IR matches
    ''' child IR. Column 0 holds the marker, which KlikProcess reads back.
    ''' </summary>
    Private Sub RefreshTAB()
        Dim ntot As Integer = RAPRoot.ChildNodes.Count

        G.MAIN.DG1.Rows.Clear()
        ' An empty report leaves the cleared grid with its columns as they were.
        If ntot = 0 Then Exit Sub

        G.MAIN.DG1.ColumnCount = 5
        G.MAIN.DG1.Columns(1).Width = 700
        G.MAIN.DG1.Columns(2).Width = 50
        G.MAIN.DG1.Columns(3).Width = 200
        G.MAIN.DG1.Columns(4).Width = 200


        G.MAIN.DG1.ColumnHeadersVisible = False
        ' Rows are created up front so that cells can be addressed by index below.
        G.MAIN.DG1.RowCount = ntot

        Dim IR As Integer = 0
        Dim RE As Xml.XmlElement
        For Each RE In RAPRoot.ChildNodes

            G.MAIN.DG1(0, IR).Value = RE.GetAttribute("MARKER")
            G.MAIN.DG1(1, IR).Value = RE.GetAttribute("ENQ")
            G.MAIN.DG1(2, IR).Value = RE.GetAttribute("ENQGONUMMER")
            G.MAIN.DG1(3, IR).Value = RE.GetAttribute("KEY")
            G.MAIN.DG1(4, IR).Value = RE.GetAttribute("DATA")

            IR = IR + 1
        Next

    End Sub

    ''' <summary>
    ''' The menu text holds the state: menuOPEN sets it to "Sluit rapport", and menuCLOSE sets it
    ''' back only when the close completes.
    ''' </summary>
    Sub menuOPENorClose()
        If G.MAIN.M_RAPPORT_OPEN.Text.Contains("Open") Then
            menuOPEN()
        Else
            menuCLOSE()
        End If


    End Sub

    Sub menuOPEN()
        Dim SELECTOR As New SELECTClass
        Dim FFP As String = CU.G.P.GetFULLNAMEinENQ("")
        Dim FN As String

        Dim STX As String = ""
        ' The match is case-sensitive, so only names starting with "REP_" and containing ".XML" in
        ' capitals are listed.
        For Each FFN As String In My.Computer.FileSystem.GetFiles(FFP)

            Dim FI As IO.FileInfo = My.Computer.FileSystem.GetFileInfo(FFN)
            FN = FI.Name
            If FN.StartsWith("REP_") And FN.Contains(".XML") Then STX = STX + "|" + FN

        Next

        ' For example, the files REP_Q1.XML and REP_Q2.XML give "|REP_Q1.XML|REP_Q2.XML|NIEUW",
        ' which becomes "|Q1|Q2|NIEUW".
        STX = STX + "|NIEUW"
        STX = STX.Replace("REP_", "")
        STX = STX.Replace(".XML", "")

        FN = SELECTOR.Go(STX, "select rapport of klik nieuw", False)
        ' An empty answer cancels, and nothing is changed.
        If FN = "" Then Exit Sub

        If Not FN = "NIEUW" Then
            FNXML = FFP + "REP_" + FN + ".XML"
            ' The text file shares the name but has a lowercase extension.
            FNRTF = FFP + "REP_" + FN + ".rtf"
            RAPsource.Load(FNXML)
            RAPRoot = RAPsource.DocumentElement

            OPENFN = FN.Replace("REP_", "")
        Else
            Dim xt As String
            ' A new report starts as an empty root with empty paths, so menuCLOSE will ask for a
            ' name.
            xt = "<?xml version=""1.0""?><!DOCTYPE XML[]><XML></XML>"

            RAPsource.LoadXml(xt)
            RAPRoot = RAPsource.DocumentElement

            FNXML = ""
            FNRTF = ""
            OPENFN = ""

        End If

        If Not OPENFN = "" Then
            G.MAIN.CurrentReport = OPENFN
        Else
            G.MAIN.CurrentReport = OPENFN
        End If
        G.MAIN.UpdateTitel()

        ' For a new report the path is empty and the check fails, so the text box is cleared.
        If My.Computer.FileSystem.FileExists(FNRTF) Then
            G.MAIN.RTF_RAPPORT.LoadFile(FNRTF)
        Else
            G.MAIN.RTF_RAPPORT.Clear()
        End If

        RefreshTAB()
        DOREFRESH()
        G.MAIN.M_RAPPORT_OPEN.Text = "Sluit rapport"
        G.MAIN.M_RAPPORT_REFRESHSCHERM.Visible = True
        G.MAIN.M_RAPPORT_REFRESHDATA.Visible = True
        G.MAIN.M_RAPPORT_SHOW.Visible = True

        ' Over an open selection the report keeps the selection beneath it, for M_JOB to switch to.
        If G.MAIN.SelectIsVisible Then
            G.MAIN.M_JOB.Visible = True
            G.MAIN.M_JOB.Text = "terug naar selectie"
            G.MAIN.M_JOB.Tag = 2
            G.MAIN.MEN = MAIN_Class.MENM.RAPPORT
            G.MAIN.DG1.Show()
        Else
            G.MAIN.UpdateWindow(MAIN_Class.MENM.RAPPORT)
        End If


    End Sub
    ''' <summary>
    ''' Saves or discards the open report and resets the menus. An empty file name at either prompt
    ''' returns early, leaving the menu text on "Sluit rapport" although the view is already hidden.
    ''' </summary>
    Sub menuCLOSE()
        ' The fields come back before anything is saved. The report view is hidden before the
        ' prompts. Answering No drops the changes without writing either file.
        If SHOWISON Then myShowREPORT()
        G.MAIN.HideAll()
        If (MsgBox("save rapport?", MsgBoxStyle.YesNo)) = MsgBoxResult.No Then
            OPENFN = ""
            G.MAIN.CurrentReport = ""
            G.MAIN.UpdateTitel()

            G.MAIN.M_JOB.Visible = False
            G.MAIN.M_RAPPORT_OPEN.Text = "Open rapport"
            G.MAIN.M_RAPPORT_REFRESHSCHERM.Visible = False
            G.MAIN.M_RAPPORT_REFRESHDATA.Visible = False
            G.MAIN.M_RAPPORT_SHOW.Visible = False
            Exit Sub
        End If

        Dim FFP As String = CU.G.P.GetFULLNAMEinENQ("")
        Dim FN As String

        If Not OPENFN = "" Then
            ' Answering No asks for a new name, offered with the current one, and redirects both
            ' paths; Yes keeps the loaded paths.
            If Not (MsgBox("originele naam?", MsgBoxStyle.YesNo)) = MsgBoxResult.Yes Then
                FN = InputBox("file naam?", "", OPENFN)
                If FN = "" Then Exit Sub
                OPENFN = FN
                FNXML = FFP + "REP_" + FN + ".XML"
                FNRTF = FFP + "REP_" + FN + ".rtf"
            End If

        Else
            FN = InputBox("file naam?", "")
            If FN = "" Then Exit Sub
            OPENFN = FN
            FNXML = FFP + "REP_" + FN + ".XML"
            FNRTF = FFP + "REP_" + FN + ".rtf"
        End If

        ' Both files are overwritten. The RTF saved is the fields text, because of the switch back
        ' at the start.
        RAPsource.Save(FNXML)

        G.MAIN.RTF_RAPPORT.SaveFile(FNRTF)
        OPENFN = ""
        G.MAIN.CurrentReport = ""
        G.MAIN.UpdateTitel()

        G.MAIN.M_JOB.Visible = False
        G.MAIN.M_RAPPORT_OPEN.Text = "Open rapport"
        G.MAIN.M_RAPPORT_REFRESHSCHERM.Visible = False
        G.MAIN.M_RAPPORT_REFRESHDATA.Visible = False
        G.MAIN.M_RAPPORT_SHOW.Visible = False


    End Sub
    ''' <summary>
    ''' Fills one row from a project's parameters. The grid row gives the marker, the user picks a
    ''' project and a GO number, and the chosen parameter's KEY and DATA are stored with the project
    ''' and number, so butREFRESHDATA can read the same file again.
    ''' </summary>
    Sub KlikProcess(ByVal RIJ As Integer, KOL As Integer)
        If Not KOL = 1 Then
            MsgBox(" u kunt enkel op de tweede kolom klikken")
            Exit Sub
        End If

        Dim MRKNAME As String = CStr(G.MAIN.DG1.Item(0, RIJ).Value)

        Dim BS As String
        Dim STX As String
        Dim ENQNAME As String
        Dim FFN As String

        STX = "|1 selecteer huidig PROJECT en GO|"
        Dim FP As String = G.MYROOTMAP + "\ENQUETES\"
        ' Each subfolder of ENQUETES is offered as a project; GetFileInfo on a folder still yields
        ' its name.
        For Each FFN In My.Computer.FileSystem.GetDirectories(FP)
            Dim FI As IO.FileInfo = My.Computer.FileSystem.GetFileInfo(FFN)
            BS = FI.Name

            STX = STX + "|" + BS

        Next

        Dim SELECTOR As New SELECTClass

        ENQNAME = SELECTOR.Go(STX, "select PROJECT", False)
        If ENQNAME = "" Then Exit Sub
        Dim PFN As String
        Dim GNUMMER As String
        Dim GONUMMER As Integer

        ' The first entry is recognised by its "1 " prefix. It takes the GO number stored under
        ' LAST_SELECTIE_GO and the current project folder instead of asking.
        If ENQNAME.StartsWith("1 ") Then
            GNUMMER = CU.G.U.GetT("LAST_SELECTIE_GO", True)
            PFN = CU.G.P.GetFULLNAMEinENQ("PAR" + GNUMMER + ".XML")
            ENQNAME = CU.G.P.CURRENTENQDIR
            GONUMMER = CInt(GNUMMER)
        Else
            ' The GO number must be numeric and from 1 to 6. For example, 3 in project X reads
            ' ENQUETES\X\PAR3.XML.
            GNUMMER = InputBox("GO NUMMER (1-6)")
            If Not IsNumeric(GNUMMER) Then
                MsgBox(GNUMMER + " is geen nummer")
                Exit Sub
            End If
            GONUMMER = CInt(GNUMMER)
            If GONUMMER < 1 Or GONUMMER > 6 Then
                MsgBox(" niet tussen 1 en 6")
                Exit Sub
            End If
            PFN = FP + ENQNAME + "\PAR" + CStr(GONUMMER) + ".XML"
        End If

        If Not My.Computer.FileSystem.FileExists(PFN) Then
            MsgBox(" geen parameters gevonden")
            Exit Sub
        End If

        Dim PARsource As New Xml.XmlDocument With {.XmlResolver = Nothing}
        PARsource.Load(PFN)
        Dim PARroot As Xml.XmlElement = PARsource.DocumentElement

        STX = "|"
        Dim PE As Xml.XmlElement
        Dim GENE As Xml.XmlElement = Nothing
        ' Only the first GENERAL child is used; its children supply the keys.
        For Each PE In PARroot.ChildNodes
            If PE.Name = "GENERAL" Then
                GENE = PE
                Exit For
            End If
        Next
        If IsNothing(GENE) Then
            MsgBox(PFN + " is verkeerd")
            Exit Sub
        End If

        For Each PE In GENE.ChildNodes
            BS = PE.GetAttribute("KEY")
            STX = STX + "|" + BS
        Next

        Dim PARNAME As String = SELECTOR.Go(STX, "select parameter", False)
        If PARNAME = "" Then Exit Sub

        Dim DATA As String
        ' Only the first entry whose KEY matches is used. Its DATA is copied to the row with this
        ' marker, and if no row has that marker, nothing changes.
        For Each PE In GENE.ChildNodes
            BS = PE.GetAttribute("KEY")
            If Not PARNAME = BS Then Continue For
            DATA = PE.GetAttribute("DATA")
            Dim RE As Xml.XmlElement
            For Each RE In RAPRoot.ChildNodes

                If Not RE.GetAttribute("MARKER") = MRKNAME Then Continue For

                RE.SetAttribute("ENQ", ENQNAME)
                RE.SetAttribute("ENQGONUMMER", CStr(GONUMMER))
                RE.SetAttribute("KEY", PARNAME)
                RE.SetAttribute("DATA", DATA)
                RefreshTAB()
                Exit Sub
            Next
        Next


    End Sub

    ''' <summary>
    ''' Makes the rows match the markers in the text: all rows are flagged F, each marker found
    ''' flags its row T or adds a new one, and the rows still flagged F are removed.
    ''' </summary>
    Sub REFRESHSCHERM()
        ' The markers are read from the text with the fields.
        If SHOWISON Then myShowREPORT()
        Dim x As String = G.MAIN.RTF_RAPPORT.Text
        ' Piece 0 is the text before the first "{", so the loop starts at 1. For example, "Hi {A1}
        ' and {B2}." splits into "Hi ", "A1} and " and "B2}.", which give the markers A1 and B2.
        Dim xx() As String = x.Split(CChar("{"))
        Dim NW As Integer = xx.Count
        Dim I As Integer

        'zet alle tags op vervallen
        Dim RE As Xml.XmlElement
        For Each RE In RAPRoot.ChildNodes
            RE.SetAttribute("S", "F")
        Next

        For I = 1 To NW - 1

            x = xx(I)
            ' The text up to the first "}" is the marker. Without a "}" the rest of the piece is
            ' taken.
            Dim XXX() As String = x.Split(CChar("}"))

            Dim KEYMRK As String = XXX(0)
            ' This stops before the sweep, so no rows are removed and the S flags stay as they
            ' are.
            If KEYMRK.Length > 10 Then
                MsgBox(x + " is te lang")
                Exit Sub
            End If

            Dim OKEY As Boolean = False

            For Each RE In RAPRoot.ChildNodes
                x = RE.GetAttribute("MARKER")
                If KEYMRK = x Then
                    OKEY = True
                    RE.SetAttribute("S", "T")
                    Exit For
                End If
            Next
            ' A repeated marker finds the row made for its first occurrence, so each marker has
            ' only one row.
            If OKEY Then Continue For

            ' New rows get "-" placeholders and GO number -1 until KlikProcess binds them.
            RE = RAPsource.CreateElement("PAR")
            RAPRoot.AppendChild(RE)

            RE.SetAttribute("MARKER", KEYMRK)
            RE.SetAttribute("ENQ", "-")
            RE.SetAttribute("ENQGONUMMER", "-1")
            RE.SetAttribute("KEY", "-")
            RE.SetAttribute("DATA", "-")
            RE.SetAttribute("S", "T")

        Next

        Dim OK As Boolean = False
        Dim RDONE As Xml.XmlElement = Nothing
        ' Removes one flagged row per pass and then scans again from the start, because removing a
        ' child during a For Each over ChildNodes would disturb the loop.
        Do While Not OK
            OK = True
            For Each RE In RAPRoot.ChildNodes
                x = RE.GetAttribute("S")
                If x = "F" Then
                    OK = False
                    RDONE = RE
                    Exit For
                End If

            Next
            If OK Then Continue Do
            RAPRoot.RemoveChild(RDONE)
        Loop

        RefreshTAB()



    End Sub


    ''' <summary>
    ''' Rereads DATA for every row from the PAR file named by its ENQ and ENQGONUMMER. The first
    ''' missing file, GENERAL section or key stops with a message, and rows already handled keep
    ''' their new values. A row still holding placeholders points at ENQUETES\-\PAR-1.XML.
    ''' </summary>
    Sub butREFRESHDATA()
        Dim ENAME As String
        Dim PNAME As String
        Dim PGNUMMER As String
        Dim PFN As String
        Dim PARsource As New Xml.XmlDocument With {.XmlResolver = Nothing}
        Dim PARroot As Xml.XmlElement
        Dim PE As Xml.XmlElement
        Dim BS As String
        Dim OK As Boolean

        For Each RE As Xml.XmlElement In RAPRoot.ChildNodes

            ENAME = RE.GetAttribute("ENQ")
            PNAME = RE.GetAttribute("KEY")
            PGNUMMER = RE.GetAttribute("ENQGONUMMER")
            PFN = G.MYROOTMAP + "\ENQUETES\" + ENAME + "\PAR" + PGNUMMER + ".XML"
            If Not My.Computer.FileSystem.FileExists(PFN) Then
                MsgBox(PFN + " not found")
                Exit Sub
            End If

            ' One document is reused for every row; each Load replaces the previous file.
            PARsource.Load(PFN)
            PARroot = PARsource.DocumentElement

            OK = False
            Dim GENE As Xml.XmlElement = Nothing
            For Each PE In PARroot.ChildNodes
                If PE.Name = "GENERAL" Then
                    GENE = PE
                    OK = True

                    Exit For
                End If
            Next

            If Not OK Then
                MsgBox("GENERAL nit gevonden in: " + PFN)
                Exit Sub
            End If
            OK = False
            For Each PE In GENE.ChildNodes

                BS = PE.GetAttribute("KEY")
                If Not BS = PNAME Then Continue For
                OK = True
                Dim DATA As String = PE.GetAttribute("DATA")
                RE.SetAttribute("DATA", DATA)
                Exit For
            Next

            If Not OK Then
                MsgBox("parameter " + PNAME + " bestaat niet meer")
                Exit Sub
            End If

        Next

        ' Resyncs the rows with the markers and redraws the grid. The new values reach the text
        ' only through myShowREPORT.
        REFRESHSCHERM()


    End Sub


    ''' <summary>
    ''' A new menu is built on each right click and attached to the text box, which then shows it.
    ''' </summary>
    Sub RTF_RAPPORT_MouseDown(ByVal sender As Object, _
                             ByVal e As System.Windows.Forms.MouseEventArgs)

        If e.Button = Windows.Forms.MouseButtons.Right Then

            Dim formContextMenu As New ContextMenu()

            Dim menuItem1 As New MenuItem("knip")
            AddHandler menuItem1.Click, AddressOf CutAction
            formContextMenu.MenuItems.Add(menuItem1)

            menuItem1 = New MenuItem("copieer")
            AddHandler menuItem1.Click, AddressOf CopyAction
            formContextMenu.MenuItems.Add(menuItem1)

            menuItem1 = New MenuItem("plak")
            AddHandler menuItem1.Click, AddressOf PasteAction
            formContextMenu.MenuItems.Add(menuItem1)

            menuItem1 = New MenuItem("plak grafiek")
            AddHandler menuItem1.Click, AddressOf PasteActionGraf
            formContextMenu.MenuItems.Add(menuItem1)

            menuItem1 = New MenuItem("rood")
            AddHandler menuItem1.Click, AddressOf RoodAction
            formContextMenu.MenuItems.Add(menuItem1)

            G.MAIN.RTF_RAPPORT.ContextMenu = formContextMenu
        End If
    End Sub

    ' Event handler for the Cut option on the context menu.
    Private Sub CutAction(ByVal sender As Object, _
                          ByVal e As System.EventArgs)

        G.MAIN.RTF_RAPPORT.Cut()
    End Sub

    ' Event handler for the Copy option on the context menu.
    Private Sub CopyAction(ByVal sender As Object, _
                           ByVal e As System.EventArgs)

        ' Only the RTF format is placed on the clipboard.
        Clipboard.SetData(DataFormats.Rtf, G.MAIN.RTF_RAPPORT.SelectedRtf)
    End Sub

    ' Event handler for the Paste option on the context menu.
    Private Sub PasteAction(ByVal sender As Object, _
                            ByVal e As System.EventArgs)

        ' RTF on the clipboard keeps its formatting; otherwise plain text is inserted at the
        ' selection.
        If Clipboard.ContainsText(TextDataFormat.Rtf) Then
            G.MAIN.RTF_RAPPORT.SelectedRtf = CStr(Clipboard.GetData(DataFormats.Rtf))
        Else
            G.MAIN.RTF_RAPPORT.SelectedText = Clipboard.GetText()
        End If
    End Sub

    ' Event handler for the Paste graph option on the context menu.
    Private Sub PasteActionGraf(ByVal sender As Object, _
                            ByVal e As System.EventArgs)
        ' The graph is read from temp/t.png under the root folder and pasted through the
        ' clipboard, which replaces what the clipboard held. The image is released after pasting.
        Dim i As Image = Image.FromFile(G.MYROOTMAP + "/temp/t.png")
        Clipboard.SetImage(i)
        G.MAIN.RTF_RAPPORT.Paste()
        i.Dispose()


    End Sub
    ''' <summary>
    ''' Colours the selection red, or the text typed next at the caret when nothing is selected.
    ''' </summary>
    Private Sub RoodAction(ByVal sender As Object, _
                           ByVal e As System.EventArgs)

        G.MAIN.RTF_RAPPORT.SelectionColor = Color.Red

    End Sub


End Class
