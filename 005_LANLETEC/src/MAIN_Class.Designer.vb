<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MAIN_Class
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MAIN_Class))
        Dim ChartArea1 As System.Windows.Forms.DataVisualization.Charting.ChartArea = New System.Windows.Forms.DataVisualization.Charting.ChartArea()
        Dim Legend1 As System.Windows.Forms.DataVisualization.Charting.Legend = New System.Windows.Forms.DataVisualization.Charting.Legend()
        Dim Series1 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.MH_INSTELLINGEN = New System.Windows.Forms.ToolStripMenuItem()
        Me.M_ENQUETE_SELECTSERVER = New System.Windows.Forms.ToolStripMenuItem()
        Me.M_ENQUETE_CHANGEUSER = New System.Windows.Forms.ToolStripMenuItem()
        Me.M_PROJECTEN_TABULARASA = New System.Windows.Forms.ToolStripMenuItem()
        Me.MH_PROJECT = New System.Windows.Forms.ToolStripMenuItem()
        Me.M_SELECT_PROJECT = New System.Windows.Forms.ToolStripMenuItem()
        Me.MH_SELECTIE = New System.Windows.Forms.ToolStripMenuItem()
        Me.M_PROJECT_LOADDATA = New System.Windows.Forms.ToolStripMenuItem()
        Me.M_SELECTIE_GO1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.M_SELECTIE_GO2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.M_SELECTIE_GO3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.M_SELECTIE_GO4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.M_SELECTIE_GO5 = New System.Windows.Forms.ToolStripMenuItem()
        Me.M_SELECTIE_GO6 = New System.Windows.Forms.ToolStripMenuItem()
        Me.HELP_SELECTIE = New System.Windows.Forms.ToolStripMenuItem()
        Me.HELP_SELECTIE_GRAFIEKEN = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.M_SELECTIE_KEY = New System.Windows.Forms.ToolStripMenuItem()
        Me.M_SELECTIE_LABEL = New System.Windows.Forms.ToolStripMenuItem()
        Me.M_PROJECT_OLDVERSION = New System.Windows.Forms.ToolStripMenuItem()
        Me.MH_RAPPORT = New System.Windows.Forms.ToolStripMenuItem()
        Me.M_RAPPORT_OPEN = New System.Windows.Forms.ToolStripMenuItem()
        Me.M_RAPPORT_REFRESHSCHERM = New System.Windows.Forms.ToolStripMenuItem()
        Me.M_RAPPORT_REFRESHDATA = New System.Windows.Forms.ToolStripMenuItem()
        Me.M_RAPPORT_SHOW = New System.Windows.Forms.ToolStripMenuItem()
        Me.HELP_RAPPORT = New System.Windows.Forms.ToolStripMenuItem()
        Me.M_RAPPORT_PRINT_GRAF = New System.Windows.Forms.ToolStripMenuItem()
        Me.MH_ADMIN = New System.Windows.Forms.ToolStripMenuItem()
        Me.M_ADMIN = New System.Windows.Forms.ToolStripMenuItem()
        Me.MH_QUIT = New System.Windows.Forms.ToolStripMenuItem()
        Me.M_HELP = New System.Windows.Forms.ToolStripMenuItem()
        Me.QUICKHELP = New System.Windows.Forms.ToolStripMenuItem()
        Me.M_BACKUP = New System.Windows.Forms.ToolStripMenuItem()
        Me.M_BACKUP_CREATE = New System.Windows.Forms.ToolStripMenuItem()
        Me.M_BACKUP_SELECT = New System.Windows.Forms.ToolStripMenuItem()
        Me.M_DEVELOPER = New System.Windows.Forms.ToolStripMenuItem()
        Me.M_DEVELOPER_INSTALL = New System.Windows.Forms.ToolStripMenuItem()
        Me.M_DEVELOPER_TEST1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.M_DEVELOPER_TESTFORM = New System.Windows.Forms.ToolStripMenuItem()
        Me.M_DEVELOPER_HELP = New System.Windows.Forms.ToolStripMenuItem()
        Me.M_DEVELOPER_DTEXP = New System.Windows.Forms.ToolStripMenuItem()
        Me.M_JOB = New System.Windows.Forms.ToolStripMenuItem()
        Me.M_LIJSTEN = New System.Windows.Forms.ToolStripMenuItem()
        Me.M_MERGE = New System.Windows.Forms.ToolStripMenuItem()
        Me.M_MERGE_SELECT = New System.Windows.Forms.ToolStripMenuItem()
        Me.DG3 = New System.Windows.Forms.DataGridView()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.butVERDER = New System.Windows.Forms.Button()
        Me.DG_PROJECT = New System.Windows.Forms.DataGridView()
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.WB = New System.Windows.Forms.WebBrowser()
        Me.DG1 = New System.Windows.Forms.DataGridView()
        Me.DataGridViewTextBoxColumn3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.LOGO = New System.Windows.Forms.PictureBox()
        Me.CHART_GRAPH = New System.Windows.Forms.DataVisualization.Charting.Chart()
        Me.MES1 = New System.Windows.Forms.Label()
        Me.MES2 = New System.Windows.Forms.Label()
        Me.DT_WORK = New System.Windows.Forms.DataGridView()
        Me.DataGridViewTextBoxColumn4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.gb_DT_VELDEN = New System.Windows.Forms.GroupBox()
        Me.butNAAM = New System.Windows.Forms.Button()
        Me.butLIJNGRAFIEK = New System.Windows.Forms.Button()
        Me.butBARCHART = New System.Windows.Forms.Button()
        Me.gb_DT_KOLOMMEN = New System.Windows.Forms.GroupBox()
        Me.pan_DT_KOLOMMEN = New System.Windows.Forms.Panel()
        Me.gb_DT_RIJLABELS = New System.Windows.Forms.GroupBox()
        Me.pan_DT_RIJLABELS = New System.Windows.Forms.Panel()
        Me.pan_DT_VELDEN = New System.Windows.Forms.Panel()
        Me.but_DT_VELDEN_SELECT_SCHAAL = New System.Windows.Forms.Button()
        Me.but_DT_VELDEN_SELECT_ALL = New System.Windows.Forms.Button()
        Me.gb_DT_WORK = New System.Windows.Forms.GroupBox()
        Me.RTF_RAPPORT = New System.Windows.Forms.RichTextBox()
        Me.butSelectLongData = New System.Windows.Forms.Button()
        Me.MenuStrip1.SuspendLayout()
        CType(Me.DG3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DG_PROJECT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DG1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LOGO, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CHART_GRAPH, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DT_WORK, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gb_DT_VELDEN.SuspendLayout()
        Me.gb_DT_KOLOMMEN.SuspendLayout()
        Me.gb_DT_RIJLABELS.SuspendLayout()
        Me.gb_DT_WORK.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MH_INSTELLINGEN, Me.MH_PROJECT, Me.MH_SELECTIE, Me.MH_RAPPORT, Me.MH_ADMIN, Me.MH_QUIT, Me.M_HELP, Me.M_BACKUP, Me.M_DEVELOPER, Me.M_JOB, Me.M_LIJSTEN, Me.M_MERGE})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Padding = New System.Windows.Forms.Padding(4, 2, 0, 2)
        Me.MenuStrip1.Size = New System.Drawing.Size(1064, 24)
        Me.MenuStrip1.TabIndex = 90
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'MH_INSTELLINGEN
        '
        Me.MH_INSTELLINGEN.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.M_ENQUETE_SELECTSERVER, Me.M_ENQUETE_CHANGEUSER, Me.M_PROJECTEN_TABULARASA})
        Me.MH_INSTELLINGEN.Name = "MH_INSTELLINGEN"
        Me.MH_INSTELLINGEN.Size = New System.Drawing.Size(117, 20)
        Me.MH_INSTELLINGEN.Text = "Server-instellingen"
        '
        'M_ENQUETE_SELECTSERVER
        '
        Me.M_ENQUETE_SELECTSERVER.Name = "M_ENQUETE_SELECTSERVER"
        Me.M_ENQUETE_SELECTSERVER.Size = New System.Drawing.Size(370, 22)
        Me.M_ENQUETE_SELECTSERVER.Text = "Selecteer / verander LimeSurvey platform"
        Me.M_ENQUETE_SELECTSERVER.ToolTipText = "Selecteerhet gewenste Limesurvey platform"
        '
        'M_ENQUETE_CHANGEUSER
        '
        Me.M_ENQUETE_CHANGEUSER.Name = "M_ENQUETE_CHANGEUSER"
        Me.M_ENQUETE_CHANGEUSER.Size = New System.Drawing.Size(370, 22)
        Me.M_ENQUETE_CHANGEUSER.Text = "Selecteer / verander gebruikersnaam"
        Me.M_ENQUETE_CHANGEUSER.ToolTipText = "Geef uw (Limesurvey) gebruikersnaam en paswoord in"
        '
        'M_PROJECTEN_TABULARASA
        '
        Me.M_PROJECTEN_TABULARASA.Name = "M_PROJECTEN_TABULARASA"
        Me.M_PROJECTEN_TABULARASA.Size = New System.Drawing.Size(370, 22)
        Me.M_PROJECTEN_TABULARASA.Text = "Verwijder alle gegevens, geselecteerde testen en normen"
        Me.M_PROJECTEN_TABULARASA.ToolTipText = "veeg alles uit"
        '
        'MH_PROJECT
        '
        Me.MH_PROJECT.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.M_SELECT_PROJECT})
        Me.MH_PROJECT.Name = "MH_PROJECT"
        Me.MH_PROJECT.Size = New System.Drawing.Size(69, 20)
        Me.MH_PROJECT.Text = "Projecten"
        '
        'M_SELECT_PROJECT
        '
        Me.M_SELECT_PROJECT.Name = "M_SELECT_PROJECT"
        Me.M_SELECT_PROJECT.Size = New System.Drawing.Size(202, 22)
        Me.M_SELECT_PROJECT.Text = "Select / verander Project"
        Me.M_SELECT_PROJECT.ToolTipText = "Selecteerhet project voor verdere verwerking"
        '
        'MH_SELECTIE
        '
        Me.MH_SELECTIE.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.M_PROJECT_LOADDATA, Me.M_SELECTIE_GO1, Me.M_SELECTIE_GO2, Me.M_SELECTIE_GO3, Me.M_SELECTIE_GO4, Me.M_SELECTIE_GO5, Me.M_SELECTIE_GO6, Me.HELP_SELECTIE, Me.HELP_SELECTIE_GRAFIEKEN, Me.ToolStripSeparator1, Me.M_SELECTIE_KEY, Me.M_SELECTIE_LABEL, Me.M_PROJECT_OLDVERSION})
        Me.MH_SELECTIE.Name = "MH_SELECTIE"
        Me.MH_SELECTIE.Size = New System.Drawing.Size(59, 20)
        Me.MH_SELECTIE.Text = "Selectie"
        '
        'M_PROJECT_LOADDATA
        '
        Me.M_PROJECT_LOADDATA.Name = "M_PROJECT_LOADDATA"
        Me.M_PROJECT_LOADDATA.Size = New System.Drawing.Size(251, 22)
        Me.M_PROJECT_LOADDATA.Text = "Laad/herlaad project database"
        Me.M_PROJECT_LOADDATA.ToolTipText = "Alle data (tabel) voor één enquete wordt lokaal opgeslagen voor verdfere (offlin" & _
    "e) verwerking"
        '
        'M_SELECTIE_GO1
        '
        Me.M_SELECTIE_GO1.Name = "M_SELECTIE_GO1"
        Me.M_SELECTIE_GO1.Size = New System.Drawing.Size(251, 22)
        Me.M_SELECTIE_GO1.Text = "Selectie1"
        '
        'M_SELECTIE_GO2
        '
        Me.M_SELECTIE_GO2.Name = "M_SELECTIE_GO2"
        Me.M_SELECTIE_GO2.Size = New System.Drawing.Size(251, 22)
        Me.M_SELECTIE_GO2.Text = "Selectie2"
        '
        'M_SELECTIE_GO3
        '
        Me.M_SELECTIE_GO3.Name = "M_SELECTIE_GO3"
        Me.M_SELECTIE_GO3.Size = New System.Drawing.Size(251, 22)
        Me.M_SELECTIE_GO3.Text = "Selectie3"
        '
        'M_SELECTIE_GO4
        '
        Me.M_SELECTIE_GO4.Name = "M_SELECTIE_GO4"
        Me.M_SELECTIE_GO4.Size = New System.Drawing.Size(251, 22)
        Me.M_SELECTIE_GO4.Text = "Selectie4"
        '
        'M_SELECTIE_GO5
        '
        Me.M_SELECTIE_GO5.Name = "M_SELECTIE_GO5"
        Me.M_SELECTIE_GO5.Size = New System.Drawing.Size(251, 22)
        Me.M_SELECTIE_GO5.Text = "Selectie5"
        '
        'M_SELECTIE_GO6
        '
        Me.M_SELECTIE_GO6.Name = "M_SELECTIE_GO6"
        Me.M_SELECTIE_GO6.Size = New System.Drawing.Size(251, 22)
        Me.M_SELECTIE_GO6.Text = "Selectie6"
        '
        'HELP_SELECTIE
        '
        Me.HELP_SELECTIE.Name = "HELP_SELECTIE"
        Me.HELP_SELECTIE.Size = New System.Drawing.Size(251, 22)
        Me.HELP_SELECTIE.Text = "HELP"
        Me.HELP_SELECTIE.ToolTipText = "klik op een GO om uit te voeren, klik op GO (met SHIFT ingedrukt) om in te stell" & _
    "en"
        '
        'HELP_SELECTIE_GRAFIEKEN
        '
        Me.HELP_SELECTIE_GRAFIEKEN.Name = "HELP_SELECTIE_GRAFIEKEN"
        Me.HELP_SELECTIE_GRAFIEKEN.Size = New System.Drawing.Size(251, 22)
        Me.HELP_SELECTIE_GRAFIEKEN.Text = "HELP Grafieken"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(248, 6)
        '
        'M_SELECTIE_KEY
        '
        Me.M_SELECTIE_KEY.Name = "M_SELECTIE_KEY"
        Me.M_SELECTIE_KEY.Size = New System.Drawing.Size(251, 22)
        Me.M_SELECTIE_KEY.Text = "Select KEY voor deze enquete"
        '
        'M_SELECTIE_LABEL
        '
        Me.M_SELECTIE_LABEL.Name = "M_SELECTIE_LABEL"
        Me.M_SELECTIE_LABEL.Size = New System.Drawing.Size(251, 22)
        Me.M_SELECTIE_LABEL.Text = "Select LABEL voor deze enquete"
        '
        'M_PROJECT_OLDVERSION
        '
        Me.M_PROJECT_OLDVERSION.Name = "M_PROJECT_OLDVERSION"
        Me.M_PROJECT_OLDVERSION.Size = New System.Drawing.Size(251, 22)
        Me.M_PROJECT_OLDVERSION.Text = "Selecteer vorige om te vergelijken"
        '
        'MH_RAPPORT
        '
        Me.MH_RAPPORT.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.M_RAPPORT_OPEN, Me.M_RAPPORT_REFRESHSCHERM, Me.M_RAPPORT_REFRESHDATA, Me.M_RAPPORT_SHOW, Me.HELP_RAPPORT, Me.M_RAPPORT_PRINT_GRAF})
        Me.MH_RAPPORT.Name = "MH_RAPPORT"
        Me.MH_RAPPORT.Size = New System.Drawing.Size(61, 20)
        Me.MH_RAPPORT.Text = "Rapport"
        '
        'M_RAPPORT_OPEN
        '
        Me.M_RAPPORT_OPEN.Name = "M_RAPPORT_OPEN"
        Me.M_RAPPORT_OPEN.Size = New System.Drawing.Size(148, 22)
        Me.M_RAPPORT_OPEN.Text = "Open Rapport"
        '
        'M_RAPPORT_REFRESHSCHERM
        '
        Me.M_RAPPORT_REFRESHSCHERM.Name = "M_RAPPORT_REFRESHSCHERM"
        Me.M_RAPPORT_REFRESHSCHERM.Size = New System.Drawing.Size(148, 22)
        Me.M_RAPPORT_REFRESHSCHERM.Text = "Refresh Scherm"
        Me.M_RAPPORT_REFRESHSCHERM.Visible = False
        '
        'M_RAPPORT_REFRESHDATA
        '
        Me.M_RAPPORT_REFRESHDATA.Name = "M_RAPPORT_REFRESHDATA"
        Me.M_RAPPORT_REFRESHDATA.Size = New System.Drawing.Size(148, 22)
        Me.M_RAPPORT_REFRESHDATA.Text = "Refresh data"
        Me.M_RAPPORT_REFRESHDATA.Visible = False
        '
        'M_RAPPORT_SHOW
        '
        Me.M_RAPPORT_SHOW.Name = "M_RAPPORT_SHOW"
        Me.M_RAPPORT_SHOW.Size = New System.Drawing.Size(148, 22)
        Me.M_RAPPORT_SHOW.Text = "Show Rapport"
        Me.M_RAPPORT_SHOW.Visible = False
        '
        'HELP_RAPPORT
        '
        Me.HELP_RAPPORT.Name = "HELP_RAPPORT"
        Me.HELP_RAPPORT.Size = New System.Drawing.Size(148, 22)
        Me.HELP_RAPPORT.Text = "Help"
        '
        'M_RAPPORT_PRINT_GRAF
        '
        Me.M_RAPPORT_PRINT_GRAF.Name = "M_RAPPORT_PRINT_GRAF"
        Me.M_RAPPORT_PRINT_GRAF.Size = New System.Drawing.Size(148, 22)
        Me.M_RAPPORT_PRINT_GRAF.Text = "Print Grafiek"
        '
        'MH_ADMIN
        '
        Me.MH_ADMIN.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.M_ADMIN})
        Me.MH_ADMIN.Name = "MH_ADMIN"
        Me.MH_ADMIN.Size = New System.Drawing.Size(58, 20)
        Me.MH_ADMIN.Text = "ADMIN"
        '
        'M_ADMIN
        '
        Me.M_ADMIN.Name = "M_ADMIN"
        Me.M_ADMIN.Size = New System.Drawing.Size(137, 22)
        Me.M_ADMIN.Text = "Setup Script"
        '
        'MH_QUIT
        '
        Me.MH_QUIT.Name = "MH_QUIT"
        Me.MH_QUIT.Size = New System.Drawing.Size(66, 20)
        Me.MH_QUIT.Text = "Afsluiten"
        '
        'M_HELP
        '
        Me.M_HELP.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.QUICKHELP})
        Me.M_HELP.Name = "M_HELP"
        Me.M_HELP.Size = New System.Drawing.Size(44, 20)
        Me.M_HELP.Text = "Help"
        '
        'QUICKHELP
        '
        Me.QUICKHELP.Name = "QUICKHELP"
        Me.QUICKHELP.Size = New System.Drawing.Size(99, 22)
        Me.QUICKHELP.Text = "Help"
        '
        'M_BACKUP
        '
        Me.M_BACKUP.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.M_BACKUP_CREATE, Me.M_BACKUP_SELECT})
        Me.M_BACKUP.Name = "M_BACKUP"
        Me.M_BACKUP.Size = New System.Drawing.Size(58, 20)
        Me.M_BACKUP.Text = "Backup"
        '
        'M_BACKUP_CREATE
        '
        Me.M_BACKUP_CREATE.Name = "M_BACKUP_CREATE"
        Me.M_BACKUP_CREATE.Size = New System.Drawing.Size(144, 22)
        Me.M_BACKUP_CREATE.Text = "MaakBackup"
        '
        'M_BACKUP_SELECT
        '
        Me.M_BACKUP_SELECT.Name = "M_BACKUP_SELECT"
        Me.M_BACKUP_SELECT.Size = New System.Drawing.Size(144, 22)
        Me.M_BACKUP_SELECT.Text = "SelectBackup"
        '
        'M_DEVELOPER
        '
        Me.M_DEVELOPER.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.M_DEVELOPER_INSTALL, Me.M_DEVELOPER_TEST1, Me.M_DEVELOPER_TESTFORM, Me.M_DEVELOPER_HELP, Me.M_DEVELOPER_DTEXP})
        Me.M_DEVELOPER.Name = "M_DEVELOPER"
        Me.M_DEVELOPER.Size = New System.Drawing.Size(81, 20)
        Me.M_DEVELOPER.Text = "DEVELOPER"
        '
        'M_DEVELOPER_INSTALL
        '
        Me.M_DEVELOPER_INSTALL.Name = "M_DEVELOPER_INSTALL"
        Me.M_DEVELOPER_INSTALL.Size = New System.Drawing.Size(212, 22)
        Me.M_DEVELOPER_INSTALL.Text = "INSTALL"
        '
        'M_DEVELOPER_TEST1
        '
        Me.M_DEVELOPER_TEST1.Name = "M_DEVELOPER_TEST1"
        Me.M_DEVELOPER_TEST1.Size = New System.Drawing.Size(212, 22)
        Me.M_DEVELOPER_TEST1.Text = "TESTCSHARP"
        '
        'M_DEVELOPER_TESTFORM
        '
        Me.M_DEVELOPER_TESTFORM.Name = "M_DEVELOPER_TESTFORM"
        Me.M_DEVELOPER_TESTFORM.Size = New System.Drawing.Size(212, 22)
        Me.M_DEVELOPER_TESTFORM.Text = "ShowTestForm"
        '
        'M_DEVELOPER_HELP
        '
        Me.M_DEVELOPER_HELP.Name = "M_DEVELOPER_HELP"
        Me.M_DEVELOPER_HELP.Size = New System.Drawing.Size(212, 22)
        Me.M_DEVELOPER_HELP.Text = "HELP TEST"
        '
        'M_DEVELOPER_DTEXP
        '
        Me.M_DEVELOPER_DTEXP.Name = "M_DEVELOPER_DTEXP"
        Me.M_DEVELOPER_DTEXP.Size = New System.Drawing.Size(212, 22)
        Me.M_DEVELOPER_DTEXP.Text = "DRAAITAFEL EXPERIMENT"
        '
        'M_JOB
        '
        Me.M_JOB.Name = "M_JOB"
        Me.M_JOB.Size = New System.Drawing.Size(39, 20)
        Me.M_JOB.Text = "JOB"
        '
        'M_LIJSTEN
        '
        Me.M_LIJSTEN.Name = "M_LIJSTEN"
        Me.M_LIJSTEN.Size = New System.Drawing.Size(78, 20)
        Me.M_LIJSTEN.Text = "NaarLijsten"
        '
        'M_MERGE
        '
        Me.M_MERGE.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.M_MERGE_SELECT})
        Me.M_MERGE.Name = "M_MERGE"
        Me.M_MERGE.Size = New System.Drawing.Size(130, 20)
        Me.M_MERGE.Text = "Select/Update Merge"
        '
        'M_MERGE_SELECT
        '
        Me.M_MERGE_SELECT.Name = "M_MERGE_SELECT"
        Me.M_MERGE_SELECT.Size = New System.Drawing.Size(182, 22)
        Me.M_MERGE_SELECT.Text = "Select Deel enquetes"
        '
        'DG3
        '
        Me.DG3.AllowUserToAddRows = False
        Me.DG3.AllowUserToDeleteRows = False
        Me.DG3.AllowUserToResizeRows = False
        Me.DG3.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DG3.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn1})
        Me.DG3.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.DG3.Location = New System.Drawing.Point(418, 25)
        Me.DG3.Margin = New System.Windows.Forms.Padding(2)
        Me.DG3.Name = "DG3"
        Me.DG3.RowHeadersVisible = False
        Me.DG3.RowTemplate.Height = 24
        Me.DG3.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.DG3.Size = New System.Drawing.Size(114, 53)
        Me.DG3.TabIndex = 163
        Me.DG3.Visible = False
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.HeaderText = "Column1"
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        '
        'butVERDER
        '
        Me.butVERDER.Location = New System.Drawing.Point(11, 26)
        Me.butVERDER.Margin = New System.Windows.Forms.Padding(2)
        Me.butVERDER.Name = "butVERDER"
        Me.butVERDER.Size = New System.Drawing.Size(91, 23)
        Me.butVERDER.TabIndex = 164
        Me.butVERDER.Text = "Verder"
        Me.butVERDER.UseVisualStyleBackColor = True
        Me.butVERDER.Visible = False
        '
        'DG_PROJECT
        '
        Me.DG_PROJECT.AllowUserToAddRows = False
        Me.DG_PROJECT.AllowUserToResizeRows = False
        Me.DG_PROJECT.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DG_PROJECT.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn2})
        Me.DG_PROJECT.Location = New System.Drawing.Point(548, 25)
        Me.DG_PROJECT.Margin = New System.Windows.Forms.Padding(2)
        Me.DG_PROJECT.Name = "DG_PROJECT"
        Me.DG_PROJECT.RowHeadersVisible = False
        Me.DG_PROJECT.RowTemplate.Height = 24
        Me.DG_PROJECT.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.DG_PROJECT.Size = New System.Drawing.Size(118, 53)
        Me.DG_PROJECT.TabIndex = 165
        Me.DG_PROJECT.Visible = False
        '
        'DataGridViewTextBoxColumn2
        '
        Me.DataGridViewTextBoxColumn2.HeaderText = "Column1"
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        '
        'WB
        '
        Me.WB.Location = New System.Drawing.Point(670, 25)
        Me.WB.Margin = New System.Windows.Forms.Padding(2)
        Me.WB.MinimumSize = New System.Drawing.Size(15, 16)
        Me.WB.Name = "WB"
        Me.WB.Size = New System.Drawing.Size(123, 117)
        Me.WB.TabIndex = 166
        Me.WB.Url = New System.Uri("", System.UriKind.Relative)
        Me.WB.Visible = False
        '
        'DG1
        '
        Me.DG1.AllowUserToAddRows = False
        Me.DG1.AllowUserToDeleteRows = False
        Me.DG1.AllowUserToResizeRows = False
        Me.DG1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DG1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn3})
        Me.DG1.Location = New System.Drawing.Point(148, 25)
        Me.DG1.Margin = New System.Windows.Forms.Padding(2)
        Me.DG1.Name = "DG1"
        Me.DG1.RowHeadersVisible = False
        Me.DG1.RowTemplate.Height = 24
        Me.DG1.Size = New System.Drawing.Size(117, 53)
        Me.DG1.TabIndex = 167
        Me.DG1.Visible = False
        '
        'DataGridViewTextBoxColumn3
        '
        Me.DataGridViewTextBoxColumn3.HeaderText = "Column1"
        Me.DataGridViewTextBoxColumn3.Name = "DataGridViewTextBoxColumn3"
        '
        'LOGO
        '
        Me.LOGO.BackColor = System.Drawing.Color.White
        Me.LOGO.BackgroundImage = CType(resources.GetObject("LOGO.BackgroundImage"), System.Drawing.Image)
        Me.LOGO.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.LOGO.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LOGO.Image = CType(resources.GetObject("LOGO.Image"), System.Drawing.Image)
        Me.LOGO.InitialImage = CType(resources.GetObject("LOGO.InitialImage"), System.Drawing.Image)
        Me.LOGO.Location = New System.Drawing.Point(20, 91)
        Me.LOGO.Margin = New System.Windows.Forms.Padding(2)
        Me.LOGO.Name = "LOGO"
        Me.LOGO.Size = New System.Drawing.Size(234, 96)
        Me.LOGO.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.LOGO.TabIndex = 173
        Me.LOGO.TabStop = False
        '
        'CHART_GRAPH
        '
        ChartArea1.Name = "ChartArea1"
        Me.CHART_GRAPH.ChartAreas.Add(ChartArea1)
        Legend1.Name = "Legend1"
        Me.CHART_GRAPH.Legends.Add(Legend1)
        Me.CHART_GRAPH.Location = New System.Drawing.Point(794, 25)
        Me.CHART_GRAPH.Margin = New System.Windows.Forms.Padding(2)
        Me.CHART_GRAPH.Name = "CHART_GRAPH"
        Series1.ChartArea = "ChartArea1"
        Series1.Legend = "Legend1"
        Series1.Name = "Series1"
        Me.CHART_GRAPH.Series.Add(Series1)
        Me.CHART_GRAPH.Size = New System.Drawing.Size(92, 116)
        Me.CHART_GRAPH.TabIndex = 174
        Me.CHART_GRAPH.Text = "Chart1"
        Me.CHART_GRAPH.Visible = False
        '
        'MES1
        '
        Me.MES1.AutoSize = True
        Me.MES1.Location = New System.Drawing.Point(7, 50)
        Me.MES1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.MES1.Name = "MES1"
        Me.MES1.Size = New System.Drawing.Size(39, 13)
        Me.MES1.TabIndex = 176
        Me.MES1.Text = "Label1"
        Me.MES1.Visible = False
        '
        'MES2
        '
        Me.MES2.AutoSize = True
        Me.MES2.Location = New System.Drawing.Point(62, 50)
        Me.MES2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.MES2.Name = "MES2"
        Me.MES2.Size = New System.Drawing.Size(39, 13)
        Me.MES2.TabIndex = 177
        Me.MES2.Text = "Label1"
        Me.MES2.Visible = False
        '
        'DT_WORK
        '
        Me.DT_WORK.AllowUserToAddRows = False
        Me.DT_WORK.AllowUserToDeleteRows = False
        Me.DT_WORK.AllowUserToResizeRows = False
        Me.DT_WORK.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DT_WORK.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn4})
        Me.DT_WORK.Location = New System.Drawing.Point(4, 17)
        Me.DT_WORK.Margin = New System.Windows.Forms.Padding(2)
        Me.DT_WORK.Name = "DT_WORK"
        Me.DT_WORK.RowHeadersVisible = False
        Me.DT_WORK.RowTemplate.Height = 24
        Me.DT_WORK.Size = New System.Drawing.Size(117, 53)
        Me.DT_WORK.TabIndex = 178
        Me.DT_WORK.Visible = False
        '
        'DataGridViewTextBoxColumn4
        '
        Me.DataGridViewTextBoxColumn4.HeaderText = "Column1"
        Me.DataGridViewTextBoxColumn4.Name = "DataGridViewTextBoxColumn4"
        '
        'gb_DT_VELDEN
        '
        Me.gb_DT_VELDEN.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.gb_DT_VELDEN.Controls.Add(Me.butNAAM)
        Me.gb_DT_VELDEN.Controls.Add(Me.butLIJNGRAFIEK)
        Me.gb_DT_VELDEN.Controls.Add(Me.butBARCHART)
        Me.gb_DT_VELDEN.Controls.Add(Me.gb_DT_KOLOMMEN)
        Me.gb_DT_VELDEN.Controls.Add(Me.gb_DT_RIJLABELS)
        Me.gb_DT_VELDEN.Controls.Add(Me.pan_DT_VELDEN)
        Me.gb_DT_VELDEN.Controls.Add(Me.but_DT_VELDEN_SELECT_SCHAAL)
        Me.gb_DT_VELDEN.Controls.Add(Me.but_DT_VELDEN_SELECT_ALL)
        Me.gb_DT_VELDEN.Location = New System.Drawing.Point(352, 147)
        Me.gb_DT_VELDEN.Margin = New System.Windows.Forms.Padding(2)
        Me.gb_DT_VELDEN.Name = "gb_DT_VELDEN"
        Me.gb_DT_VELDEN.Padding = New System.Windows.Forms.Padding(2)
        Me.gb_DT_VELDEN.Size = New System.Drawing.Size(373, 268)
        Me.gb_DT_VELDEN.TabIndex = 180
        Me.gb_DT_VELDEN.TabStop = False
        Me.gb_DT_VELDEN.Text = "Lijst met draaitabel velden"
        Me.gb_DT_VELDEN.Visible = False
        '
        'butNAAM
        '
        Me.butNAAM.Location = New System.Drawing.Point(4, 206)
        Me.butNAAM.Margin = New System.Windows.Forms.Padding(2)
        Me.butNAAM.Name = "butNAAM"
        Me.butNAAM.Size = New System.Drawing.Size(310, 20)
        Me.butNAAM.TabIndex = 187
        Me.butNAAM.Text = "Geef deze selectie een naam"
        Me.butNAAM.UseVisualStyleBackColor = True
        '
        'butLIJNGRAFIEK
        '
        Me.butLIJNGRAFIEK.Location = New System.Drawing.Point(172, 236)
        Me.butLIJNGRAFIEK.Margin = New System.Windows.Forms.Padding(2)
        Me.butLIJNGRAFIEK.Name = "butLIJNGRAFIEK"
        Me.butLIJNGRAFIEK.Size = New System.Drawing.Size(142, 20)
        Me.butLIJNGRAFIEK.TabIndex = 186
        Me.butLIJNGRAFIEK.Text = "Lijn grafiek"
        Me.butLIJNGRAFIEK.UseVisualStyleBackColor = True
        '
        'butBARCHART
        '
        Me.butBARCHART.Location = New System.Drawing.Point(4, 236)
        Me.butBARCHART.Margin = New System.Windows.Forms.Padding(2)
        Me.butBARCHART.Name = "butBARCHART"
        Me.butBARCHART.Size = New System.Drawing.Size(142, 20)
        Me.butBARCHART.TabIndex = 185
        Me.butBARCHART.Text = "Bar Chart"
        Me.butBARCHART.UseVisualStyleBackColor = True
        '
        'gb_DT_KOLOMMEN
        '
        Me.gb_DT_KOLOMMEN.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.gb_DT_KOLOMMEN.Controls.Add(Me.pan_DT_KOLOMMEN)
        Me.gb_DT_KOLOMMEN.Location = New System.Drawing.Point(172, 120)
        Me.gb_DT_KOLOMMEN.Margin = New System.Windows.Forms.Padding(2)
        Me.gb_DT_KOLOMMEN.Name = "gb_DT_KOLOMMEN"
        Me.gb_DT_KOLOMMEN.Padding = New System.Windows.Forms.Padding(2)
        Me.gb_DT_KOLOMMEN.Size = New System.Drawing.Size(164, 69)
        Me.gb_DT_KOLOMMEN.TabIndex = 184
        Me.gb_DT_KOLOMMEN.TabStop = False
        Me.gb_DT_KOLOMMEN.Text = "Kolommen"
        '
        'pan_DT_KOLOMMEN
        '
        Me.pan_DT_KOLOMMEN.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pan_DT_KOLOMMEN.Location = New System.Drawing.Point(4, 17)
        Me.pan_DT_KOLOMMEN.Margin = New System.Windows.Forms.Padding(2)
        Me.pan_DT_KOLOMMEN.Name = "pan_DT_KOLOMMEN"
        Me.pan_DT_KOLOMMEN.Size = New System.Drawing.Size(45, 52)
        Me.pan_DT_KOLOMMEN.TabIndex = 0
        '
        'gb_DT_RIJLABELS
        '
        Me.gb_DT_RIJLABELS.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.gb_DT_RIJLABELS.Controls.Add(Me.pan_DT_RIJLABELS)
        Me.gb_DT_RIJLABELS.Location = New System.Drawing.Point(4, 120)
        Me.gb_DT_RIJLABELS.Margin = New System.Windows.Forms.Padding(2)
        Me.gb_DT_RIJLABELS.Name = "gb_DT_RIJLABELS"
        Me.gb_DT_RIJLABELS.Padding = New System.Windows.Forms.Padding(2)
        Me.gb_DT_RIJLABELS.Size = New System.Drawing.Size(150, 81)
        Me.gb_DT_RIJLABELS.TabIndex = 183
        Me.gb_DT_RIJLABELS.TabStop = False
        Me.gb_DT_RIJLABELS.Text = "Rijlabel"
        '
        'pan_DT_RIJLABELS
        '
        Me.pan_DT_RIJLABELS.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pan_DT_RIJLABELS.Location = New System.Drawing.Point(4, 17)
        Me.pan_DT_RIJLABELS.Margin = New System.Windows.Forms.Padding(2)
        Me.pan_DT_RIJLABELS.Name = "pan_DT_RIJLABELS"
        Me.pan_DT_RIJLABELS.Size = New System.Drawing.Size(45, 52)
        Me.pan_DT_RIJLABELS.TabIndex = 1
        '
        'pan_DT_VELDEN
        '
        Me.pan_DT_VELDEN.AutoScroll = True
        Me.pan_DT_VELDEN.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.pan_DT_VELDEN.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pan_DT_VELDEN.Location = New System.Drawing.Point(4, 68)
        Me.pan_DT_VELDEN.Margin = New System.Windows.Forms.Padding(2)
        Me.pan_DT_VELDEN.Name = "pan_DT_VELDEN"
        Me.pan_DT_VELDEN.Size = New System.Drawing.Size(76, 37)
        Me.pan_DT_VELDEN.TabIndex = 181
        '
        'but_DT_VELDEN_SELECT_SCHAAL
        '
        Me.but_DT_VELDEN_SELECT_SCHAAL.Location = New System.Drawing.Point(4, 43)
        Me.but_DT_VELDEN_SELECT_SCHAAL.Margin = New System.Windows.Forms.Padding(2)
        Me.but_DT_VELDEN_SELECT_SCHAAL.Name = "but_DT_VELDEN_SELECT_SCHAAL"
        Me.but_DT_VELDEN_SELECT_SCHAAL.Size = New System.Drawing.Size(160, 20)
        Me.but_DT_VELDEN_SELECT_SCHAAL.TabIndex = 182
        Me.but_DT_VELDEN_SELECT_SCHAAL.Text = "Select op (sub) schaal niveau"
        Me.but_DT_VELDEN_SELECT_SCHAAL.UseVisualStyleBackColor = True
        '
        'but_DT_VELDEN_SELECT_ALL
        '
        Me.but_DT_VELDEN_SELECT_ALL.Location = New System.Drawing.Point(4, 18)
        Me.but_DT_VELDEN_SELECT_ALL.Margin = New System.Windows.Forms.Padding(2)
        Me.but_DT_VELDEN_SELECT_ALL.Name = "but_DT_VELDEN_SELECT_ALL"
        Me.but_DT_VELDEN_SELECT_ALL.Size = New System.Drawing.Size(160, 20)
        Me.but_DT_VELDEN_SELECT_ALL.TabIndex = 181
        Me.but_DT_VELDEN_SELECT_ALL.Text = "Select op item niveau"
        Me.but_DT_VELDEN_SELECT_ALL.UseVisualStyleBackColor = True
        '
        'gb_DT_WORK
        '
        Me.gb_DT_WORK.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.gb_DT_WORK.Controls.Add(Me.DT_WORK)
        Me.gb_DT_WORK.Location = New System.Drawing.Point(34, 437)
        Me.gb_DT_WORK.Margin = New System.Windows.Forms.Padding(2)
        Me.gb_DT_WORK.Name = "gb_DT_WORK"
        Me.gb_DT_WORK.Padding = New System.Windows.Forms.Padding(2)
        Me.gb_DT_WORK.Size = New System.Drawing.Size(740, 110)
        Me.gb_DT_WORK.TabIndex = 181
        Me.gb_DT_WORK.TabStop = False
        Me.gb_DT_WORK.Text = "Draaitabel: klik op de gekleurde velden om de waarde van rijlabels of kolommen te " & _
    "veranderen"
        Me.gb_DT_WORK.Visible = False
        '
        'RTF_RAPPORT
        '
        Me.RTF_RAPPORT.Location = New System.Drawing.Point(745, 158)
        Me.RTF_RAPPORT.Margin = New System.Windows.Forms.Padding(2)
        Me.RTF_RAPPORT.Name = "RTF_RAPPORT"
        Me.RTF_RAPPORT.Size = New System.Drawing.Size(76, 79)
        Me.RTF_RAPPORT.TabIndex = 182
        Me.RTF_RAPPORT.Text = ""
        Me.RTF_RAPPORT.Visible = False
        '
        'butSelectLongData
        '
        Me.butSelectLongData.Location = New System.Drawing.Point(106, 26)
        Me.butSelectLongData.Margin = New System.Windows.Forms.Padding(2)
        Me.butSelectLongData.Name = "butSelectLongData"
        Me.butSelectLongData.Size = New System.Drawing.Size(383, 23)
        Me.butSelectLongData.TabIndex = 183
        Me.butSelectLongData.Text = "Selecteer velden met volledige antwoorden"
        Me.butSelectLongData.UseVisualStyleBackColor = True
        Me.butSelectLongData.Visible = False
        '
        'MAIN_Class
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(1064, 574)
        Me.Controls.Add(Me.butSelectLongData)
        Me.Controls.Add(Me.RTF_RAPPORT)
        Me.Controls.Add(Me.gb_DT_WORK)
        Me.Controls.Add(Me.gb_DT_VELDEN)
        Me.Controls.Add(Me.MES2)
        Me.Controls.Add(Me.MES1)
        Me.Controls.Add(Me.CHART_GRAPH)
        Me.Controls.Add(Me.LOGO)
        Me.Controls.Add(Me.DG1)
        Me.Controls.Add(Me.WB)
        Me.Controls.Add(Me.DG_PROJECT)
        Me.Controls.Add(Me.butVERDER)
        Me.Controls.Add(Me.DG3)
        Me.Controls.Add(Me.MenuStrip1)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "MAIN_Class"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = " "
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        CType(Me.DG3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DG_PROJECT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DG1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LOGO, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CHART_GRAPH, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DT_WORK, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gb_DT_VELDEN.ResumeLayout(False)
        Me.gb_DT_KOLOMMEN.ResumeLayout(False)
        Me.gb_DT_RIJLABELS.ResumeLayout(False)
        Me.gb_DT_WORK.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents M_HELP As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MH_PROJECT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents M_SELECT_PROJECT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MH_SELECTIE As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents M_SELECTIE_GO1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents M_SELECTIE_GO2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents M_SELECTIE_GO3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents M_SELECTIE_GO4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents M_SELECTIE_GO5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents M_SELECTIE_GO6 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MH_QUIT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MH_RAPPORT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents M_RAPPORT_OPEN As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents M_RAPPORT_REFRESHSCHERM As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents M_RAPPORT_REFRESHDATA As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents M_RAPPORT_SHOW As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MH_ADMIN As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents M_ADMIN As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DG3 As System.Windows.Forms.DataGridView
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents butVERDER As System.Windows.Forms.Button
    Friend WithEvents DG_PROJECT As System.Windows.Forms.DataGridView
    Friend WithEvents DataGridViewTextBoxColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents HELP_SELECTIE As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents WB As System.Windows.Forms.WebBrowser
    Friend WithEvents DG1 As System.Windows.Forms.DataGridView
    Friend WithEvents DataGridViewTextBoxColumn3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents QUICKHELP As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MH_INSTELLINGEN As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents M_ENQUETE_SELECTSERVER As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents M_ENQUETE_CHANGEUSER As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LOGO As System.Windows.Forms.PictureBox
    Friend WithEvents HELP_RAPPORT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CHART_GRAPH As System.Windows.Forms.DataVisualization.Charting.Chart
    Friend WithEvents HELP_SELECTIE_GRAFIEKEN As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents M_PROJECTEN_TABULARASA As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents M_PROJECT_LOADDATA As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MES1 As System.Windows.Forms.Label
    Friend WithEvents MES2 As System.Windows.Forms.Label
    Friend WithEvents DT_WORK As System.Windows.Forms.DataGridView
    Friend WithEvents DataGridViewTextBoxColumn4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents gb_DT_VELDEN As System.Windows.Forms.GroupBox
    Friend WithEvents but_DT_VELDEN_SELECT_ALL As System.Windows.Forms.Button
    Friend WithEvents but_DT_VELDEN_SELECT_SCHAAL As System.Windows.Forms.Button
    Friend WithEvents pan_DT_VELDEN As System.Windows.Forms.Panel
    Friend WithEvents gb_DT_RIJLABELS As System.Windows.Forms.GroupBox
    Friend WithEvents gb_DT_KOLOMMEN As System.Windows.Forms.GroupBox
    Friend WithEvents pan_DT_KOLOMMEN As System.Windows.Forms.Panel
    Friend WithEvents gb_DT_WORK As System.Windows.Forms.GroupBox
    Friend WithEvents pan_DT_RIJLABELS As System.Windows.Forms.Panel
    Friend WithEvents butLIJNGRAFIEK As System.Windows.Forms.Button
    Friend WithEvents butBARCHART As System.Windows.Forms.Button
    Friend WithEvents butNAAM As System.Windows.Forms.Button
    Friend WithEvents RTF_RAPPORT As System.Windows.Forms.RichTextBox
    Friend WithEvents M_RAPPORT_PRINT_GRAF As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents M_BACKUP As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents M_BACKUP_CREATE As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents M_BACKUP_SELECT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents M_DEVELOPER As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents M_DEVELOPER_INSTALL As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents M_DEVELOPER_TEST1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents M_JOB As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents M_DEVELOPER_TESTFORM As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents M_DEVELOPER_HELP As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents M_DEVELOPER_DTEXP As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents M_LIJSTEN As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents M_MERGE As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents M_MERGE_SELECT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents M_SELECTIE_KEY As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents M_SELECTIE_LABEL As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents M_PROJECT_OLDVERSION As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents butSelectLongData As System.Windows.Forms.Button

End Class
