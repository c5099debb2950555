' Runs scripts against tables and gathers their results. LoadJava wraps a script in an HTML page,
' and EvaluateJava loads that page into WB and calls it. The script's S.M, S.T, S.E and other
' calls come back to this class's public members. EVALUATE_SCORING and EVALUATE_ACTION are the
' entry points: each sets STATUS to IDLE, runs LoadJava and then EvaluateJava, and treats any
' final STATUS other than "OK" as failure. During a run, STRT picks RDBCURRENT, NXT steps through
' its rows while COUNTDWN limits the number of calls, E and T read values, and R, DEC and the SPSS
' functions write into RDBCALC. WA collects rows into COLOUT for SORT, and P reads or changes
' PAR_XML, which LoadParameters fills from a PAR file and SaveParameters writes back.
Imports System.Xml
Imports System.IO
Imports System.Windows.Forms
Imports System.Security.Permissions
Imports System.Runtime.InteropServices

''' <summary>
''' ComVisible(True) lets the page reach this instance's public members through window.external once
''' EvaluateJava assigns it as ObjectForScripting.
''' </summary>
<ComVisible(True)> _
<PermissionSet(SecurityAction.Demand, Name:="FullTrust")> _
Public Class JAVESCRIPTclass 'JAVESC jvs javesc

    ''' <summary>
    ''' Runs on each DocumentCompleted of WB; only when the ready state is Complete does it release
    ''' the wait loop in EvaluateJava and unhook itself, so handlers do not pile up across runs.
    ''' </summary>
    Private Sub PageWaiter(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs)
        If WB.ReadyState = WebBrowserReadyState.Complete Then
            pageready = True
            RemoveHandler WB.DocumentCompleted, AddressOf Me.PageWaiter
        End If
    End Sub
    ''' <summary>
    ''' Shows the three arguments joined with no separators ("A", "B", 40 gives AB40) and returns
    ''' the fixed text "dag"; LoadJava maps no S. prefix to it, so a script would call
    ''' window.external.showVbHelloWorld directly.
    ''' </summary>
    Public Function showVbHelloWorld(ByVal firstName As String, ByVal lastName As String, ByVal age As Integer) As String
        MsgBox(firstName + lastName + CStr(age))
        Return "dag"
    End Function
#Region "interface M,T....."
    'M  display a message
    'T  active SCORINGDEFFILE total text
    'C  active SCORINGDEFFILE calculated result
    'E  active SCORINGDEFFILE evaluate text to numeric
    'J   java evaluation
    'R  write to result
    Public RDBTOTAL As New CU.CU_SD
    ''' <summary>
    ''' Input table; EVALUATE_SCORING refuses to run when it has no rows, and STRT("RDBENQ") makes
    ''' it the table scripts read.
    ''' </summary>
    Public RDBENQ As New CU.CU_SD
    ''' <summary>
    ''' Output table of the scripts: R, DEC and the SPSS functions write into it, and in RDBENQ mode
    ''' NXT adds one row per visited row so row X here matches row X of RDBENQ.
    ''' </summary>
    Public RDBCALC As New CU.CU_SD
    ''' <summary>
    ''' Table that NXT, WA, E and T read; it is Nothing until STRT runs, so those calls need STRT
    ''' first.
    ''' </summary>
    Public RDBCURRENT As CU.CU_SD = Nothing
    ''' <summary>
    ''' One-based Collection of Collections filled by WA: item 1 holds field names, each later item
    ''' the values of one row in the same column order.
    ''' </summary>
    Public COLOUT As New Collection
    ''' <summary>
    ''' Positions into COLOUT in sorted order, built by SORT; entry 1 stays 1 for the header, entry
    ''' 0 is unused, and STRT empties the array.
    ''' </summary>
    Public COLOUTSORT() As Integer
    ''' <summary>
    ''' Parameters of the GENERAL section, read and written by P and persisted by LoadParameters and
    ''' SaveParameters; PAR_GRAF holds the GRAF section and within this class is only loaded and
    ''' saved.
    ''' </summary>
    Public PAR_XML As New SortedList
    Public PAR_GRAF As New SortedList
    ''' <summary>
    ''' Field names WA copies for each row; a first entry of "ALL" means every name enumerated from
    ''' RDBCURRENT.V.
    ''' </summary>
    Public VELDEN() As String
    ''' <summary>
    ''' Row filter for NXT as {field, value}; STRT insists on exactly two entries, and a first entry
    ''' of "ALL" visits every row.
    ''' </summary>
    Public NXT_SELECT() As String
    ''' <summary>
    ''' Sort order for SORT: "field|U" or "field|D", optionally followed by a second "field|U" or
    ''' "field|D" pair, U meaning ascending and D descending.
    ''' </summary>
    Public SORTSTRING As String
    ''' <summary>
    ''' Outcome of the last host call or the script's error text; callers set it to "IDLE" before a
    ''' run and accept only "OK" afterwards.
    ''' </summary>
    Dim STATUS As String = "IDLE"
    ''' <summary>
    ''' Row last selected by NXT; STRT puts it at -1 so the first NXT lands on row 0.
    ''' </summary>
    Dim INDEX As Integer = -1
    ''' <summary>
    ''' True only in RDBENQ mode, where NXT appends an RDBCALC row for each row it visits.
    ''' </summary>
    Dim CALCON As Boolean
    ''' <summary>
    ''' Set by STRT so the next WA call first writes the header row of field names into COLOUT.
    ''' </summary>
    Dim FIRSTWA As Boolean
    Dim pageready As Boolean
    Dim MAX As Integer = 0
    Dim JS As String = ""
    Dim MYC As String = ""
    Dim MYTYPE As String = ""
    Dim HTMLFN As String
    ''' <summary>
    ''' Budget of NXT calls per run: each call spends one, and the call that takes it below zero
    ''' returns False, so with a start of 3 only three calls can succeed.
    ''' </summary>
    Dim COUNTDWN As Integer = 0
    ''' <summary>
    ''' Number used by the last LoadParameters; SaveParameters writes to the same PAR&lt;n&gt;.XML
    ''' file.
    ''' </summary>
    Dim PARNUMBER As Integer
    '******************************************************************************************************************************************
    Private Function UpdateParameters() As Boolean
        Return True
    End Function
    ''' <summary>
    ''' Refills PAR_XML and PAR_GRAF from PAR&lt;NUMBER&gt;.XML in the enquiry folder; both are
    ''' cleared first, so a missing file leaves them empty and still returns True.
    ''' </summary>
    Public Function LoadParameters(ByVal NUMBER As Integer) As Boolean

        Dim DOC As New XmlDocument
        ' Keeps the parser from fetching external resources such as DTDs while the file loads.
        DOC.XmlResolver = Nothing
        Dim ROOT As XmlElement
        '-------------------------------------------------------set FUNKFILE
        PARNUMBER = NUMBER
        Dim FILNAAM As String = CU.G.U.GetMAP("PAR" & PARNUMBER & ".XML", CU.UtilityClass.MAP.ENQUETEMAP)
        PAR_XML.Clear()
        PAR_GRAF.Clear()
        If My.Computer.FileSystem.FileExists(FILNAAM) Then
            DOC.Load(FILNAAM)
            ROOT = DOC.DocumentElement
            ' A root without UPDATE is the flat layout, with every child a KEY/DATA pair;
            ' SaveParameters always writes UPDATE, so saved files take the sectioned branch. A
            ' repeated KEY keeps its last DATA.
            If Not ROOT.HasAttribute("UPDATE") Then
                For Each XCHILD As Xml.XmlElement In ROOT.ChildNodes
                    Dim K As String = XCHILD.GetAttribute("KEY")
                    Dim D As String = XCHILD.GetAttribute("DATA")
                    PAR_XML(K) = D
                Next
            Else
                ' Sectioned layout: GENERAL children go to PAR_XML, GRAF children to PAR_GRAF, and
                ' other sections are ignored.
                For Each XSUB As Xml.XmlElement In ROOT.ChildNodes
                    If XSUB.Name = "GENERAL" Then
                        For Each XCHILD As Object In XSUB.ChildNodes
                            Dim K As String = XCHILD.GetAttribute("KEY")
                            Dim D As String = XCHILD.GetAttribute("DATA")
                            PAR_XML(K) = D
                        Next
                    End If
                    If XSUB.Name = "GRAF" Then
                        For Each XCHILD As Object In XSUB.ChildNodes
                            Dim K As String = XCHILD.GetAttribute("KEY")
                            Dim D As String = XCHILD.GetAttribute("DATA")
                            PAR_GRAF(K) = D
                        Next
                    End If
                Next
            End If

        End If
        Return True
    End Function
    ''' <summary>
    ''' Rebuilds the whole file from the two lists rather than patching it, so keys no longer in
    ''' PAR_XML or PAR_GRAF vanish from disk; SortedList enumeration writes the PAR elements in key
    ''' order.
    ''' </summary>
    Public Function SaveParameters() As Boolean
        Dim DOC As New XmlDocument
        Dim ROOT As XmlElement
        Dim SUBROOT As XmlElement
        Dim XFIELD As Xml.XmlElement
        Dim T As String
        '-------------------------------------------------------set FUNKFILE
        '  Localiseren van de parameterfile for update
        Dim TEX As String = "<?xml version=""1.0""?><!DOCTYPE XML[]><XML></XML>"

        ' Must match the name LoadParameters used, hence PARNUMBER; saving before any load uses
        ' its default 0, which gives PAR0.XML.
        Dim FILNAAM As String = CU.G.U.GetMAP("PAR" & PARNUMBER & ".XML", CU.UtilityClass.MAP.ENQUETEMAP)
        DOC.LoadXml(TEX)
        '  versienummer
        ROOT = DOC.DocumentElement
        ' Marks the sectioned layout so LoadParameters reads GENERAL and GRAF separately.
        ROOT.SetAttribute("UPDATE", "V1")
        '  bestaande situatie
        SUBROOT = DOC.CreateElement("GENERAL")
        ROOT.AppendChild(SUBROOT)
        '  alle fields updaten volgens XML
        For Each T In PAR_XML.Keys
            XFIELD = DOC.CreateElement("PAR")
            XFIELD.SetAttribute("KEY", T)
            XFIELD.SetAttribute("DATA", PAR_XML(T))
            SUBROOT.AppendChild(XFIELD)
        Next
        '  bestaande situatie
        SUBROOT = DOC.CreateElement("GRAF")
        ROOT.AppendChild(SUBROOT)
        '  alle fields updaten volgens XML
        For Each T In PAR_GRAF.Keys
            XFIELD = DOC.CreateElement("PAR")
            XFIELD.SetAttribute("KEY", T)
            XFIELD.SetAttribute("DATA", PAR_GRAF(T))
            SUBROOT.AppendChild(XFIELD)
        Next

        DOC.Save(FILNAAM)
        Return True
    End Function

    ''' <summary>
    ''' Runs the scoring script named by SCORINGFILENAME over RDBENQ and joins each input row with
    ''' its computed row into RDBTOTAL. AANTAL becomes the NXT budget, so it caps how many rows the
    ''' script can visit. Returns False with a message on an empty RDBENQ, a missing script, a final
    ''' STATUS other than OK, or a row that fails to select.
    ''' </summary>
    Public Function EVALUATE_SCORING(ByVal AANTAL As Integer, ByVal SCORINGFILENAME As String) As Boolean

        Dim TEKST As String
        Dim TEKSTOUT As String
        Dim SCRIPTTEKST As String
        Dim MAX As Integer
        Dim X As Integer
        COUNTDWN = AANTAL
        '--------------------------------------vvereist dat combine is uitgevoerd invoerfile aanmaken
        If RDBENQ.ROWS = 0 Then
            MsgBox(" RDB error")
            Return False
        End If
        ' A fresh RDBCALC for each run; NXT adds its rows as the script walks RDBENQ.
        RDBCALC = New CU.CU_SD
        RDBCALC.LOAD("", True, "")


        SCRIPTTEKST = CU.G.U.GetText(SCORINGFILENAME, "", "", False, CU.UtilityClass.MAP.IDLE)
        If SCRIPTTEKST = "" Then
            MsgBox(" no script found")
            Return False
        End If
        LoadJava(SCRIPTTEKST)
        ' Defaults that let STRT's checks pass, so NXT visits every row and WA copies every field.
        VELDEN = "ALL".Split("|")
        NXT_SELECT = "ALL|ALL".Split("|")
        '----------------------------------------------------------------------Lees alle parameters
        '----------------------------------------------------------------------We zijn nu op element
        STATUS = "IDLE"
        ' STATUS was reset to IDLE just before, so a script that makes no host call, or whose last
        ' event was a caught error, fails the OK check.
        TEKST = EvaluateJava()
        If STATUS <> "OK" Then
            MsgBox(TEKST)
            Return False
        End If
        ' Merge: RDBTOTAL row X gets every field of RDBENQ row X, then every field of RDBCALC row
        ' X, so a computed field with the same name overwrites the input value.
        RDBTOTAL.CLEAR()
        MAX = RDBENQ.ROWS - 1
        For X = 0 To MAX
            RDBTOTAL.ADDROW()
            If Not RDBENQ.SELECTROW(X) Then
                MsgBox("error in RDBENQ at " & X)
                Return False
            End If
            If Not RDBCALC.SELECTROW(X) Then
                MsgBox("error in RDBCALC at " & X)
                Return False
            End If
            For Each LSLAB As String In RDBENQ.V
                TEKSTOUT = RDBENQ.D(LSLAB)
                RDBTOTAL.D(LSLAB, TEKSTOUT)
            Next
            For Each LSLAB As String In RDBCALC.V
                TEKSTOUT = RDBCALC.D(LSLAB)
                RDBTOTAL.D(LSLAB, TEKSTOUT)
            Next
        Next
        RDBTOTAL.SAVE(False)
        ' Points RDBCURRENT at the merged table with CALCON off, so later NXT calls walk RDBTOTAL
        ' without adding RDBCALC rows.
        STRT("RDBTOTAL")
        Return True
    End Function

    ''' <summary>
    ''' Runs SCRIPT with the parameters of PAR&lt;NUMBER&gt;.XML and writes them back only when
    ''' STATUS ends as OK, so changes made through P are dropped on failure. A COUNTDWN of 10000
    ''' caps NXT calls, and COLOUT is cleared so WA output starts empty.
    ''' </summary>
    Public Function EVALUATE_ACTION(ByVal SCRIPT As String, ByVal NUMBER As Integer) As Boolean

        '------------------------------------------------------------set PAR
        LoadParameters(NUMBER)
        LoadJava(SCRIPT)

        COUNTDWN = 10000
        STATUS = "IDLE"
        COLOUT.Clear()
        EvaluateJava()

        If STATUS <> "OK" Then
            MsgBox(" aborted with: " & STATUS)
            Return False
        End If
        SaveParameters()
        Return True
    End Function
    ''' <summary>
    ''' Wraps the script in a showJavascript function inside a try/catch that passes err.message to
    ''' jerror. The page is written as t.html next to the program, replacing the previous one.
    ''' EvaluateJava loads HTMLFN, so this must run first.
    ''' </summary>
    Public Sub LoadJava(ByVal TIN As String)
        '-----------JAVA ontleden
        Dim HEAD As String
        Dim TAIL As String
        HEAD = "<!DOCTYPE html> <html><head><script type=""text/javascript"">"
        HEAD = HEAD & "function showJavascript() { try{" & vbCrLf
        ' Each S.name( prefix becomes window.external.name(, the route into this class. Only these
        ' prefixes are rewritten, so other S. calls reach the page unchanged. Matching is plain
        ' text, so it also applies inside string literals and after longer names ending in S. No
        ' prefix contains another (S.VCNT( does not contain S.V(), so the order of replacements
        ' does not matter.
        Dim TEXJ As String = TIN.Replace("S.M(", "window.external.M(")
        Dim TEXK As String = TEXJ.Replace("S.E(", "window.external.E(")
        Dim TEXL As String = TEXK.Replace("S.R(", "window.external.R(")
        Dim TEXM As String = TEXL.Replace("S.T(", "window.external.T(")
        Dim TEXO As String = TEXM.Replace("S.P(", "window.external.P(")
        Dim TEXOP As String = TEXO.Replace("S.DEC(", "window.external.DEC(")
        Dim TEXOQ As String = TEXOP.Replace("S.STRT(", "window.external.STRT(")
        Dim TEXOR As String = TEXOQ.Replace("S.NXT(", "window.external.NXT(")
        Dim TEXOS As String = TEXOR.Replace("S.WA(", "window.external.WA(")
        Dim TEXOT As String = TEXOS.Replace("S.SORT(", "window.external.SORT(")
        Dim TEXOU As String = TEXOT.Replace("S.VCNT(", "window.external.VCNT(")
        Dim TEXOV As String = TEXOU.Replace("S.V(", "window.external.V(")
        Dim TEXOW As String = TEXOV.Replace("S.SERR(", "window.external.SERR(")

        Dim TEXOX As String = TEXOW.Replace("S.SPSS1(", "window.external.SPSS1(")
        Dim TEXOY As String = TEXOX.Replace("S.SPSS2(", "window.external.SPSS2(")
        Dim TEXOZ As String = TEXOY.Replace("S.SPSS3(", "window.external.SPSS3(")
        Dim TEXOBC As String = TEXOZ.Replace("S.SPSS_TSK(", "window.external.SPSS_TSK(")
        TAIL = "}catch(err){window.external.jerror(err.message);} } </script></head><body ></body></html>"
        Dim FILE As String = My.Application.Info.DirectoryPath & "\t.html"
        Dim F As StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(FILE, False)
        F.Write(HEAD & TEXOBC & vbCrLf & TAIL)
        F.Close()
        HTMLFN = FILE
    End Sub
    ''' <summary>
    ''' Loads HTMLFN into WB and exposes this instance to the page as window.external. It then pumps
    ''' messages until PageWaiter sees the document complete and calls showJavascript. The script's
    ''' host calls run inside InvokeScript, so STATUS holds the run's outcome when it is returned.
    ''' </summary>
    Public Function EvaluateJava() As String
        WB.Url = New Uri(HTMLFN)
        ' ADD WEB CONTROL FOR EXTERNAL USE
        WB.ObjectForScripting = Me
        '--------------------------------------------wait for page to complete
        pageready = False
        AddHandler WB.DocumentCompleted, AddressOf Me.PageWaiter
        While pageready = False
            Application.DoEvents()
        End While
        ' CALL JAVASCRIPT
        Try
            ' Exceptions raised here are dropped; the outcome is read only from STATUS.
            WB.Document.InvokeScript("showJavascript")
        Catch ex As Exception
        End Try
        Return STATUS
    End Function
#Region "java-svs interface"
    '  java call for non-returned error
    Public Sub jerror(ByVal mes As String)
        STATUS = mes
    End Sub
    '  display a message
    Public Function M(ByVal mes As String) As String
        MsgBox(mes)
        STATUS = "OK"
        Return "OK"
    End Function
    ''' <summary>
    ''' Aborts the script from inside a host call: STATUS gets the text, and the thrown exception
    ''' reaches the script, whose catch block calls jerror and so sets STATUS again.
    ''' </summary>
    Public Function SERR(ByVal MVAL As String) As Boolean
        STATUS = MVAL
        Throw New Exception(MVAL)
    End Function
    '  get numeric of variable from RDBCURRENT, else RDBCALC
    '  output saved in STATUS
    Public Function E(ByVal LSLAB As String) As Integer
        Dim TEX As String
        Dim IVAL As Integer
        '----------- text currnet
        If RDBCURRENT.K2X.ContainsKey(LSLAB) Then
            STATUS = "OK"
            TEX = RDBCURRENT.D(LSLAB)
            If Not IsNumeric(TEX) Then
                IVAL = 0
            Else
                IVAL = CInt(TEX)
            End If
            Return IVAL
        End If

        '-------------------------------dan RDBCALC
        If RDBCALC.K2X.ContainsKey(LSLAB) Then
            STATUS = "OK"
            TEX = RDBCALC.D(LSLAB)
            If Not IsNumeric(TEX) Then
                IVAL = 0
            Else
                IVAL = CInt(TEX)
            End If

            Return IVAL
        End If
        If LSLAB = "Voltooid" Then
            Return 0
        End If
        SERR("var: " & LSLAB & " not found")
        Return 0
    End Function
    '  get text of variable from RDBCURRENT, else RDBCALC
    '  output saved in STATUS as "OK"
    Public Function T(ByVal LSLAB As String) As String
        Dim TEX As String
        '----------- text currnet
        If RDBCURRENT.K2X.ContainsKey(LSLAB) Then
            TEX = RDBCURRENT.D(LSLAB)
            STATUS = "OK"
            Return TEX
        End If

        '-------------------------------dan RDBCALC
        If RDBCALC.K2X.ContainsKey(LSLAB) Then
            TEX = RDBCALC.D(LSLAB)
            STATUS = "OK"
            Return TEX
        End If
        If LSLAB = "Voltooid" Then
            Return "0"
        End If
        MsgBox("var:" & LSLAB & " not found")
        Return -1
    End Function
    '  write to RDBCALC
    Function R(ByVal LSLAB As String, ByVal MVAL As String) As String
        RDBCALC.D(LSLAB, MVAL)
        STATUS = "OK"
        Return "OK"
    End Function
    '  order the WA rows of COLOUT by SORTSTRING into COLOUTSORT
    Public Function SORT() As Boolean
        Dim SORTVELD As String
        Dim AANT As Integer
        Dim X As Integer
        Dim SWITCHED As Boolean
        Dim COL1 As Collection
        Dim COL2 As Collection
        Dim V1 As Double
        Dim V2 As Double
        Dim INDEX1 As Integer
        Dim INDEX2 As Integer
        INDEX1 = 0 : INDEX2 = 0
        '--------controle sortering
        If SORTSTRING = "" Then
            MsgBox(" no sorting fields")
            Return False
        End If
        ' "SCORE|D|AGE|U" splits into four parts: descending on SCORE, with ties ordered ascending
        ' on AGE; any part count other than 2 or 4 is rejected.
        Dim KAAL() As String = SORTSTRING.Split("|")
        AANT = KAAL.Count
        If Not ((AANT = 2) Or (AANT = 4)) Then
            MsgBox("sort fields: " & SORTSTRING & " bad")
            Return False
        End If

        SORTVELD = KAAL(0)
        ' The header row WA put in COLOUT(1) gives the column position of the sort field.
        COL1 = COLOUT(1)
        INDEX1 = -1
        For X = 1 To COL1.Count
            If SORTVELD = COL1(X) Then
                INDEX1 = X
                Exit For
            End If
        Next
        If INDEX1 = -1 Then
            MsgBox(SORTVELD & " not in output")
            Return False
        End If
        Dim NH As Boolean
        If KAAL(1) = "U" Then
            NH = True
        ElseIf KAAL(1) = "D" Then
            NH = False
        Else
            MsgBox(KAAL(1) & " must be U or D")
            Return False
        End If
        AANT = COLOUT.Count
        ' Identity order first; position 1 is the header and never moves, because the passes below
        ' compare positions 2 onward only.
        ReDim COLOUTSORT(AANT)
        For X = 1 To AANT
            COLOUTSORT(X) = X
        Next
        SWITCHED = False
        ' Bubble sort where SWITCHED means the pass made no swap; passes repeat until one makes
        ' none. With U, values 5 and 3 at positions 2 and 3 swap because 3 < 5; with D they stay.
        While Not SWITCHED
            SWITCHED = True
            For X = 2 To AANT - 1
                COL1 = COLOUT(COLOUTSORT(X))
                COL2 = COLOUT(COLOUTSORT(X + 1))
                SORTVELD = COL1(INDEX1)
                ' Val reads leading digits, so non-numeric text counts as 0. A decimal comma, as
                ' Format writes the scores in a Dutch culture, is read as a point.
                V1 = Val(Replace(COL1(INDEX1), ",", "."))
                V2 = Val(Replace(COL2(INDEX1), ",", "."))
                If ((V2 < V1) And NH) Or ((V2 > V1) And Not NH) Then
                    V1 = COLOUTSORT(X)
                    COLOUTSORT(X) = COLOUTSORT(X + 1)
                    COLOUTSORT(X + 1) = V1
                    SWITCHED = False
                End If
            Next
        End While
        '--------------------------------------------------tweede level sorting
        If KAAL.Count = 4 Then
            SORTVELD = KAAL(2)
            COL1 = COLOUT(1)
            INDEX2 = -1
            For X = 1 To COL1.Count
                If SORTVELD = COL1(X) Then
                    INDEX2 = X
                    Exit For
                End If
            Next
            If INDEX2 = -1 Then
                MsgBox(SORTVELD & " not in output")
                Return False
            End If
            If KAAL(3) = "U" Then
                NH = True
            ElseIf KAAL(3) = "D" Then
                NH = False
            Else
                MsgBox(KAAL(3) & " must be U or D")
                Return False
            End If

            SWITCHED = False
            While Not SWITCHED
                SWITCHED = True
                For X = 2 To AANT - 1
                    COL1 = COLOUT(COLOUTSORT(X))
                    COL2 = COLOUT(COLOUTSORT(X + 1))
                    V1 = Val(Replace(COL1(INDEX1), ",", "."))
                    V2 = Val(Replace(COL2(INDEX1), ",", "."))
                    If V1 = V2 Then    'skip
                        V1 = Val(Replace(COL1(INDEX2), ",", "."))
                        V2 = Val(Replace(COL2(INDEX2), ",", "."))
                        If ((V2 < V1) And NH) Or ((V2 > V1) And Not NH) Then
                            V1 = COLOUTSORT(X)
                            COLOUTSORT(X) = COLOUTSORT(X + 1)
                            COLOUTSORT(X + 1) = V1
                            SWITCHED = False
                        End If
                    End If
                Next
            End While
        End If
        Return True
    End Function
    ''' <summary>
    ''' An empty MVAL reads: it returns the stored value, or "" when the key is absent. Any other
    ''' MVAL is stored and echoed back, so P can never store an empty string.
    ''' </summary>
    Public Function P(ByVal LSLAB As String, ByVal MVAL As String) As String
        STATUS = "OK"
        If MVAL = "" Then
            If Not PAR_XML.ContainsKey(LSLAB) Then
                Return ""
            Else
                Return PAR_XML.Item(LSLAB)
            End If
        End If
        PAR_XML(LSLAB) = MVAL

        Return MVAL
    End Function
    '---------------------------------------------------decimation
    Public Function DEC(ByVal NAME As String, ByVal SCORE As Integer, ByVal P1 As Integer, ByVal P2 As Integer, ByVal P3 As Integer, ByVal P4 As Integer, ByVal P5 As Integer, ByVal P6 As Integer, ByVal P7 As Integer, ByVal P8 As Integer, ByVal P9 As Integer, ByVal P10 As Integer) As Integer
        Dim [CLASS] As String
        If SCORE <= P1 Then
            [CLASS] = "1"
        ElseIf (SCORE > P1 And SCORE <= P2) Then
            [CLASS] = "2"
        ElseIf (SCORE > P2 And SCORE <= P3) Then
            [CLASS] = "3"
        ElseIf (SCORE > P3 And SCORE <= P4) Then
            [CLASS] = "4"
        ElseIf (SCORE > P4 And SCORE <= P5) Then
            [CLASS] = "5"
        ElseIf (SCORE > P5 And SCORE <= P6) Then
            [CLASS] = "6"
        ElseIf (SCORE > P6 And SCORE <= P7) Then
            [CLASS] = "7"
        ElseIf (SCORE > P7 And SCORE <= P8) Then
            [CLASS] = "8"
        ElseIf (SCORE > P8 And SCORE <= P9) Then
            [CLASS] = "9"
        ElseIf (SCORE > P9 And SCORE <= P10) Then
            [CLASS] = "10"
        Else
            [CLASS] = "11"
        End If
        RDBCALC.D(NAME, [CLASS])
        STATUS = "OK"
        Return 1
    End Function
    '------------score gemiddeld vanaf P1
    Public Function SPSS1(ByVal OUTNAME As String, ByVal INNAMES As String, ByVal P1 As String) As Integer
        Dim VELD As String
        Dim WAARDE As String
        Dim NAMEN() As String = INNAMES.Split(",")
        Dim TOT As Double = 0
        Dim COUNT As Double = 0
        Dim RES As Double = 0
        Dim NUMBER1 As Double = Val(P1)
        For Each VELD In NAMEN
            WAARDE = T(VELD)
            If IsNumeric(WAARDE) Then
                TOT = TOT + Val(WAARDE)
                COUNT = COUNT + 1
            End If
        Next
        If COUNT > 0 Then
            RES = TOT / COUNT
        End If
        If COUNT < NUMBER1 Then
            VELD = "9999"
        Else
            VELD = Format(RES, "0.00")
        End If
        R(OUTNAME, VELD)


        STATUS = "OK"
        Return 1
    End Function
    '------------score gemiddeld maal factor, vanaf P1
    Public Function SPSS2(ByVal OUTNAME As String, ByVal INNAMES As String, ByVal P1 As String, ByVal FACTOR As String) As Integer
        Dim VELD As String
        Dim WAARDE As String
        Dim NAMEN() As String = INNAMES.Split(",")
        Dim TOT As Double = 0
        Dim COUNT As Double = 0
        Dim RES As Double = 0
        Dim NUMBER1 As Double = Val(P1)
        Dim NUMBER2 As Double = Val(FACTOR)
        For Each VELD In NAMEN
            WAARDE = T(VELD)
            If IsNumeric(WAARDE) Then
                TOT = TOT + Val(WAARDE)
                COUNT = COUNT + 1
            End If
        Next
        If COUNT > 0 Then
            RES = TOT / COUNT * NUMBER2
        End If
        If COUNT < NUMBER1 Then
            VELD = "9999"
        Else
            VELD = Format(RES, "0.00")
        End If
        R(OUTNAME, VELD)


        STATUS = "OK"
        Return 1
    End Function
    '------------score totaal maal factor
    Public Function SPSS3(ByVal OUTNAME As String, ByVal INNAMES As String, ByVal FACTOR As String) As Integer
        Dim VELD As String
        Dim WAARDE As String
        Dim NAMEN() As String = INNAMES.Split(",")
        Dim TOT As Integer = 0
        Dim COUNT As Integer = 0
        Dim RES As Integer = 0
        Dim NUMBER1 As Double = Val(FACTOR)
        For Each VELD In NAMEN
            WAARDE = T(VELD)
            If IsNumeric(WAARDE) Then
                TOT = TOT + Val(WAARDE)
                COUNT = COUNT + 1
            End If
        Next
        If COUNT > 0 Then
            RES = TOT / COUNT * NUMBER1
        End If
        VELD = Format(RES, "0.00")
        R(OUTNAME, VELD)


        STATUS = "OK"
        Return 1
    End Function
    '------------tsk=tevredenheidssores TSK_total2
    Public Function SPSS_TSK() As Integer
        Dim WAARDE As String
        Dim COUNT As Integer = 0
        Dim TOT As Double = 0
        Dim RES As Double = 0
        '-----1
        WAARDE = T("TSK_1")
        If IsNumeric(WAARDE) Then
            TOT = TOT + Val(WAARDE)
            COUNT = COUNT + 1
        End If
        '-----2
        WAARDE = T("TSK_2")
        If IsNumeric(WAARDE) Then
            TOT = TOT + Val(WAARDE)
            COUNT = COUNT + 1
        End If
        '-----3
        WAARDE = T("TSK_3")
        If IsNumeric(WAARDE) Then
            TOT = TOT + Val(WAARDE)
            COUNT = COUNT + 1
        End If
        '-----4
        WAARDE = T("TSK_4")
        If IsNumeric(WAARDE) Then
            TOT = TOT + 5 - Val(WAARDE)
            COUNT = COUNT + 1
        End If
        '-----5
        WAARDE = T("TSK_5")
        If IsNumeric(WAARDE) Then
            TOT = TOT + Val(WAARDE)
            COUNT = COUNT + 1
        End If
        '-----6
        WAARDE = T("TSK_6")
        If IsNumeric(WAARDE) Then
            TOT = TOT + Val(WAARDE)
            COUNT = COUNT + 1
        End If
        '-----7
        WAARDE = T("TSK_7")
        If IsNumeric(WAARDE) Then
            TOT = TOT + Val(WAARDE)
            COUNT = COUNT + 1
        End If
        '-----8
        WAARDE = T("TSK_8")
        If IsNumeric(WAARDE) Then
            TOT = TOT + 5 - Val(WAARDE)
            COUNT = COUNT + 1
        End If
        '-----9
        WAARDE = T("TSK_9")
        If IsNumeric(WAARDE) Then
            TOT = TOT + Val(WAARDE)
            COUNT = COUNT + 1
        End If
        '-----10
        WAARDE = T("TSK_10")
        If IsNumeric(WAARDE) Then
            TOT = TOT + Val(WAARDE)
            COUNT = COUNT + 1
        End If
        '-----11
        WAARDE = T("TSK_11")
        If IsNumeric(WAARDE) Then
            TOT = TOT + Val(WAARDE)
            COUNT = COUNT + 1
        End If
        '-----12
        WAARDE = T("TSK_12")
        If IsNumeric(WAARDE) Then
            TOT = TOT + 5 - Val(WAARDE)
            COUNT = COUNT + 1
        End If
        '-----13
        WAARDE = T("TSK_13")
        If IsNumeric(WAARDE) Then
            TOT = TOT + Val(WAARDE)
            COUNT = COUNT + 1
        End If
        '-----14
        WAARDE = T("TSK_14")
        If IsNumeric(WAARDE) Then
            TOT = TOT + Val(WAARDE)
            COUNT = COUNT + 1
        End If
        '-----15
        WAARDE = T("TSK_15")
        If IsNumeric(WAARDE) Then
            TOT = TOT + Val(WAARDE)
            COUNT = COUNT + 1
        End If
        '-----16
        WAARDE = T("TSK_16")
        If IsNumeric(WAARDE) Then
            TOT = TOT + 5 - Val(WAARDE)
            COUNT = COUNT + 1
        End If
        '-----17
        WAARDE = T("TSK_17")
        If IsNumeric(WAARDE) Then
            TOT = TOT + Val(WAARDE)
            COUNT = COUNT + 1
        End If


        If COUNT > 0 Then
            RES = TOT / COUNT * 17
        End If
        ' 17*3/4 is 12.75, so at least 13 numeric answers are needed; with 12 or fewer the result
        ' is 9999.
        If COUNT < (17 * 3 / 4) Then
            RES = 9999
        End If
        WAARDE = Format(RES, "0.00")
        R("TSK_total2", WAARDE)


        STATUS = "OK"
        Return 1
    End Function

    ''' <summary>
    ''' Starts a walk: resets INDEX, the WA header flag and COLOUTSORT, checks VELDEN and
    ''' NXT_SELECT, then picks RDBCURRENT. RDBENQ mode turns CALCON on so NXT grows RDBCALC in step;
    ''' RDBTOTAL mode leaves RDBCALC alone. COLOUT is not cleared here, so a second STRT in one run
    ''' adds another header row.
    ''' </summary>
    Function STRT(ByVal MODE As String) As Boolean
        INDEX = -1
        FIRSTWA = True
        ReDim COLOUTSORT(-1)
        If VELDEN.Count = 0 Then
            SERR("VELDEN is leeg")
            Return False
        End If
        If Not (NXT_SELECT.Count = 2) Then
            SERR("er is geen selectie")
            Return False
        End If
        If MODE = "RDBENQ" Then
            RDBCURRENT = RDBENQ
            CALCON = True
        ElseIf MODE = "RDBTOTAL" Then
            RDBCURRENT = RDBTOTAL
            CALCON = False
        Else
            MsgBox(MODE & " is verkeerd")
            Return False
        End If
        STATUS = "OK"
        Return True
    End Function
    ''' <summary>
    ''' Moves to the next row that passes NXT_SELECT and selects it, returning False past the last
    ''' row or once COUNTDWN is spent; the budget is charged once per call, not per skipped row.
    ''' </summary>
    Function NXT() As Boolean
        COUNTDWN -= 1
        Dim CRIT As String
        If COUNTDWN < 0 Then
            Return False
        End If
        If NXT_SELECT(0) = "ALL" Then
            INDEX += 1
            If INDEX >= RDBCURRENT.ROWS Then
                Return False
            End If
            RDBCURRENT.SELECTROW(INDEX)
            ' One RDBCALC row per visited row keeps the two tables aligned by index, which the
            ' merge in EVALUATE_SCORING relies on.
            If CALCON Then
                RDBCALC.ADDROW()
            End If
            Return True
        End If
        ' Filtered walk: stops at the next row whose field text equals VALUE exactly; no RDBCALC
        ' row is added here, even in RDBENQ mode.
        Dim VEL As String = NXT_SELECT(0)
        Dim VALUE As String = NXT_SELECT(1)
        While True
            INDEX += 1
            If INDEX >= RDBCURRENT.ROWS Then
                Return False
            End If
            RDBCURRENT.SELECTROW(INDEX)
            CRIT = RDBCURRENT.D(VEL)
            If CRIT = VALUE Then
                Exit While
            End If
        End While

        Return True
    End Function
    ''' <summary>
    ''' Appends the current row of RDBCURRENT to COLOUT. The first call after STRT first adds the
    ''' header of field names, so COLOUT(1) lists the columns SORT looks up.
    ''' </summary>
    Function WA() As Boolean
        Dim VELD As String
        Dim TEX As String
        Dim SAVE As Collection
        If FIRSTWA Then
            FIRSTWA = False
            SAVE = New Collection
            COLOUT.Add(SAVE)
            If VELDEN(0) = "ALL" Then
                For Each VELD In RDBCURRENT.V
                    SAVE.Add(VELD)
                Next
            Else
                For Each VELD In VELDEN
                    SAVE.Add(VELD)
                Next
            End If
        End If
        SAVE = New Collection
        COLOUT.Add(SAVE)
        If VELDEN(0) = "ALL" Then
            For Each VELD In RDBCURRENT.V
                TEX = RDBCURRENT.D(VELD)
                SAVE.Add(TEX)
            Next
        Else
            For Each VELD In VELDEN
                TEX = RDBCURRENT.D(VELD)
                SAVE.Add(TEX)
            Next
        End If
        Return True
    End Function
#End Region
#End Region

End Class
