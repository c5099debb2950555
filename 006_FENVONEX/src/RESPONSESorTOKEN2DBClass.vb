' Splits comma-separated text that may hold double-quoted values, and loads a pair of CSV files
' into a CU_SD store. GetIt puts its input in JSONSTRING. It then has PARSE_STAP1 replace each
' quoted value with a numbered %NN placeholder kept in CHUNKS, splits on commas and puts the
' quoted values back, so commas inside quotes do not split an item. GetRDB reads a short CSV, a
' long CSV with the same row and column layout, an optional label file that maps header names to
' store column names, and an optional selection list. It fills RDB row by row, adds year columns
' for date-time fields and saves it.
Imports CU

Public Class RESPONSESorTOKEN2DBClass
    ''' <summary>
    ''' Quoted values found by PARSE_STAP1, keyed by two-digit counter strings such as "01" and
    ''' "02". The list is cleared on each parse and read by GetIt, so the parse must run before the
    ''' lookup.
    ''' </summary>
    Dim CHUNKS As New SortedList
    Dim JSONSTRING As String


    ''' <summary>
    ''' Walks the input one character at a time, with INTEXT tracking whether it is inside quotes.
    ''' Example: a,"x,y",b becomes a,%01,b with CHUNKS("01") = x,y.
    ''' </summary>
    Private Sub PARSE_STAP1()
        Dim INTEXT As Boolean = False

        Dim I As Integer
        Dim XL As Integer
        Dim CHUNKCOUNTER As Integer
        CHUNKS.Clear()
        I = 0
        CHUNKCOUNTER = 0

        XL = JSONSTRING.Length
        Dim CLEAN As String = ""

        Dim A As String, AA As String
        Dim CHUNK As String = ""
        Do While I < XL
            A = JSONSTRING.Substring(I, 1)
            I = I + 1
            If I < XL Then AA = JSONSTRING.Substring(I, 1) Else AA = ""

            If INTEXT Then
                ' Inside quotes, a doubled quote stands for one literal quote: one is kept and the
                ' second is skipped, so "say ""hi""" yields say "hi".
                If A = """" And AA = """" Then
                    CHUNK = CHUNK & A
                    I = I + 1
                ElseIf A = """" Then
                    INTEXT = False
                    CHUNKCOUNTER = CHUNKCOUNTER + 1
                    ' The counter gives unique keys, so SortedList.Add never sees a duplicate.
                    ' Past 99 the key simply grows to three digits.
                    Dim S As String = Format(CHUNKCOUNTER, "00")
                    CHUNKS.Add(S, CHUNK)
                    CHUNK = ""
                    CLEAN = CLEAN & "%" & S
                Else
                    CHUNK = CHUNK & A
                End If
            Else
                ' A quote with no closing quote never reaches CHUNKS; after the loop it is kept
                ' with its text as plain text.
                If A = """" Then
                    'start
                    CHUNK = ""
                    INTEXT = True
                Else
                    CLEAN = CLEAN & A
                End If
            End If
        Loop
        If INTEXT Then CLEAN = CLEAN & """" & CHUNK
        JSONSTRING = CLEAN
    End Sub
    ''' <summary>
    ''' Returns a 1-based Collection of the comma-separated items in TIN, with quoted items restored
    ''' without their quotes. An empty TIN gives one empty item.
    ''' </summary>
    Function GetIt(ByVal TIN As String) As Collection
        JSONSTRING = TIN
        PARSE_STAP1()
        Dim SS() As String
        Dim S As String
        Dim CLEAN As String

        'de basis
        Dim RET As New Collection
        ' The split happens only after placeholders have replaced the quoted text, so commas
        ' inside quotes are kept.
        SS = JSONSTRING.Split(",")
        For Each S In SS
            CLEAN = S.Trim
            ' Any trimmed item starting with "%" is looked up in CHUNKS. Plain items are added
            ' trimmed too.
            If CLEAN.StartsWith("%") Then
                ' Removes every % in the item, leaving the key, such as 01.
                CLEAN = CLEAN.Replace("%", "")
                RET.Add(CHUNKS(CLEAN), Nothing, Nothing, Nothing)
            Else
                RET.Add(CLEAN, Nothing, Nothing, Nothing)

            End If

        Next
        Return RET
    End Function

    ''' <summary>
    ''' Returns False after a message on any failure before saving. On success, RDB is cleared,
    ''' refilled and saved.
    ''' </summary>
    Function GetRDB(ByVal FNSHORT As String, ByVal FNLONG As String, ByVal LABELNAME As String, ByVal RDB As CU_SD, Optional ByVal FNLONGSELECT As String = "") As Boolean
        'See also http://www.vbforums.com/showthread.php?701808-How-to-quot-discover-quot-a-file-encoding%28UNICODE-ASCII-UTF8-with-or-without-BOM%29

        '===================================================================================================================
        '  call in Form1, when requested

        Dim RECSCSV, R As String
        Dim REGELS(), INPUTREGEL() As String

        'short
        Dim CATlong As String
        Dim CATshortName As String
        Dim VE As String
        Dim CATSWAARDEN As New SortedList 'SBU65JAAR, ---                GemUit, Uitgaven
        Dim I, J, AANTALRECS, aantalcolsCAT, RECNRr As Integer
        Dim TEKSTCOLSRIJ1 As Collection
        Dim LABELCATS As Boolean
        Dim LABELSR As IO.StreamReader
        Dim LABELVALUES As New SortedList       ' van GemUit  -----  omzetten in GemUitname case behalve

        'long
        Dim LONGVALUE As String


        If Not My.Computer.FileSystem.FileExists(FNSHORT) Then
            MsgBox(" fnf: " & FNSHORT)
            Return False
        End If
        If Not LABELNAME = "" Then
            If Not My.Computer.FileSystem.FileExists(LABELNAME) Then
                MsgBox(" fnf: " & LABELNAME)
                Return False
            End If
            LABELCATS = True
        Else
            LABELCATS = False
        End If

        RDB.CLEAR()
        Dim ROWCOLSLONG As Collection
        Dim ROWCOLSSHORT As Collection = G.U.ConvertDelimitedCSV(FNSHORT)

        Dim SELSLIST As String
        ROWCOLSLONG = G.U.ConvertDelimitedCSV(FNLONG)
        SELSLIST = ""
        ' Entries in the selection text are matched in the form |&name|, see the column loop.
        If Not FNLONGSELECT = "" Then SELSLIST = CU.G.U.GetText(FNLONGSELECT, "", "", False, CU.UtilityClass.MAP.IDLE)

        If Not G.U.CheckDelimited(ROWCOLSSHORT) Then
            MsgBox("er is een fout bij inlezen CSV")
            Return False
        End If

        'short
        AANTALRECS = ROWCOLSSHORT.Count
        ' Row 1 of the short file is the header, and its field count sets the width that every
        ' data row must match.
        TEKSTCOLSRIJ1 = ROWCOLSSHORT(1)
        aantalcolsCAT = TEKSTCOLSRIJ1.Count()
        '   ATTENTION skipping first line header fnlong an data in short file
        If LABELCATS Then
            LABELSR = My.Computer.FileSystem.OpenTextFileReader(LABELNAME)
            RECSCSV = LABELSR.ReadToEnd
            RECSCSV = RECSCSV.Replace(vbCr, "")
            REGELS = RECSCSV.Split(vbLf)
            LABELSR.Close()
            For Each R In REGELS
                ' Label lines are name=value and lines without = are skipped. A value of - maps
                ' the name to itself.
                If R.Trim = "" Or Not R.Contains("=") Then Continue For
                INPUTREGEL = R.Split("=")
                If INPUTREGEL(1) = "-" Then
                    LABELVALUES(INPUTREGEL(0)) = INPUTREGEL(0)
                Else
                    LABELVALUES(INPUTREGEL(0)) = INPUTREGEL(1)
                End If
            Next
        End If

        Dim RECROWS As Collection
        Dim RECROWSLONG As Collection

        '    'load 1d file short
        For I = 2 To AANTALRECS
            RECROWS = ROWCOLSSHORT(I)
            ' The long file is read at the same row index as the short file, so both must list
            ' rows in the same order.
            RECROWSLONG = ROWCOLSLONG(I)
            ' Rows with fewer than two fields, such as blank lines, are skipped rather than
            ' counted as errors.
            If Not RECROWS.Count >= 2 Then Continue For

            If Not RECROWS.Count = aantalcolsCAT Then
                MsgBox("lint count error in GetRDB")
                Return False
            End If
            ' get unique ID
            RECNRr = CInt(RECROWS.Item(1))    'always first FNSHORT!
            RDB.ADDROW()
            ' set static and dates
            RDB.D("LSDBUPDATE", CU.G.U.GetNOW)
            RDB.D("LSDBCHANGED", "-")
            For J = 1 To aantalcolsCAT
                CATshortName = CStr(RECROWS.Item(J)) 'voor de CHANGED is handig
                LONGVALUE = CStr(RECROWSLONG.Item(J))
                CATlong = CStr(TEKSTCOLSRIJ1.Item(J))

                If Not SELSLIST = "" Then                                   'tegen &
                    ' The pipe appended to SELSLIST lets the last entry match too. For example,
                    ' |&Status with header Status matches |&Status|, and that column then takes
                    ' the long file's value.
                    If (SELSLIST & "|").Contains("|&" & CATlong & "|") Then CATshortName = LONGVALUE
                End If

                VE = ""
                If LABELCATS Then
                    ' A header absent from the label file gives Nothing, which CStr turns into an
                    ' empty string.
                    VE = CStr(LABELVALUES(CATlong))     'vertaalde naam
                End If


                ' EXCEPTION
                If VE = "" Then
                    MsgBox(" ernstige fout bij verwerking: doe tabula rasa")
                    Return False
                End If
                RDB.D(VE, CATshortName)
                ' Only values that parse as dates and are longer than ten characters, such as a
                ' date followed by a time, are counted per column. Those columns get a year column
                ' in the second pass.
                If IsDate(CATshortName) And CATshortName.Length > 10 Then
                    If CATSWAARDEN.ContainsKey(VE) Then
                        CATSWAARDEN(VE) += 1
                    Else
                        CATSWAARDEN(VE) = 1
                    End If

                End If

            Next J
        Next I

        ' Second pass: for every stored row, each counted column elm gets elm & "JAAR". That
        ' column holds the value's first four characters, or "0" when the value has four or fewer.
        For I = 0 To RDB.ROWS() - 1
            If Not RDB.SELECTROW(I) Then MsgBox("overflow")
            For J = 1 To aantalcolsCAT
                For Each elm In CATSWAARDEN.Keys
                    R = RDB.D(elm)
                    If R.Length > 4 Then RDB.D(elm & "JAAR", R.Substring(0, 4)) Else RDB.D(elm & "JAAR", "0")
                Next
            Next J
        Next I

        ' Saved once, after all rows and year columns are written.
        RDB.SAVE(False)
        Return True

    End Function
    ''' <summary>
    ''' Reports a missing FN. Otherwise it shows a notice and returns False without reading FN or
    ''' changing RDB.
    ''' </summary>
    Function GetRDBTOK(ByVal FN As String, ByVal RDB As CU_SD) As Boolean
        'See also http://www.vbforums.com/showthread.php?701808-How-to-quot-discover-quot-a-file-encoding%28UNICODE-ASCII-UTF8-with-or-without-BOM%29
        '===================================================================================================================
        '  call in Form1, when requested

        Dim ROWCOLSGEEN As New Collection
        Dim ROWCOLS As New Collection

        'short
        If Not My.Computer.FileSystem.FileExists(FN) Then
            MsgBox(" fnf: " & FN)
            Return False
        End If

        MsgBox("dit onderdeel moet nog aangepast worden met de nieuwe CSV")
        Return False

    End Function

End Class
