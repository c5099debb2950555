''' <summary>
''' Main window form. It ties the menu bar, grids, buttons and report box to helper objects reached
''' through G, CU and CUTSK, and it runs the startup sequence. The constructor first calls NEW_PC,
''' which fixes G.MYROOTMAP, handles the install command-line switches and publishes the form as
''' G.MAIN. It then calls START, which depends on that root to create folders, open the log and load
''' the two RDB XML files. Most handlers only forward to G.MAIN_PROJECT, G.DT or G.TASK_RAPP. Shared
''' state includes MEN, which decides what a DG1 click does; VERDERTASK, which links the load-data
''' menu to the Verder button; and the slot and title texts rebuilt by UpdateSelectie and
''' UpdateTitel.
''' </summary>
Public Class MAIN_Class
    ''' <summary>
    ''' Shown in front of the QUICKHELP.txt text when the quick help menu item is clicked.
    ''' </summary>
    Private Const VERSION As String = "LANLETEC V5.2.6 (6 FEB 20)"
    ' 
    Private hlpRTF As New RTF_Class
    ''' <summary>
    ''' Helper object reused by the developer DTEXP menu item, which configures it with Go and then
    ''' shows it as a modal dialog.
    ''' </summary>
    Dim DRAAITAFEL As New DRAAITAFEL.DRAAITAFEL_M
    ''' <summary>
    ''' Holds the RDBTOTAL and RDBENQ objects that START loads from the project folder at launch.
    ''' </summary>
    Public TASK_JS As New FENVONEX.JAVESCRIPTclass
    '
    Public Enum MENM
        IDLE
        PROJECT
        SELECTIE
        RAPPORT
        LIFEGUIDE
    End Enum

    ''' <summary>
    ''' Current screen mode, set by START and UpdateWindow. Only RAPPORT makes a DG1 cell click do
    ''' anything.
    ''' </summary>
    Public MEN As MENM
    ''' <summary>
    ''' Set to "VRAGEN" by the load-data menu after responses load, and read by butVERDER_Click.
    ''' That handler clears it, so a second click on Verder does nothing.
    ''' </summary>
    Public VERDERTASK As String = "" ' ""= nog niets ingesteld 'GROEP' | VRAGEN - ' RESPONSEN
    ''' <summary>
    ''' Reset to False by HideAll each time the screen is cleared.
    ''' </summary>
    Public SelectIsVisible As Boolean = False
    '
    ' global variables saved 
    ' dependentie :none | GROUPS | LANG | VRAGEN *
    '
    Private TESTCOL1 As New List(Of String)
    ''' <summary>
    ''' Receives the result when the developer test passes TESTCOL1 to ReFillList.
    ''' </summary>
    Private TESTCOL2 As New List(Of String)
    ''' <summary>
    ''' When not empty, UpdateTitel appends it to the window title after " | Select: ".
    ''' </summary>
    Public CurrentSelect As String = ""
    ''' <summary>
    ''' When not empty, UpdateTitel appends it to the window title after " | Rapport: ".
    ''' </summary>
    Public CurrentReport As String = ""
    ''' <summary>
    ''' Shared by NEW_PC, which reads the install settings and may run an install, and by
    ''' jobINSTALL_PC, which builds a new install.
    ''' </summary>
    Dim INSTALL As New INSTALL2015_Class
    '
    '
    Private Sub START()
        ' PATH VASTLEGGEN EN CONTROLEREN
        '
        ' TESTEN of de aanduiding ROOTMAP bestaat ( in home map)
        Dim TS As String
        '
        If Not My.Computer.FileSystem.DirectoryExists(G.MYROOTMAP) Then
            ' Answering No ends the process at once, so later startup steps never run without the
            ' root folder.
            If MsgBox(G.MYROOTMAP & " zal worden aangemaakt voor LSDB : bent u akkoord?", MsgBoxStyle.YesNo) = vbYes Then
                ' create 
                My.Computer.FileSystem.CreateDirectory(G.MYROOTMAP)
                ' nu voer een RESET
                CU.G.P.SERVERLINK = ""
                CU.G.P.USER = ""
                CU.G.P.ENQNAME = ""
                CU.G.P.ENQSID = ""
                CU.G.P.ENQUETELISTRAW = ""
            Else
                MsgBox(" LSDB kan niet verder werken : (mail helpdesk@lsdb.example voor hulp)")
                End
            End If
        End If
        '
        ' check /create xxtemp map
        Dim DIRFULL As String
        '
        ' check / create TEMP DIR
        DIRFULL = G.MYROOTMAP & "\temp"
        ' The temp and ENQUETES folders are checked separately, so either one is recreated even
        ' when the root already exists. If creation fails, the process ends.
        If Not My.Computer.FileSystem.DirectoryExists(DIRFULL) Then
            Try
                My.Computer.FileSystem.CreateDirectory(DIRFULL)
                MsgBox(" directory " & DIRFULL & " is aangemaakt")
            Catch ex As Exception
                MsgBox(" ERROR cannot create directory} " & DIRFULL & " ")
                End
            End Try
        End If
        '
        ' check / create ENQUETE DIR
        DIRFULL = G.MYROOTMAP & "\ENQUETES"
        If Not My.Computer.FileSystem.DirectoryExists(DIRFULL) Then
            Try
                My.Computer.FileSystem.CreateDirectory(DIRFULL)
                MsgBox("directory " & DIRFULL & " is aangemaakt")
            Catch ex As Exception
                MsgBox("ERROR cannot create directory " & DIRFULL & " ")
                End
            End Try
        End If
        '
        ' fileopen
        CU.G.U.LOG_Open()
        '
        ' terugzetten backup

        Dim SAV As String
        ' A non-empty saved value is copied back into CURRENTENQDIR and then emptied. The restore
        ' therefore happens once per leftover value.
        SAV = CU.G.U.GetT("CURRENTENQDIR_SAVED", False)
        If SAV <> "" Then
            CU.G.U.SetT("CURRENTENQDIR", SAV, False)
            CU.G.U.SetT("CURRENTENQDIR_SAVED", "", False)
            MsgBox("Current ENQUETE path Teruggezet na crash")
        End If
        '
        ' get default RDB / RDBWORK / RDBENQ
        TS = CU.G.P.GetFULLNAMEinENQ("RDBTOTAL.XML")
        ' Both tables are read from the current project folder. RDBCURRENT is then pointed at
        ' RDBTOTAL, which becomes the starting table.
        TASK_JS.RDBTOTAL.LOAD(TS, False, "")
        TS = CU.G.P.GetFULLNAMEinENQ("RDBENQ.XML")
        TASK_JS.RDBENQ.LOAD(TS, False, "")
        TASK_JS.RDBCURRENT = TASK_JS.RDBTOTAL
        ' Relabels the six slot menu items from the DRAAITABEL files found in the freshly loaded
        ' project.
        UpdateSelectie()
        '
        MEN = MENM.PROJECT
        ' Runs last, after the folders exist and the log is open.
        CU.CC.C.LoadSERVERS()
        '
    End Sub
    '
    Public Sub New()


        ' This call is required by the designer.
        InitializeComponent()
        '
        ' new computer 
        '
        NEW_PC()
        '
        ' check / create xxtemp & ENQUETE maps

        START()
    End Sub
    '
    '-------------------------------
    '
    '
    '---------------------------------
    '
    Private Sub MAIN_Class_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' The form spans the full screen width as a 100-pixel strip at the top-left corner.
        Me.Width = Screen.PrimaryScreen.Bounds.Width
        Me.Top = 0
        Me.Left = 0
        Me.Height = 100
        LOGO.Show()
        LOGO.Width = 826
        LOGO.Height = 500
        ' Centers the logo horizontally. On a 1920-pixel screen, Left = (1920 - 826) / 2 = 547.
        LOGO.Left = (Me.Width - LOGO.Width) / 2
        LOGO.Top = (Me.Height - LOGO.Height) / 2
        '
        UpdateTitel()
    End Sub
    Private Sub ButSelectLongData_Click(sender As Object, e As EventArgs) Handles butSelectLongData.Click
        G.MAIN_PROJECT.ButSelectLongData()
    End Sub
    Private Sub butVERDER_Click(sender As Object, e As EventArgs) Handles butVERDER.Click
        ' The menu is shown again before anything else, even when VERDERTASK is empty and the
        ' handler exits.
        HideMenu(False)
        If VERDERTASK = "" Then Exit Sub
        If VERDERTASK = "VRAGEN" Then
            ' Hides the menu and both buttons, then calls DoEvents to repaint, so nothing can be
            ' clicked while G.MAIN_PROJECT.butVERDER runs.
            HideMenu(True)
            butVERDER.Hide()
            butSelectLongData.Hide()
            My.Application.DoEvents()
            G.MAIN_PROJECT.butVERDER()
            butVERDER.Hide()
            ' Clearing the task here makes Verder inert until the load-data menu sets it again.
            VERDERTASK = ""
            DG_PROJECT.Hide()
            HideMenu(False)
            UpdateTitel()
        Else
        End If
    End Sub
    Private Sub DG1_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles DG1.CellClick
        ' Only RAPPORT passes the clicked row and column to the report helper. The other modes
        ' ignore DG1 clicks.
        Select Case MEN
            Case MENM.PROJECT
            Case MENM.SELECTIE
            Case MENM.RAPPORT
                G.TASK_RAPP.KlikProcess(e.RowIndex, e.ColumnIndex)
        End Select
    End Sub
    Private Sub DG2_CellClick(sender As Object, e As DataGridViewCellEventArgs)
        Select Case MEN
            Case MENM.PROJECT
            Case MENM.SELECTIE
            Case MENM.RAPPORT
        End Select
    End Sub
    Private Sub DG_PROJECT_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles DG_PROJECT.CellClick
        ' Every click on the project grid goes straight to the group handler, whatever MEN is.
        G.MAIN_PROJECT.GROEPEN_CellClick(e.RowIndex, e.ColumnIndex)
    End Sub
    Private Sub DT_WORK_ColumnHeaderMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DT_WORK.ColumnHeaderMouseClick
        G.DT.DT_WORK_ColumnHeaderMouseClick(e.RowIndex, e.ColumnIndex)
    End Sub
    Private Sub but_DT_VELDEN_SELECT_ALL_Click(sender As Object, e As EventArgs) Handles but_DT_VELDEN_SELECT_ALL.Click
        G.DT.but_DT_VELDEN_SELECT_ALL_Click()
    End Sub
    Private Sub but_DT_VELDEN_SELECT_SCHAAL_Click(sender As Object, e As EventArgs) Handles but_DT_VELDEN_SELECT_SCHAAL.Click
        G.DT.but_DT_VELDEN_SELECT_SCHAAL_Click()
    End Sub
    Private Sub butBARCHART_Click(sender As Object, e As EventArgs) Handles butBARCHART.Click
        G.DT.butBARCHART()
    End Sub
    Private Sub butLIJNGRAFIEK_Click(sender As Object, e As EventArgs) Handles butLIJNGRAFIEK.Click
        G.DT.butLIJNGRAFIEK()
    End Sub
    '
    ' MENUBAR EVENTS
    ' MENUBAR TAKK PROJECT
    Private Sub M_ENQUETE_SELECTSERVER_Click(sender As Object, e As EventArgs) Handles M_ENQUETE_SELECTSERVER.Click
        HideAll()
        G.MAIN_PROJECT.ChangeServer()
    End Sub
    Private Sub M_ENQUETE_CHANGEUSER_Click(sender As Object, e As EventArgs) Handles M_ENQUETE_CHANGEUSER.Click
        HideAll()
        G.MAIN_PROJECT.ChangeUser()
    End Sub
    Private Sub M_PROJECTEN_TABULARASA_Click(sender As Object, e As EventArgs) Handles M_PROJECTEN_TABULARASA.Click
        '
        ' DELETES ALL INFO: GROEPEN | VRAAG | RESPONSEN
        '
        Dim TS As String
        ' Cancelling with No leaves all files and loaded flags untouched.
        TS = "Bent u zeker dat u alle opgeladen gegevens, draaitabellen, rapporten , geselecteerde testen en gekozen normen voor het HUIDIGE PROJECT wenst te verwijderen?"
        If MsgBox(TS, MsgBoxStyle.YesNo) = vbNo Then Exit Sub
        ' The three loaded flags are cleared before the files go, so later steps treat groups,
        ' questions and responses as not loaded.
        CU.G.P.RESPONSESLOADED = False
        CU.G.P.GROEPENLOADED = False
        CU.G.P.VRAGENLOADED = False
        '
        ' remove old RESPONSES / GROEPEN  / VRAGEN
        Dim TFULL As String
        Dim I As Integer
        TFULL = CU.G.P.GetFULLNAMEinENQ("GROUPS.XML")
        If My.Computer.FileSystem.FileExists(TFULL) Then My.Computer.FileSystem.DeleteFile(TFULL)
        TFULL = CU.G.P.GetFULLNAMEinENQ("GROUPS_EXTENDED.XML")
        If My.Computer.FileSystem.FileExists(TFULL) Then My.Computer.FileSystem.DeleteFile(TFULL)
        TFULL = CU.G.P.GetFULLNAMEinENQ("LABELS.txt")
        If My.Computer.FileSystem.FileExists(TFULL) Then My.Computer.FileSystem.DeleteFile(TFULL)
        TFULL = CU.G.P.GetFULLNAMEinENQ("SCOR_LOCAL.txt")
        If My.Computer.FileSystem.FileExists(TFULL) Then My.Computer.FileSystem.DeleteFile(TFULL)
        '
        For I = 1 To 6
            TFULL = CU.G.P.GetFULLNAMEinENQ("DRAAITABEL" & I & ".XML")
            If My.Computer.FileSystem.FileExists(TFULL) Then My.Computer.FileSystem.DeleteFile(TFULL)
        Next
        ' The open table is forgotten, so it is not saved back when another slot is opened.
        G.DT = New DT_Class
        ' With the slot files deleted, each slot menu item falls back to its plain "SelectieN"
        ' text.
        UpdateSelectie()
        MEN = MAIN_Class.MENM.PROJECT
        HideAll()
        UpdateTitel()
    End Sub
    'MENU BAR : TAKK_PROJECT
    Private Sub M_SELECT_PROJECT_Click(sender As Object, e As EventArgs) Handles M_SELECT_PROJECT.Click
        '
        ' kies een bestaande enquete of inactiveer een enquete
        '
        HideAll()
        ' Clearing BACKUPDATUM lets the load-data menu run again after a project is chosen.
        CU.G.P.BACKUPDATUM = ""
        G.MAIN_PROJECT.SelectPROJECT()
        UpdateTitel() ' na setprpject
        UpdateSelectie()
        ' Merge projects always hide the key and label items. Other projects show them only when
        ' EXPERIMENTAL is set; otherwise they keep their current visibility.
        If CU.G.P.ENQNAME.Contains("###MERGE") Then
            M_SELECTIE_KEY.Visible = False
            M_SELECTIE_LABEL.Visible = False
        Else
            If CU.G.P.EXPERIMENTAL Then
                M_SELECTIE_KEY.Visible = True
                M_SELECTIE_LABEL.Visible = True
            End If
        End If
        MsgBox("U kan nu verder gaan met het menu : Selectie")
    End Sub
    '--------------------------------
    ' MENUBAR TAKK SELECTIE
    '
    ' laad respons data
    Private Sub M_PROJECT_LOADDATA_Click(sender As Object, e As EventArgs) Handles M_PROJECT_LOADDATA.Click
        ' Refused while a backup is selected, which is shown by BACKUPDATUM being non-empty.
        If CU.G.P.BACKUPDATUM <> "" Then
            CU.G.U.ShowAlert("u kunt dit niet gebruiken omdat u met een backup bezig bent")
            Exit Sub
        End If
        HideMenu(True)
        HideAll()
        ' The title and hourglass are set, and DoEvents repaints, before the long reload begins.
        Me.Text = "even geduld de gegevens worden vernieuwd"
        CU.CC.C.POPZANDLOPER(True)
        My.Application.DoEvents() ' this will redraw
        '
        ' vervang de huidige enquete
        '
        If CU.G.P.ENQSID = "0" And CU.G.P.ENQNAME = "###LIFEGUIDE" Then
            Me.Text = "OPGEPAST: dit kan 30 seconden duren"
            My.Application.DoEvents() ' this will redraw
            CUTSK.FAST_RELOAD.F.ReLoad("###LIFEGUIDE")
            HideMenu(False)
            Me.Text = "LIFEGUIDE INGELADEN"
            CU.CC.C.POPZANDLOPER(False)
        Else
            If CU.G.P.ENQSID = "0" And CU.G.P.ENQNAME.Contains("###MERGE") Then
                Me.Text = "MERGE"
                My.Application.DoEvents() ' this will redraw
                Dim M As New CUTSK.MERGE
                M.RELOAD()
                HideMenu(False)
                CU.CC.C.POPZANDLOPER(False)
                gb_DT_WORK.Hide()
            Else
                ' Each step below returns False on failure. The handler then restores the menu,
                ' hourglass and title, and stops before the next step.
                If Not G.MAIN_PROJECT.CheckUser Then
                    HideMenu(False)
                    CU.CC.C.POPZANDLOPER(False)
                    UpdateTitel()
                    Exit Sub
                End If
                If Not G.MAIN_PROJECT.LOADGROEPENifNotLoaded Then
                    HideMenu(False)
                    CU.CC.C.POPZANDLOPER(False)
                    UpdateTitel()
                    Exit Sub
                End If
                If Not G.MAIN_PROJECT.MENU_LOADresponses Then
                    HideMenu(False)
                    CU.CC.C.POPZANDLOPER(False)
                    UpdateTitel()
                    Exit Sub
                End If
                ' thereafter : proces responses
                VERDERTASK = "VRAGEN"
                butVERDER.Show()
                butSelectLongData.Show()
                If Not G.MAIN_PROJECT.MENU_STELVRAGENIN Then
                    HideMenu(False)
                    Exit Sub
                End If
            End If
        End If
        '
    End Sub
    Private Sub M_PROJECT_OLDVERSION_Click(sender As Object, e As EventArgs) Handles M_PROJECT_OLDVERSION.Click
        '
        ' dit is tijdelijk een menuoptie
        ' in site admin kan je maar 1 keer per dag een database opvragen
        ' in deze dir zitten alle vroegere versies die je kan selecteren
        ' de geselecteerde datum wordt in G.P.prev_RDBTOTAL_DATE gezet
        ' hiermee worden verschillen met droaidraad en resultaten idem
        '
        Dim TF As String
        Dim DIRF As String
        ' Looks for earlier files in a HISTORY folder inside the project folder.
        DIRF = CU.G.P.GetFULLNAMEinENQ("\HISTORY")
        Dim SELECTOR As New CU.SEL
        If Not CU.G.U.DirectoryExists(DIRF) Then
            MsgBox("Er bestaan nog geen vorige versies")
            Exit Sub
        End If
        TF = ""
        Dim S As String
        For Each S In CU.G.U.GetFiles(DIRF, False)
            Dim FDAT As IO.FileInfo = My.Computer.FileSystem.GetFileInfo(S)
            ' The first 12 characters of each file name become a choice. A file name shorter than
            ' 12 characters makes Substring throw.
            Dim TFDATE As String = FDAT.Name.Substring(0, 12)
            ' Builds a "|"-separated list with a leading separator. With two files it becomes
            ' "|aaaaaaaaaaaa|bbbbbbbbbbbb".
            TF = TF & "|" & TFDATE
        Next
        TF = SELECTOR.Go(TF, "selecteer", False, False)
        ' An empty answer from the selector leaves the earlier choice and the menu text unchanged.
        If TF = "" Then Exit Sub
        CU.G.P.PREV_RDBTOTAL_DATE = TF
        ' The menu text shows the chosen value, matching the text NEW_PC sets at startup.
        M_PROJECT_OLDVERSION.Text = "Selecteer vorige om te vergelijken (" & CU.G.P.PREV_RDBTOTAL_DATE & ")"
    End Sub
    'MENU BAR : HELP_SELECTIE
    Private Sub HELP_SELECTIE_Click(sender As Object, e As EventArgs) Handles HELP_SELECTIE.Click
        hlpRTF.Width = 800
        hlpRTF.Height = 800
        ' The help file must sit beside the executable. LoadFile throws if it is absent.
        hlpRTF.MYRTF.LoadFile(My.Application.Info.DirectoryPath & "\helpDRAAITABEL.rtf")
        hlpRTF.Show()
    End Sub
    Private Sub HELP_SELECTIE_GRAFIEKEN_Click(sender As Object, e As EventArgs) Handles HELP_SELECTIE_GRAFIEKEN.Click
        Dim T As String
        T = "bar/lijn grafieken"
        T = T & vbCrLf & "klik op LIJNGRAFIEK of BARGRAFIEK onderaan rechts."
        T = T & vbCrLf & "u kunt ook velden selecteren om in een dagboek grafiek weer te geven."
        T = T & vbCrLf & "dit zijn meestal decielen, vergeet ook niet de grenzen (LOWER%BIG en UPPER%BIG) te selecteren"
        MsgBox(T)
    End Sub
    '
    'MENU BAR : SELECTIE_GOTO_SLOT
    '
    Private Sub M_SELECTIE_GO1_Click(sender As Object, e As EventArgs) Handles M_SELECTIE_GO1.Click
        ' Each of the six slot items passes its own slot number, 1 to 6, to the same helper
        ' method.
        G.DT.M_SELECTIE_GO(1)
    End Sub
    Private Sub M_SELECTIE_GO2_Click(sender As Object, e As EventArgs) Handles M_SELECTIE_GO2.Click
        G.DT.M_SELECTIE_GO(2)
    End Sub
    Private Sub M_SELECTIE_GO3_Click(sender As Object, e As EventArgs) Handles M_SELECTIE_GO3.Click
        G.DT.M_SELECTIE_GO(3)
    End Sub
    Private Sub M_SELECTIE_GO4_Click(sender As Object, e As EventArgs) Handles M_SELECTIE_GO4.Click
        G.DT.M_SELECTIE_GO(4)
    End Sub
    Private Sub M_SELECTIE_GO5_Click(sender As Object, e As EventArgs) Handles M_SELECTIE_GO5.Click
        G.DT.M_SELECTIE_GO(5)
    End Sub
    Private Sub M_SELECTIE_GO6_Click(sender As Object, e As EventArgs) Handles M_SELECTIE_GO6.Click
        G.DT.M_SELECTIE_GO(6)
    End Sub
    '
    'GRAFIEK 
    '
    Private Sub CHART_GRAPH_Click(sender As Object, e As EventArgs) Handles CHART_GRAPH.Click
        G.DT.CHART_GRAPH_Click()
    End Sub
    Private Sub butNAAM_Click(sender As Object, e As EventArgs) Handles butNAAM.Click
        G.DT.butNAAM()
    End Sub
    Private Sub M_SELECTIE_KEY_Click(sender As Object, e As EventArgs) Handles M_SELECTIE_KEY.Click
        Dim T As String
        ' The stored value is offered as the default. Cancel or an empty entry returns "" and
        ' keeps the stored key.
        T = InputBox("Normaal is dit token", "Key voor merge", CU.G.U.GetT("MERGEKEY", True))
        If T = "" Then Exit Sub
        CU.G.U.SetT("MERGEKEY", T, True)
    End Sub
    Private Sub M_SELECTIE_LABEL_Click(sender As Object, e As EventArgs) Handles M_SELECTIE_LABEL.Click
        Dim T As String
        ' Works the same way as the key item, but for the MERGELABEL setting.
        T = InputBox("Dit verschijnt voor ieder veld", "Veld label", CU.G.U.GetT("MERGELABEL", True))
        If T = "" Then Exit Sub
        CU.G.U.SetT("MERGELABEL", T, True)
    End Sub
    'MENU BAR: Afsluiten
    Private Sub MH_QUIT_Click(sender As Object, e As EventArgs) Handles MH_QUIT.Click
        If MsgBox("Bent u zeker dat u lanletec wilt afsluiten (y/n)", MsgBoxStyle.YesNo) = MsgBoxResult.No Then Exit Sub
        Me.Close()
    End Sub
    'MENU BAR : QUICKHELP
    Private Sub QUICKHELP_Click(sender As Object, e As EventArgs) Handles QUICKHELP.Click
        '
        Dim sr As System.IO.StreamReader
        Dim T As String
        T = My.Application.Info.DirectoryPath & "\QUICKHELP.txt"
        ' Read from the program folder. If QUICKHELP.txt is missing, the open throws before any
        ' message is shown.
        sr = My.Computer.FileSystem.OpenTextFileReader(T)
        T = sr.ReadToEnd()
        sr.Close()
        MsgBox(VERSION & vbCrLf & T)
    End Sub
    'MENU BAR : RAPPORT HELP
    Private Sub HELP_RAPPORT_Click(sender As Object, e As EventArgs) Handles HELP_RAPPORT.Click
        Dim T As String
        '
        T = "open een rapport / of maak een nieuw aan"
        T = T & vbCrLf & "in een rapport kunt u parameters uit de SELECTIE tabellen invoegen"
        T = T & vbCrLf & "gebruik namen tussen {} ENKEL letters, cijfers en _ GEEN SPATIES in namen!!!"
        T = T & vbCrLf & " doe dan refresh data en de namen van de {} velden verschijnen"
        T = T & vbCrLf & " u kunt nu parameters van uw PROJECT/GOTO slot gebruiken of een ander PROJECT kiezen"
        T = T & vbCrLf & "klik hiervoor op de TWEEDE COLOM in de tabel onderaan"
        T = T & vbCrLf & vbCrLf & "klik op Refresh Scherm om de parameters onderaan aan te passen"
        T = T & vbCrLf & "klik op Show Rapport om het rapport met de INGEVULDE data te zien (klik daarna nogmaals op Show repport om de velden te zien)"
        T = T & vbCrLf & "met Refresh data <ververst> u de data uit de SELECTIE tabellen in het rapport"
        T = T & vbCrLf & "vergeet op het einde uw rapport niet te bewaren (save)"
        MsgBox(T)
    End Sub
    Private Sub M_RAPPORT_OPEN_Click(sender As Object, e As EventArgs) Handles M_RAPPORT_OPEN.Click
        G.TASK_RAPP.menuOPENorClose()
    End Sub
    Private Sub M_RAPPORT_REFRESHSCHERM_Click(sender As Object, e As EventArgs) Handles M_RAPPORT_REFRESHSCHERM.Click
        G.TASK_RAPP.REFRESHSCHERM()
    End Sub
    Private Sub M_RAPPORT_REFRESHDATA_Click(sender As Object, e As EventArgs) Handles M_RAPPORT_REFRESHDATA.Click
        G.TASK_RAPP.butREFRESHDATA()
    End Sub
    Private Sub M_RAPPORT_SHOW_Click(sender As Object, e As EventArgs) Handles M_RAPPORT_SHOW.Click
        G.TASK_RAPP.myShowREPORT()
    End Sub
    'rapport menu
    Private Sub M_RAPPORT_PRINT_GRAF_Click(sender As Object, e As EventArgs) Handles M_RAPPORT_PRINT_GRAF.Click
        G.DT.M_RAPPORT_PRINT_GRAF_Click()
    End Sub
    Private Sub M_ADMIN_Click(sender As Object, e As EventArgs) Handles M_ADMIN.Click
        ' Shows the developer form and hides the main form. The developer test-form item does the
        ' same.
        DEVELOPERClass.Show()
        G.MAIN.Hide()
    End Sub
    Private Sub M_DEVELOPER_INSTALL_Click(sender As Object, e As EventArgs) Handles M_DEVELOPER_INSTALL.Click
        ' This End runs whenever jobINSTALL_PC returns, so the program closes even after the
        ' developer-only refusal.
        jobINSTALL_PC()
        End
    End Sub
    Private Sub M_DEVELOPER_TEST1_1()
        Dim U As String
        Dim P As String
        U = CU.G.U.GetT("USER", True)
        P = CU.G.U.GetT("PASWOORD", True)
        P = CU.G.AES.DECODEB64(P)
        MsgBox(U & " " & P)
    End Sub
    Private Sub M_DEVELOPER_TEST1_2()
        Dim JOB As String
        '
        JOB = "WWWSURVEYEXAMPLE_lsdb_626281_KORTETESTDEMO"
        CUTSK.FAST_RELOAD.F.ReLoad(JOB)
    End Sub
    Private Sub M_DEVELOPER_TEST1_3()
        Dim S As New CU.SEL

        ' The list is cleared first, so repeated runs pass the same six entries each time.
        TESTCOL1.Clear()
        TESTCOL1.Add("AAAAAA")
        TESTCOL1.Add("BBBBBB")
        TESTCOL1.Add("CCCCCC")
        TESTCOL1.Add("DDDDDD")
        TESTCOL1.Add("EEEEEE")
        TESTCOL1.Add("FFFFFF")
        S.ReFillList(TESTCOL1, TESTCOL2, "dag", 600)

    End Sub
    Private Sub M_DEVELOPER_TEST1_Click(sender As Object, e As EventArgs) Handles M_DEVELOPER_TEST1.Click
        ' Of the three test routines, only this one is reached from the menu.
        M_DEVELOPER_TEST1_3()

    End Sub
    Private Sub M_DEVELOPER_TESTFORM_Click(sender As Object, e As EventArgs) Handles M_DEVELOPER_TESTFORM.Click
        DEVELOPERClass.Show()
        G.MAIN.Hide()
    End Sub
    Private Sub M_DEVELOPER_HELP_Click(sender As Object, e As EventArgs) Handles M_DEVELOPER_HELP.Click
        Dim t As String
        t = "VERGELIJK TEST RESULTATEN MET SPSS (werkt enkel als er een .SPs script is"
        t = t & vbCrLf & "STAP1: maak een MIN/MAX enquete met de TEST ERIN : vul MIN/MAX in>VVEXPORT>MINMAX.csv naar LSDBroot\temp"
        t = t & vbCrLf & "STAP2: copy deze enquete en activeer MET TOKEN (maar leeg) > VVEXPORT als EMPTY.csv"
        t = t & vbCrLf & "STAP3 in admin voer genresponses uit (300) (is TEST.csv)"
        t = t & vbCrLf & "STAP4: lees deze in de lege enquete in : je hebt nu 300 random antwoorden."
        t = t & vbCrLf & "STAP5: lees deze responses in met LANLETEC en pas de TEST TOE"
        t = t & vbCrLf & "STAP6: doe in ADMIN XML>CSV: deze kun je in SPSS inlezen (TAB delimited)"
        t = t & vbCrLf & "STAP7: voor de SPSSTEST.csv in SPSS voer het .sps script uit (doe open syntax)"
        t = t & vbCrLf & "pas op:  SPSS vindt Z niet je moet de SPS files dus naar temp copieren!!!"
        t = t & vbCrLf & "in SPSS syntax: die run ALL > save as .dat (is nu comma delimited)"
        t = t & vbCrLf & "STAP8: voer in admin VERGELIJK UIT "
        MsgBox(t)
    End Sub
    Private Sub M_DEVELOPER_DTEXP_Click(sender As Object, e As EventArgs) Handles M_DEVELOPER_DTEXP.Click
        '
        ' gebruik om reports te debuggen
        If M_JOB.Tag = 2 Then
            DRAAITAFEL.Go(True)
        Else
            DRAAITAFEL.Go(False)
        End If
        DRAAITAFEL.ShowDialog()
        ' STATUS is read after the modal dialog closes. Only "RAPPORT" brings the report box to
        ' the front.
        If DRAAITAFEL.STATUS = "RAPPORT" Then
            RTF_RAPPORT.Visible = True
            RTF_RAPPORT.BringToFront()
        End If
    End Sub
    Private Sub M_LIJSTEN_Click(sender As Object, e As EventArgs) Handles M_LIJSTEN.Click
        LIJSTEN.LIJSTEN_M.M.ShowDialog()
    End Sub
    'MENU BAR : Select Merge
    Private Sub M_MERGE_Click(sender As Object, e As EventArgs) Handles M_MERGE.Click
    End Sub
    Private Sub M_MERGE_SELECT_Click(sender As Object, e As EventArgs) Handles M_MERGE_SELECT.Click
        Dim M As New CUTSK.MERGE
        M.Load()
    End Sub
    '
    Private Sub M_BACKUP_CREATE_Click(sender As Object, e As EventArgs) Handles M_BACKUP_CREATE.Click
        G.BACKUP.BACKUPjob()
    End Sub
    '
    Private Sub M_BACKUP_SELECT_Click(sender As Object, e As EventArgs) Handles M_BACKUP_SELECT.Click
        G.BACKUP.Selectjob()
    End Sub
    '
    Private Sub M_JOB_Click(sender As Object, e As EventArgs) Handles M_JOB.Click
        ' TASK_RAPP.menuOPEN shows M_JOB with Tag 2, and each click flips Tag between 2 and 1. An
        ' unset Tag leaves the menu and the report unchanged.
        If M_JOB.Tag = 2 Then
            RTF_RAPPORT.Visible = False
            M_JOB.Tag = 1
            M_JOB.Text = "naar rapport"
            Exit Sub
        End If
        If M_JOB.Tag = 1 Then
            RTF_RAPPORT.Visible = True
            RTF_RAPPORT.BringToFront()
            M_JOB.Tag = 2
            M_JOB.Text = "naar selectie"
            Exit Sub
        End If
    End Sub
    '-------------------------------------
    '
    '
    '
    Public Sub UpdateTitel()

        ' check TITLE
        Dim TS As String
        Dim TSINF As String
        Dim TFULL As String
        Dim TF As IO.FileInfo
        '
        If CU.G.P.ENQNAME = "" Then Exit Sub
        ' For example, a project named DEMO with SID 12 gives "DEMO(12)", which is then extended
        ' with the update time and any select and report names.
        TS = CU.G.P.ENQNAME & "(" & CU.G.P.ENQSID & ")"
        TFULL = CU.G.P.GetFULLNAMEinENQ("RESPONSDATA_short.TXT")
        ' An empty path adds no update part. A path to a file that does not exist adds "NOOIT"
        ' instead of a time.
        If TFULL <> "" Then
            If My.Computer.FileSystem.FileExists(TFULL) Then
                TF = My.Computer.FileSystem.GetFileInfo(TFULL)
                TSINF = "  Laatste Update: " & TF.LastWriteTime
                TS = TS & TSINF
            Else
                TS = TS & "  Laatste Update: NOOIT"
            End If
        End If
        If CurrentSelect <> "" Then
            TS = TS & " | Select: " & CurrentSelect
        End If
        If CurrentReport <> "" Then
            TS = TS & " | Rapport: " & CurrentReport
        End If
        Me.Text = TS
    End Sub
    '
    Public Sub UpdateWindow(ByVal STATUS As MENM)
        ' Clears every panel and refreshes the title before storing the new mode. Only SELECTIE
        ' and RAPPORT show anything again; other modes leave the screen empty.
        HideAll()
        UpdateTitel()
        MEN = STATUS
        Select Case STATUS
            Case MENM.SELECTIE
                DG1.Show()
            Case MENM.RAPPORT
                DG1.Show()
                RTF_RAPPORT.Show()
        End Select
    End Sub
    '
    '
    Public Sub HideAll()
        ' Covers both Verder-related buttons, the grids, the browser, the logo, the report, the
        ' chart and the DT panels. Callers then show only what their mode needs.
        butVERDER.Hide()
        butSelectLongData.Hide()
        DG1.Hide()
        DG3.Hide()
        DG_PROJECT.Hide()
        WB.Hide()
        LOGO.Hide()
        RTF_RAPPORT.Hide()
        LOGO.Hide()
        CHART_GRAPH.Hide()
        DT_WORK.Hide()
        gb_DT_VELDEN.Hide()
        gb_DT_WORK.Hide()
        '
        SelectIsVisible = False
    End Sub
    Public Sub HideMenu(ByVal hideit As Boolean)
        MH_INSTELLINGEN.Visible = Not hideit
        MH_PROJECT.Visible = Not hideit
        MH_RAPPORT.Visible = Not hideit
        MH_SELECTIE.Visible = Not hideit
        ' The admin menu appears only when the menu is being shown and the ADMIN flag is set.
        If Not hideit And CU.G.P.ADMIN Then
            MH_ADMIN.Visible = True
        Else
            MH_ADMIN.Visible = False
        End If
    End Sub
    Public Function CheckAll() As Boolean
        ' Fields are checked in order, and the first empty one produces the only message. For
        ' example, an empty USER reports USER even if PASSWORD is also empty.
        If CU.G.P.SERVERLINK = "" Then
            MsgBox("SERVERLINK is leeg")
            Return False
        End If
        If CU.G.P.USER = "" Then
            MsgBox("USER is leeg")
            Return False
        End If
        If CU.G.P.PASSWORD = "" Then
            MsgBox("PASSWORD is leeg}")
            Return False
        End If
        If CU.G.P.ENQSID = "" Then
            MsgBox("SID is leeg")
            Return False
        End If
        Return True
    End Function
    '
    '
    Public Sub UpdateSelectie()
        Dim SLOT As Integer
        Dim SELNAAM As String
        ' The array holds indices 0 to 6. Slots use 1 to 6, so index 0 stays unused.
        Dim SLOTTEXT(6) As String
        Dim X As New Xml.XmlDocument
        Dim ELIN As Xml.XmlElement
        Dim TFULL As String
        '
        For SLOT = 1 To 6
            ' The default label is "SelectieN". A slot file whose root has SELECTIENAAM becomes
            ' "SelectieN: name"; for example, slot 3 with name X gives "Selectie3: X".
            SLOTTEXT(SLOT) = "Selectie" & SLOT
            TFULL = CU.G.P.GetFULLNAMEinENQ("DRAAITABEL" & SLOT & ".XML")
            If My.Computer.FileSystem.FileExists(TFULL) Then
                ' One XmlDocument is reused for every slot, and each Load replaces its contents. A
                ' malformed slot file throws here.
                X.Load(TFULL)
                ELIN = X.DocumentElement
                If ELIN.HasAttribute("SELECTIENAAM") Then
                    SELNAAM = ELIN.GetAttribute("SELECTIENAAM")
                    SLOTTEXT(SLOT) = SLOTTEXT(SLOT) & ": " & SELNAAM
                End If
            End If
        Next
        ' The labels are written through G.MAIN, which NEW_PC sets to this form before START first
        ' calls this method.
        G.MAIN.M_SELECTIE_GO1.Text = SLOTTEXT(1)
        G.MAIN.M_SELECTIE_GO2.Text = SLOTTEXT(2)
        G.MAIN.M_SELECTIE_GO3.Text = SLOTTEXT(3)
        G.MAIN.M_SELECTIE_GO4.Text = SLOTTEXT(4)
        G.MAIN.M_SELECTIE_GO5.Text = SLOTTEXT(5)
        G.MAIN.M_SELECTIE_GO6.Text = SLOTTEXT(6)
    End Sub
    '
    Public Sub SaveLocalFile(ByVal PREAMBLE As String, ByVal TDATA As String)
        '
        ' groeps en vragen namen in ENQDIR/GROUP_EXTD_local.txt
        ' te lezen in groups form (hier kan je aanpassingen maken)
        '
        Dim TFULL As String
        '
        TFULL = CU.G.P.GetFULLNAMEinENQ(PREAMBLE & "_LOCAL.txt")
        Dim SW1 As IO.StreamWriter
        ' Append is False, so any existing file is overwritten. ASCII encoding turns each
        ' non-ASCII character into "?".
        SW1 = My.Computer.FileSystem.OpenTextFileWriter(TFULL, False, System.Text.Encoding.ASCII)
        SW1.Write(TDATA)
        SW1.Close()
    End Sub
    '
    'jobs  
    '
    Private Sub jobINSTALL_PC()
        ' Without the development environment flag, the method only shows a message and returns.
        If Not INSTALL.ISVISUALSTUDIO Then
            MsgBox("enkel voor developer")
            Exit Sub
        End If
        INSTALL.GoCreate()
        MsgBox("INSTALL DE NIEUWE VERSIE op PC / maak een copy van C:\Users\devuser\LANLETEC naar temp en hernoem LSDBPCSTICK, ZIP en copieer dan naar de website.")
        End
    End Sub
    '
    Private Sub NEW_PC()
        '
        INSTALL.INSTALLNAME = "LANLETEC"
        INSTALL.Check()    ' lees INSTALL.TXT 
        '
        '
        '
        Dim TF As String
        Dim FIL As IO.StreamReader
        TF = My.Application.Info.DirectoryPath
        ' Any path containing "LSDBPCSTICK" takes this branch, even though it also contains
        ' "\LANLETEC". Other paths come here only when they contain neither "\bin\" nor "\LANLETEC".
        If (Not TF.Contains("\bin\") And Not TF.Contains("\LANLETEC")) Or TF.Contains("LSDBPCSTICK") Then
            ' development computer
            MsgBox(TF)
            ' Drops the last 11 characters of the program folder path and uses what remains as the
            ' root folder.
            TF = TF.Substring(0, TF.Length - 11)
            G.MYROOTMAP = TF
            MsgBox("rootmap is: " & G.MYROOTMAP)
            '
            '
            '
        Else
            TF = My.Application.Info.DirectoryPath & "\ATHENA.TXT"
            FIL = My.Computer.FileSystem.OpenTextFileReader(TF)
            TF = FIL.ReadLine
            FIL.Close()
            ' Only the first line of ATHENA.TXT is read. "T" is tested before "F", so a line
            ' containing both chooses h:. A line with neither ends the program.
            If TF.Contains("T") Then
                G.MYDISK = "h:"
                G.MYROOTMAP = "h:\LSDBroot"
            ElseIf TF.Contains("F") Then
                G.MYDISK = "c:"
                TF = My.Computer.FileSystem.SpecialDirectories.MyDocuments
                G.MYROOTMAP = TF & "\LSDBroot"
            Else
                MsgBox("cannot find ATHENA parameter")
                End
            End If
            '
        End If
        '
        '
        FENVONEX.G.MYTEMP = G.MYROOTMAP & "\temp"
        '
        '
        If My.Application.CommandLineArgs.Contains("INSTALL") Then
            ' db opzoeken
            INSTALL.GoInstall()
            End
        End If
        '
        If My.Application.CommandLineArgs.Contains("INSTALL_ATHENA") Then
            ' db opzoeken
            INSTALL.GoInstall_ATHENA()
            End
        End If
        '
        If INSTALL.ISVISUALSTUDIO Then G.ISVISUALSTUDIO = True
        '
        ' pass info to others
        '
        G.MAIN = Me
        CU.G.ROOTDIR = G.MYROOTMAP
        MH_ADMIN.Visible = CU.G.P.ADMIN
        ' Menu visibility follows the stored BACKUP setting and the ADMIN, DEVELOPER and
        ' EXPERIMENTAL flags.
        M_BACKUP.Visible = CU.G.U.GetB("BACKUP", False)
        M_DEVELOPER.Visible = CU.G.P.DEVELOPER
        M_MERGE.Visible = CU.G.P.EXPERIMENTAL
        M_SELECTIE_KEY.Visible = CU.G.P.EXPERIMENTAL
        M_SELECTIE_LABEL.Visible = CU.G.P.EXPERIMENTAL
        M_LIJSTEN.Visible = CU.G.P.EXPERIMENTAL
        M_PROJECT_OLDVERSION.Visible = CU.G.P.EXPERIMENTAL
        M_PROJECT_OLDVERSION.Text = "Selecteer vorige om te vergelijken (" & CU.G.P.PREV_RDBTOTAL_DATE & ")"
        ' M_JOB stays hidden at startup. Its Tag, which M_JOB_Click toggles, begins unset.
        M_JOB.Visible = False
    End Sub
    '
    '
    Private Sub RTF_RAPPORT_MouseDown(sender As Object, e As MouseEventArgs) Handles RTF_RAPPORT.MouseDown
        ' Mouse-downs on the report box and on the DT_WORK grid are forwarded unchanged to their
        ' helpers.
        G.TASK_RAPP.RTF_RAPPORT_MouseDown(sender, e)
    End Sub
    '


    Private Sub DT_WORK_MouseDown(sender As Object, e As MouseEventArgs) Handles DT_WORK.MouseDown
        G.DT.DT_WORK_MouseDown(sender, e)
    End Sub
    '
End Class
