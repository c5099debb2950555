' Developer tools on a form: two buttons generate random tab-separated test data from per-column
' bounds in MINMAX.csv, two export every row of RDBENQ or RDBTOTAL to tab-separated files, and one
' checks an SPSS output file against RDBTOTAL value by value. Both generators use GetR, start from
' the text of EMPTY.csv and overwrite TEST.csv in FENVONEX.G.MYTEMP. The exports and the check
' walk rows by calling SELECTROW before D lookups. The check stops at the first difference in row
' count, field name, Toegangscode or rounded value, logging each compared pair to
' c:\temp\SPSSVERGELIJK.txt.
Imports FENVONEX

Public Class DEVELOPERClass
    Private PREAMBLE As String
    Private ISMODIFIED

#Region "****** Close_application *****"
    ''' <summary>
    ''' Hides rather than closes, so this form instance and its contents remain for the next Show,
    ''' then shows G.MAIN.
    ''' </summary>
    Private Sub butRETURN_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butRETURN.Click

        Me.Hide()
        G.MAIN.Show()

    End Sub
#End Region

    ''' <summary>
    ''' Stretches TB from its own left edge to the form width less a 50-pixel margin, and to the
    ''' form height less 50.
    ''' </summary>
    Private Sub ReloadScherm()
        TB.Width = Me.Width - TB.Left - 50
        TB.Height = Me.Height - 50

    End Sub

    ''' <summary>
    ''' Scales Rnd into [IMIN, IMAX) and rounds with CInt, so IMAX itself can come out when the draw
    ''' lands within 0.5 of it. IMIN = -1 acts as a sentinel: GetR(-1, 5) with Rnd 0.1 gives 0.1*6-1
    ''' = -0.4 and returns -1 instead of rounding to 0; with Rnd 0.5 it gives 2.
    ''' </summary>
    Function GetR(ByVal IMIN As Integer, ByVal IMAX As Integer) As Integer

        Dim X As Double = VBMath.Rnd()
        Dim A As Double = CDbl(IMIN)
        Dim B As Double = CDbl(IMAX)

        X = X * (B - A) + A

        If X < 0 And IMIN = -1 Then
            GetR = -1
        Else
            GetR = CInt(X)
        End If


    End Function

    ' maak responses.csv
    Private Sub butGENRESPONSES_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butGENRESPONSES.Click


        MsgBox("SRC=MYTEMP & " & "\MINMAX.csv DST=van c:\EMPTY.csv" & " > c:\TEST.csv")
        Dim SR As IO.StreamReader
        Dim SW As IO.StreamWriter
        Dim S, X, A(), B(), C(), NMIN, NMAX, SO As String
        Dim I, J, aantalkol, m, n, N1, N2, R As Integer
        Dim NROWS As Integer = 300

        SR = My.Computer.FileSystem.OpenTextFileReader(FENVONEX.G.MYTEMP & "\MINMAX.csv")
        S = SR.ReadToEnd
        ' MINMAX.csv is split on line feeds only; lines at index 2 and 3 hold the two
        ' tab-separated bound rows.
        A = S.Split(ControlChars.Lf)
        SR.Close()

        SR = My.Computer.FileSystem.OpenTextFileReader(FENVONEX.G.MYTEMP & "\EMPTY.csv")
        SO = SR.ReadToEnd
        SR.Close()

        B = A(2).Split(ControlChars.Tab)
        C = A(3).Split(ControlChars.Tab)
        A = A(3).Split(ControlChars.Tab)

        I = B.Count
        J = C.Count
        ' Both bound rows must have the same column count, otherwise nothing is written.
        If I <> J Then
            MsgBox(" min en max verschillen")
            Exit Sub
        End If
        aantalkol = I

        ' Row ids start at 20 and rise by one per row; column 1 gets the same number prefixed with
        ' K, e.g. 20 and K20.
        m = 20
        For n = 1 To NROWS
            ' Showing the counter in the title and calling DoEvents keeps the form repainting
            ' during the loop.
            Me.Text = n
            My.Application.DoEvents()
            A(0) = m
            A(1) = "K" & m
            m = m + 1


            ' Columns 0 to 9 are never randomized. The three cases below exclude each other; when
            ' neither bound is numeric, or both are but max is not above min, the cell keeps its
            ' template text.
            For I = 10 To aantalkol - 1

                NMIN = B(I)
                NMAX = C(I)
                ' Val returns a Double that is rounded into the Integer N1 and N2 before GetR
                ' draws between them.
                If IsNumeric(NMIN) And IsNumeric(NMAX) Then
                    N1 = Val(NMIN)
                    N2 = Val(NMAX)
                    If N2 > N1 Then
                        R = GetR(N1, N2)
                        A(I) = R
                    End If
                End If

                ' Only the min side numeric: GetR(-1, N1) yields -1 when Rnd < 1/(N1+1), e.g. one
                ' draw in five for N1 = 4, and then the non-numeric max text goes into the cell
                ' instead of a number from 0 to N1.
                If IsNumeric(NMIN) And Not IsNumeric(NMAX) Then
                    N1 = Val(NMIN)
                    R = GetR(-1, N1)
                    If R >= 0 Then
                        A(I) = R
                    Else
                        A(I) = NMAX
                    End If
                End If

                ' Mirror of the case above with the max as the numeric bound and the min text as
                ' fallback.
                If Not IsNumeric(NMIN) And IsNumeric(NMAX) Then
                    N2 = Val(NMAX)
                    R = GetR(-1, N2)
                    If R >= 0 Then
                        A(I) = R
                    Else
                        A(I) = NMIN
                    End If
                End If



            Next I

            ' The row is tab-joined in column order and appended after a leading line feed, so
            ' EMPTY.csv's text stays first and the output ends without a trailing line feed.
            S = A(0)
            For I = 1 To aantalkol - 1

                S = S & ControlChars.Tab & A(I)

            Next I

            SO = SO & ControlChars.Lf & S
        Next n

        ' False overwrites any previous TEST.csv.
        SW = My.Computer.FileSystem.OpenTextFileWriter(FENVONEX.G.MYTEMP & "\TEST.csv", False)
        SW.Write(SO)
        SW.Close()
        MsgBox("ok")

    End Sub

    Private Sub butGENDAGEBOEKEN_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butGENDAGEBOEKEN.Click

        MsgBox("SRC=MYTEMP & " & "\MINMAX.csv DST=van c:\EMPTY.csv" & " > c:\TEST.csv")
        Dim SR As IO.StreamReader
        Dim SW As IO.StreamWriter
        Dim S, A(), B(), C(), NMIN, NMAX, SO As String
        Dim I, J, aantalkol, m, n, N1, N2, X, R As Integer
        Dim NROWS As Integer = 200
        Dim NDAG As Integer = 14

        SR = My.Computer.FileSystem.OpenTextFileReader(FENVONEX.G.MYTEMP & "\MINMAX.csv")
        S = SR.ReadToEnd
        A = S.Split(ControlChars.Lf)
        SR.Close()

        SR = My.Computer.FileSystem.OpenTextFileReader(FENVONEX.G.MYTEMP & "\EMPTY.csv")
        SO = SR.ReadToEnd
        SR.Close()

        C = A(3).Split(ControlChars.Tab)
        B = A(2).Split(ControlChars.Tab)
        A = A(3).Split(ControlChars.Tab)

        I = C.Count
        J = B.Count
        If I <> J Then
            MsgBox(" min en max verschillen")
            Exit Sub
        End If
        aantalkol = I

        ' NDAG lines per respondent: 200 × 14 = 2800 lines, column 1 fixed at K plus respondent
        ' number n, column 0 a running id from 20 across all lines.
        m = 20
        For n = 1 To NROWS
            Me.Text = n
            My.Application.DoEvents()
            A(1) = "K" & n
            For X = 1 To NDAG
                Me.Text = n & " " & X
                My.Application.DoEvents()


                A(0) = m
                m = m + 1

                For I = 10 To aantalkol - 1

                    NMIN = C(I)
                    NMAX = B(I)
                    ' Only the min has to be numeric; a non-numeric max gives Val 0, so unless the
                    ' min is negative no value is drawn and the cell keeps what it held before.
                    If IsNumeric(NMIN) Then

                        N1 = Val(NMIN)
                        N2 = Val(NMAX)

                        If N2 > N1 Then
                            R = GetR(N1, N2)
                            A(I) = R
                        End If

                    End If

                Next I

                S = A(0)
                For I = 1 To aantalkol - 1

                    S = S & ControlChars.Tab & A(I)

                Next I

                SO = SO & ControlChars.Lf & S

            Next X
        Next n

        SW = My.Computer.FileSystem.OpenTextFileWriter(FENVONEX.G.MYTEMP & "\TEST.csv", False)
        SW.Write(SO)
        SW.Close()
        MsgBox("ok")
    End Sub

#Region "***** XML naar CSV *****"
    Private Sub butXML2CSV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butXML2CSV.Click
        Dim S, X, SO As String
        Dim B As IO.StreamWriter
        ' data deur de veldnaam

        MsgBox(" dit dient om de goede namen in SPSS te kunnen inlezen om dan de TEST (sps berekeningen te kunnen maken in SPSS voor verificatie" & _
               " de bestaande RDBENQ wordt gebruikt.")

        ' Header line of RDBENQ.V names; the row loop enumerates V the same way so values line up
        ' under their names.
        S = ""
        For Each X In G.MAIN.TASK_JS.RDBENQ.V
            If S = "" Then
                S = X
            Else
                S = S & ControlChars.Tab & X
            End If
        Next
        SO = S & ControlChars.Lf

        For J = 0 To G.MAIN.TASK_JS.RDBENQ.ROWS - 1

            ' SELECTROW(J) runs before the field loop, so every D(Y) lookup of that pass comes
            ' after row J is selected.
            G.MAIN.TASK_JS.RDBENQ.SELECTROW(J)
            S = ""
            For Each Y In G.MAIN.TASK_JS.RDBENQ.V

                ' haal c uit xml en shuif naar SELECT
                X = G.MAIN.TASK_JS.RDBENQ.D(Y)


                If S = "" Then
                    S = X

                Else
                    S = S & ControlChars.Tab & X
                End If

            Next Y

            ' Each line ends with a line feed, unlike the generators which prefix one.
            SO = SO & S & ControlChars.Lf

        Next J


        S = CU.G.P.GetFULLNAMEinENQ("SPSSTEST.csv")



        B = My.Computer.FileSystem.OpenTextFileWriter(S, False)
        B.Write(SO)
        B.Close()
        MsgBox("done")
    End Sub
#End Region


#Region "***** controleer of data zijn overeengekomen *****"
    Private Sub butSPSSVERGELIJK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butSPSSVERGELIJK.Click
        Dim S As String
        Dim A() As String
        Dim F As IO.StreamReader
        Dim I, J, n, m, c, teller As Integer
        Dim X1, X2 As Double
        Dim ESPS, EXML, x As String

        Dim SPSSVELDEN As New SortedList
        Dim SPSSDIFF As New SortedList
        Dim T() As String
        Dim SW As IO.StreamWriter
        Dim SPSSFULLNAME As String


        teller = 0
        SPSSFULLNAME = CU.G.P.GetFULLNAMEinENQ("SPSSTESTOUT.dat")
        F = My.Computer.FileSystem.OpenTextFileReader(SPSSFULLNAME)
        S = F.ReadToEnd()
        S = S.Replace(ControlChars.Cr, "")
        T = S.Split(ControlChars.Lf)


        ' c becomes the data row count: "hdr\nr1\nr2\n" splits into 4 parts, the empty last one is
        ' dropped (3) and the header removed (2). It must equal RDBTOTAL.ROWS because rows are
        ' matched by position.
        c = T.Length

        S = T(c - 1)
        If S = "" Then
            c = c - 1
        End If
        c = c - 1
        n = G.MAIN.TASK_JS.RDBTOTAL.ROWS
        F.Close()
        If c <> n Then
            MsgBox(CStr(c) & " en " & CStr(n) & " verschillen")
            Exit Sub
        End If
        SPSSFULLNAME = CU.G.P.GetFULLNAMEinENQ("SPSSVELDEN.txt")

        If Not My.Computer.FileSystem.FileExists(SPSSFULLNAME) Then
            MsgBox(" de SPSS te vergelijken veldenlijst (;) ontbreekt)")
            Exit Sub
        End If


        F = My.Computer.FileSystem.OpenTextFileReader(SPSSFULLNAME)
        ' Only the first line of SPSSVELDEN.txt is read, as semicolon-separated field names.
        S = F.ReadLine
        F.Close()
        SPSSFULLNAME = "c:\temp\SPSSVERGELIJK.txt"
        My.Computer.FileSystem.CreateDirectory("c:\temp")
        SW = My.Computer.FileSystem.OpenTextFileWriter(SPSSFULLNAME, False)

        ' vernietig alle velden
        A = S.Split(";")
        ' -1 marks a name with no column found yet; duplicate names collapse into one key, and
        ' Toegangscode is added because every row is matched on it.
        For Each S In A
            SPSSVELDEN(S) = -1
        Next
        SPSSVELDEN("Toegangscode") = -1

        A = T(0).Split(ControlChars.Tab)
        For Each ESPS In SPSSVELDEN.Keys
            ' Enumerating the copy in SPSSDIFF lets column indexes be stored into SPSSVELDEN
            ' without changing the list being enumerated.
            SPSSDIFF(ESPS) = "X"
        Next
        For Each ESPS In SPSSDIFF.Keys
            ' The scan continues past a match, so with duplicate header names the last column
            ' wins; any name missing from the SPSS header aborts the check.
            For J = 0 To A.Length - 1
                EXML = A(J)

                If ESPS = EXML Then
                    SPSSVELDEN(ESPS) = J

                End If
            Next
            If SPSSVELDEN(ESPS) = -1 Then
                SW.Close()
                MsgBox(ESPS & " niet gevonden")
                Exit Sub
            End If
        Next

        For J = 0 To A.Length - 1
            EXML = A(J)

            If EXML = "Toegangscode" Then
                SPSSVELDEN("Toegangscode") = J

            End If
        Next

        ''''''' tot  nu toe hebben wwe alle congruente kolommen in de spss textfile
        ' nu nog de kolom in SPSSVELDEN herkennen

        ' er is nog een rij meer dan het aantal RDBTOTAL rijen.

        For J = 1 To c  ' er is nog een rij meer dan het aantal RDBTOTAL rijen.

            A = T(J).Split(ControlChars.Tab) ' lees rij in

            G.MAIN.TASK_JS.RDBTOTAL.SELECTROW(J - 1)  ' selecteer gezochte respondennt

            ESPS = A(SPSSVELDEN("Toegangscode")) ' kijk naar veldnr.
            EXML = G.MAIN.TASK_JS.RDBTOTAL.D("Toegangscode")

            ' Access codes are compared as exact strings before any value, so rows in a different
            ' order stop the check at the first one.
            If ESPS <> EXML Then ' twee rijen met toegangscode komen niet overeen
                SW.Close()
                MsgBox(ESPS & " en " & EXML & " verschillen")
                Exit Sub
            End If

            ''' nu is gevonde juiste rij en kan de vergelijking gemaakt

            For Each x In SPSSVELDEN.Keys
                ' Commas become dots because Val reads only a dot as decimal separator; after
                ' rounding to two decimals "3,456" and "3.46" both give 3.46 and match, and any
                ' two texts Val reads as 0 also match.
                ESPS = A(SPSSVELDEN(x)).Replace(",", ".") ' Spss veld data
                EXML = G.MAIN.TASK_JS.RDBTOTAL.D(x).Replace(",", ".") ' xml data

                X1 = Val(ESPS)
                X1 = Math.Round(X1, 2)

                X2 = Val(EXML)
                X2 = Math.Round(X2, 2)
                ' Each pair is logged before comparing, so after a mismatch the log's last line
                ' shows it; teller counts every compared field, Toegangscode included.
                teller = teller + 1
                SW.WriteLine(x & " " & ESPS & " " & EXML)

                If X1 <> X2 Then
                    SW.Close()
                    MsgBox(CStr(X1) & " en " & CStr(X2) & " verschillen")
                    Exit Sub
                End If


            Next x

        Next J
        SW.Close()
        MsgBox("ok: " & CStr(teller) & " zijn gechecked: zie " & SPSSFULLNAME)
    End Sub
#End Region


    ''' <summary>
    ''' Same export as butXML2CSV but over RDBTOTAL, written to PIVOT_TEST.txt with a header line
    ''' and a trailing line feed on every row.
    ''' </summary>
    Private Sub butXML2CSVPIVOT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butXML2CSVPIVOT.Click
        ' van SPSs data naar txt met tab
        Dim S, X, SO As String
        Dim B As IO.StreamWriter
        ' data deur de veldnaam

        S = " dit is voor testen in een excel pivot table: .txt is nodig!!!"

        MsgBox(S)

        S = ""
        For Each X In G.MAIN.TASK_JS.RDBTOTAL.V
            If S = "" Then
                S = X
            Else
                S = S & ControlChars.Tab & X
            End If
        Next
        SO = S & ControlChars.Lf

        For J = 0 To G.MAIN.TASK_JS.RDBTOTAL.ROWS - 1

            G.MAIN.TASK_JS.RDBTOTAL.SELECTROW(J)
            S = ""
            For Each Y In G.MAIN.TASK_JS.RDBTOTAL.V

                ' haal c uit xml en shuif naar SELECT
                X = G.MAIN.TASK_JS.RDBTOTAL.D(Y)


                If S = "" Then
                    S = X

                Else
                    S = S & ControlChars.Tab & X
                End If

            Next Y

            SO = SO & S & ControlChars.Lf

        Next J


        S = CU.G.P.GetFULLNAMEinENQ("PIVOT_TEST.txt")

        B = My.Computer.FileSystem.OpenTextFileWriter(S, False)
        B.Write(SO)
        B.Close()
        MsgBox("done")
    End Sub

End Class
