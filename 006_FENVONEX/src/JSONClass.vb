' Parses JSON text into a tree of CU.JSONobj nodes with a hand-written recursive-descent reader.
' It also checks a login against a JSON-RPC server by asking for a session key and releasing it
' again. All parse methods share one cursor, INDEX over JS and bounded by MAX, which Parse sets
' up; each reader skips spaces, LF and CR, then either consumes its token or, in ParseGetChar and
' ParseGetnull, puts INDEX back. ParseAndAddJSON and ParseArray recurse into each other and attach
' each new node to its parent before filling it, so a partly built tree survives a failure, and
' errors show a message box and return False or Nothing up the chain. Contact calls Contact1 up to
' three times and reads its outcome from the RETURNSTATUS field.
Imports CU

''' <summary>
''' The parse cursor lives in instance fields, so one instance parses one text at a time; Parse
''' resets them on each call.
''' </summary>
Public Class JSONClass
    Inherits CU.JSONClass
    ''' <summary>
    ''' States of the loops in ParseAndAddJSON and ParseArray: a key is expected (first, or after a
    ''' comma), a value is expected, or a value was read and a comma or closing bracket must follow.
    ''' START_FIRST_DIC_KEY differs from START_DIC_KEY only in accepting an empty object.
    ''' </summary>
    Enum PSTATE
        START_DIC_VAL
        VAL_DONE
        START_FIRST_DIC_KEY
        START_DIC_KEY
    End Enum

    Dim CHUNKS As New SortedList

    Dim JSONSTRING As String
    ''' <summary>
    ''' Number of values read in the list being parsed. ParseArray sets it to zero on entry, and it
    ''' is used only in error messages, including those of ParseAndAddJSON.
    ''' </summary>
    Dim ParseArrayCNT As Integer

    ''' <summary>
    ''' The whole input of the last Parse call, written to PARSEERROR.txt when a list or object ends
    ''' badly.
    ''' </summary>
    Dim FORDUMP As String
    ''' <summary>
    ''' Outcome of the last Contact1 call: 1 session key received, 2 bad user name or password, 3
    ''' empty reply, 0 any other failure; Contact sets -1 before its tries.
    ''' </summary>
    Dim RETURNSTATUS As Integer
    Public JSONANSWER As New SortedList
    Public JSONANSWERTYPE As New SortedList
    ''' <summary>
    ''' Cursor into JS shared by all parse methods; each reader leaves it just past what it
    ''' consumed.
    ''' </summary>
    Dim INDEX As Integer = 0
    ''' <summary>
    ''' Length of JS; each loop stops at INDEX = MAX, which is how running out of input is detected.
    ''' </summary>
    Dim MAX As Integer = 0
    Dim JS As String = ""

    ''' <summary>
    ''' Skips spaces, LF and CR, then reads one quoted string and returns its content without the
    ''' quotes, with INDEX past the closing quote. Returns Nothing if the next character is not a
    ''' quote or the string never closes; the skipped whitespace stays consumed either way. Example:
    ''' at   "ab\"c", IB is 3 and TELL reaches 5, so the raw content ab\"c becomes ab"c and INDEX
    ''' stops on the comma.
    ''' </summary>
    Private Function ParseGetS() As String
        Dim IB, TELL As Integer
        Dim C As String
        Dim VOORTGEZET As Boolean
        Dim HASESC As Boolean = False
        Dim ANS As String = ""

        IB = -1
        TELL = 0
        VOORTGEZET = False
        While INDEX < MAX
            C = JS.Substring(INDEX, 1)

            If VOORTGEZET Then
                If C = "\" Then
                    INDEX += 1
                    TELL += 1
                    HASESC = True
                    ' A backslash as the last character returns "", not Nothing, so callers store
                    ' it as an empty string value.
                    If INDEX = MAX Then
                        MsgBox("parse error in ParseGetS")
                        Return ""
                    End If
                    C = JS.Substring(INDEX, 1)
                    INDEX += 1
                    TELL += 1
                ElseIf C = """" Then
                    VOORTGEZET = False
                    INDEX += 1
                    ' TELL counts both characters of each escape pair, so the substring spans the
                    ' raw text and the pairs are undone below.
                    ANS = JS.Substring(IB, TELL)
                    ' Only the pairs \" and \\ are turned back into single characters; any other
                    ' backslash pair stays as written.
                    If HASESC Then
                        ANS = ANS.Replace("\""", """")
                        ANS = ANS.Replace("\\", "\")
                    End If
                    Return ANS
                Else
                    TELL += 1
                    INDEX += 1
                End If
            ElseIf C = """" Then
                VOORTGEZET = True
                IB = INDEX + 1
                INDEX += 1
            ElseIf C = " " Or C = vbLf Or C = vbCr Then
                INDEX += 1
            Else
                Return Nothing
            End If
        End While
        Return Nothing
    End Function
    ''' <summary>
    ''' Consumes the single character C after any spaces, LF and CR and returns True. Otherwise it
    ''' restores INDEX to where it was, whitespace included, so the caller can try another token. If
    ''' only whitespace remains, it returns False with INDEX left at the end.
    ''' </summary>
    Private Function ParseGetChar(ByVal C As String) As Boolean
        Dim INDEXBACK As Integer
        Dim X As String

        INDEXBACK = INDEX
        While INDEX < MAX
            X = JS.Substring(INDEX, 1)
            If X = " " Or X = vbLf Or X = vbCr Then
                INDEX += 1
            ElseIf X = C Then
                INDEX += 1
                Return True
            Else
                INDEX = INDEXBACK
                Return False
            End If
        End While
        Return False
    End Function
    ''' <summary>
    ''' Looks at the first character after spaces, LF and CR without consuming it, to decide whether
    ''' ParseGetInt should run. The whitespace stays consumed; at the end of input it returns False.
    ''' </summary>
    Private Function ParseIsInt() As Boolean
        Dim X As String
        Dim I As Integer


        While INDEX < MAX
            X = JS.Substring(INDEX, 1)
            If X = " " Or X = vbLf Or X = vbCr Then
                INDEX += 1
            Else
                Try
                    ' CInt of one character passes only for a digit; a minus sign starts a negative
                    ' number, and t and f start true and false.
                    If Not "-tf".Contains(X) Then I = CInt(X)
                Catch ex As Exception
                    Return False
                End Try
                Return True
            End If
        End While
        Return False
    End Function
    ''' <summary>
    ''' Collects the characters of a number, true or false until the first character outside that
    ''' set, which it leaves unread. Spaces, LF and CR among them are skipped, so "1 2," reads as
    ''' "12". The collected text is checked below; on failure a message box shows and Nothing is
    ''' returned.
    ''' </summary>
    Private Function ParseGetInt() As String
        Dim C As String
        Dim I As Integer
        Dim IC As Boolean
        Dim INT As String

        INT = ""
        While INDEX < MAX
            C = JS.Substring(INDEX, 1)
            If C = " " Or C = vbLf Or C = vbCr Then
                INDEX += 1
            Else
                Try
                    ' Example: "123," gives "123" and leaves INDEX on the comma. Sign, point and
                    ' exponent are read with the digits, and so are the letters of true and false.
                    If Not "-+.eEtrufals".Contains(C) Then I = CInt(C)
                    IC = True
                    INT += C
                    INDEX += 1
                Catch ex As Exception

                    If IC = False Then
                        MsgBox("no number " & G.P.ENQNAME)
                        Return Nothing
                    End If
                    Try
                        ' The text comes back whole, so a number beyond the Integer range or with a
                        ' point keeps its value; anything but a number, true or false fails.
                        If INT <> "true" And INT <> "false" Then Double.Parse(INT, Globalization.CultureInfo.InvariantCulture)
                        Return INT
                    Catch ex2 As Exception
                        MsgBox("int error ??? " & G.P.ENQNAME)
                        Return Nothing
                    End Try
                End Try

            End If
        End While
        ' Input that ends straight after the digits returns Nothing, not the number.
        Return Nothing
    End Function
    ''' <summary>
    ''' Reads the next four characters other than spaces, LF and CR and returns True, with them
    ''' consumed, only if they spell null. Otherwise, or when fewer than four remain, INDEX goes
    ''' back to where it was.
    ''' </summary>
    Private Function ParseGetnull() As Boolean
        Dim INDEXBACK As Integer
        Dim ANS As String
        Dim C As String
        Dim HOEVEEL As Integer
        INDEXBACK = INDEX
        ANS = ""
        HOEVEEL = 0
        While INDEX < MAX
            C = JS.Substring(INDEX, 1)
            If C = " " Or C = vbLf Or C = vbCr Then
                INDEX += 1
            Else
                ANS += C
                HOEVEEL += 1
                INDEX += 1
                If HOEVEEL = 4 Then
                    If ANS = "null" Then
                        Return True
                    Else
                        INDEX = INDEXBACK
                        Return False
                    End If
                End If

            End If
        End While
        INDEX = INDEXBACK
        Return False
    End Function

    ''' <summary>
    ''' Reads a list whose opening [ the caller has consumed, stores it under KEY in the object PA,
    ''' and fills it up to and including the closing ]. Returns False on any error or on running out
    ''' of input. Values are tried as string, nested list (refused), object, number or true/false,
    ''' then null. Example: [1,] fails, because the empty check applies only before the first value
    ''' and ] is no value.
    ''' </summary>
    Private Function ParseArray(ByVal PA As CU.JSONobj, ByVal KEY As String) As Boolean


        Dim AR As New CU.JSONobj

        Dim C As String
        Dim NS As String
        Dim MODE As PSTATE
        Dim ARINT As Integer = 0

        ParseArrayCNT = 0
        ' A list is accepted only as the value of an object member, never at the top level or
        ' inside another list.
        If PA.IKBEN <> CU.JSONobj.IKBENE.DIC Then
            MsgBox("vreemde [ fout " & G.P.ENQNAME)
            Return False
        End If
        ' The list is linked in before its items are read, so the parent keeps whatever was parsed
        ' if a later item fails.
        PA.DIC(KEY) = AR
        AR.IKBEN = CU.JSONobj.IKBENE.AR
        MODE = PSTATE.START_DIC_VAL
        While INDEX < MAX
            C = JS.Substring(INDEX, 1)
            Select Case MODE
                Case PSTATE.START_DIC_VAL
                    ' An empty list "[]" ends at once.
                    If AR.AR.Count = 0 AndAlso ParseGetChar("]") Then Return True
                    NS = ParseGetS()
                    If NS IsNot Nothing Then
                        ParseAndAddString(AR, NS)
                    ElseIf ParseGetChar("[") Then
                        MsgBox("[ in [ kan dit??? " & G.P.ENQNAME)
                        Return False

                    ElseIf ParseGetChar("{") Then
                        If Not ParseAndAddJSON(AR) Then Return False

                    ElseIf ParseIsInt() Then
                        NS = ParseGetInt()
                        If NS Is Nothing Then Return False
                        ' Example: 42 becomes an INT node holding 42, while 3000000000, 1.5 and
                        ' true become STRING nodes holding that text.
                        If Integer.TryParse(NS, ARINT) Then ParseAndAddInt(AR, ARINT) Else ParseAndAddString(AR, NS)

                    ElseIf ParseGetnull() Then
                        ParseAndAddnull(AR, ARINT)
                    Else
                        MsgBox("VAL error " & G.P.ENQNAME)
                        Return False
                    End If
                    MODE = PSTATE.VAL_DONE
                Case PSTATE.VAL_DONE
                    ' Incremented on each entry to VAL_DONE, so after the third value the count is
                    ' 3.
                    ParseArrayCNT += 1
                    If ParseGetChar(",") Then
                        MODE = PSTATE.START_DIC_VAL

                    ElseIf ParseGetChar("]") Then
                        Return True
                    Else
                        MsgBox("END parse error at : " & ParseArrayCNT & " " & G.P.ENQNAME)
                        G.U.WriteText("PARSEERROR.txt", FORDUMP, CU.UtilityClass.MAP.TEMP)
                        Return False
                    End If
            End Select
        End While
        Return False
    End Function

    ''' <summary>
    ''' Creates a STRING node holding VAL and attaches it to PA: under KEY if PA is an object, which
    ''' then needs a non-empty KEY, or at the end if PA is a list, where KEY is ignored. Any other
    ''' kind of PA is refused with a message.
    ''' </summary>
    Private Function ParseAndAddString(ByVal PA As CU.JSONobj, ByVal VAL As String, Optional ByVal KEY As String = "") As Boolean
        Dim AR As New CU.JSONobj
        If PA.IKBEN = CU.JSONobj.IKBENE.DIC Then
            If KEY = "" Then
                MsgBox("no key in stringadd " & G.P.ENQNAME)
                Return False
            End If
            PA.DIC(KEY) = AR
            AR.IKBEN = CU.JSONobj.IKBENE.STRING
            AR.S = VAL
            Return True
        ElseIf PA.IKBEN = CU.JSONobj.IKBENE.AR Then
            PA.AR.Add(AR)
            AR.IKBEN = CU.JSONobj.IKBENE.STRING
            AR.S = VAL
            Return True
        Else
            MsgBox("bad PA type stringadd " & G.P.ENQNAME)
            Return False
        End If
    End Function

    ''' <summary>
    ''' Same attachment rules as ParseAndAddString, for an INT node holding VAL.
    ''' </summary>
    Private Function ParseAndAddInt(ByVal PA As CU.JSONobj, ByVal VAL As Integer, Optional ByVal KEY As String = "") As Boolean
        Dim AR As New CU.JSONobj
        If PA.IKBEN = CU.JSONobj.IKBENE.DIC Then
            If KEY = "" Then
                MsgBox("no key in intadd " & G.P.ENQNAME)
                Return False
            End If
            PA.DIC(KEY) = AR
            AR.IKBEN = CU.JSONobj.IKBENE.INT
            AR.I = VAL
            Return True
        ElseIf PA.IKBEN = CU.JSONobj.IKBENE.AR Then
            PA.AR.Add(AR)
            AR.IKBEN = CU.JSONobj.IKBENE.INT
            AR.I = VAL

            Return True
        Else
            MsgBox("bad PA type intadd " & G.P.ENQNAME)
            Return False
        End If
    End Function
    ''' <summary>
    ''' Same attachment rules as ParseAndAddString, for a NULL node that carries no value.
    ''' </summary>
    Private Function ParseAndAddnull(ByVal PA As CU.JSONobj, Optional ByVal KEY As String = "") As Boolean
        Dim AR As New CU.JSONobj
        If PA.IKBEN = CU.JSONobj.IKBENE.DIC Then
            If KEY = "" Then
                MsgBox("no key in nulladd " & G.P.ENQNAME)
                Return False
            End If
            PA.DIC(KEY) = AR
            AR.IKBEN = CU.JSONobj.IKBENE.NULL
            Return True
        ElseIf PA.IKBEN = CU.JSONobj.IKBENE.AR Then
            PA.AR.Add(AR)
            AR.IKBEN = CU.JSONobj.IKBENE.NULL
            Return True
        Else
            MsgBox("bad PA type nulladd " & G.P.ENQNAME)
            Return False
        End If
    End Function

    ''' <summary>
    ''' Reads an object whose opening { the caller has consumed. It creates a DIC node, attaches it
    ''' to PA by the same rules as the other add helpers, then reads quoted keys, each followed by a
    ''' colon and a value, until the closing }. Example: {"a":1,} fails with "no key", because after
    ''' a comma only START_DIC_KEY is entered, which has no empty check.
    ''' </summary>
    Private Function ParseAndAddJSON(ByVal PA As CU.JSONobj, Optional ByVal PAKEY As String = "") As Boolean

        Dim S As String
        Dim KEY As String
        Dim VAL As String
        Dim MODE As PSTATE = PSTATE.START_FIRST_DIC_KEY
        Dim ARINT As Integer
        Dim AR As New CU.JSONobj


        If PA.IKBEN = CU.JSONobj.IKBENE.DIC Then
            If PAKEY = "" Then
                MsgBox("no key in JSONadd " & G.P.ENQNAME)
                Return False
            End If
            PA.DIC(PAKEY) = AR
            AR.IKBEN = CU.JSONobj.IKBENE.DIC
        ElseIf PA.IKBEN = CU.JSONobj.IKBENE.AR Then
            PA.AR.Add(AR)
            AR.IKBEN = CU.JSONobj.IKBENE.DIC
        Else
            MsgBox("bad PA type JSONadd " & G.P.ENQNAME)
            Return False
        End If
        KEY = ""
        While INDEX < MAX
            S = JS.Substring(INDEX, 1)
            Select Case MODE
                Case PSTATE.START_FIRST_DIC_KEY, PSTATE.START_DIC_KEY
                    ' An empty object "{}" ends at once.
                    If MODE = PSTATE.START_FIRST_DIC_KEY AndAlso ParseGetChar("}") Then Return True
                    KEY = ParseGetS()
                    If KEY Is Nothing Then
                        MsgBox("no key " & G.P.ENQNAME)
                        Return False
                    End If
                    If Not ParseGetChar(":") Then
                        MsgBox("no : " & G.P.ENQNAME)
                        Return False
                    End If
                    MODE = PSTATE.START_DIC_VAL
                Case PSTATE.START_DIC_VAL
                    VAL = ParseGetS()
                    If VAL IsNot Nothing Then
                        ParseAndAddString(AR, VAL, KEY)
                    ElseIf ParseGetChar("[") Then
                        ' ParseArray stores the list under KEY itself, so no add helper is called
                        ' here.
                        If Not ParseArray(AR, KEY) Then
                            MsgBox("[ error " & G.P.ENQNAME)
                            Return False
                        End If
                    ElseIf ParseGetChar("{") Then
                        ' The nested object is attached to AR under KEY and reads up to its own },
                        ' then this loop goes on with the comma or brace after it.
                        If Not ParseAndAddJSON(AR, KEY) Then Return False
                    ElseIf ParseIsInt() Then
                        VAL = ParseGetInt()
                        If VAL Is Nothing Then Return False
                        ' A whole number in the Integer range is stored as INT; any other number, true
                        ' and false are stored as their text.
                        If Integer.TryParse(VAL, ARINT) Then ParseAndAddInt(AR, ARINT, KEY) Else ParseAndAddString(AR, VAL, KEY)
                    ElseIf ParseGetnull() Then
                        ParseAndAddnull(AR, KEY)
                    Else
                        MsgBox("VAL error " & G.P.ENQNAME)
                        Return False
                    End If
                    MODE = PSTATE.VAL_DONE
                Case PSTATE.VAL_DONE
                    If ParseGetChar(",") Then
                        MODE = PSTATE.START_DIC_KEY

                    ElseIf ParseGetChar("}") Then
                        Return True
                    Else
                        MsgBox("END parse error at AR: " & ParseArrayCNT & " " & G.P.ENQNAME)
                        G.U.WriteText("PARSEERROR.txt", FORDUMP, CU.UtilityClass.MAP.TEMP)
                        Dim I As Integer
                        Dim S2 As String
                        ' Besides the whole input, the unread rest from INDEX on goes to
                        ' PARSEERRORpart.txt, showing where reading stopped.
                        I = INDEX
                        S2 = ""
                        While I < MAX
                            S2 += JS.Substring(I, 1)
                            I += 1
                        End While
                        G.U.WriteText("PARSEERRORpart.txt", S2, CU.UtilityClass.MAP.TEMP)


                        Return False
                    End If
            End Select
        End While
        Return False
    End Function

    ''' <summary>
    ''' Parses one top-level object from TIN and returns its DIC node, or a node marked FOUTJSON on
    ''' failure. The input must start with { after any spaces, LF and CR, so a top-level list is
    ''' refused. Text after the root's closing brace is never read.
    ''' </summary>
    Public Function Parse(ByVal TIN As String) As CU.JSONobj
        Dim AR As New CU.JSONobj

        FORDUMP = TIN
        JS = TIN
        MAX = JS.Length
        INDEX = 0
        ' The list wrapper lets ParseAndAddJSON append the root without needing a key.
        AR.IKBEN = CU.JSONobj.IKBENE.AR
        If Not ParseGetChar("{") Then
            MsgBox("bad JSON{ " & G.P.ENQNAME)
            ' With no opening { the wrapper itself is returned, marked FOUTJSON, because it holds
            ' no element 0.
            AR.IKBEN = CU.JSONobj.IKBENE.FOUTJSON
            Return AR
        End If
        If Not ParseAndAddJSON(AR) Then
            AR.AR(0).IKBEN = CU.JSONobj.IKBENE.FOUTJSON
        End If
        ' ParseAndAddJSON adds the root object to the wrapper list before filling it, so element 0
        ' is returned even when parsing stopped partway, then marked FOUTJSON.
        Return AR.AR(0)
    End Function

    ''' <summary>
    ''' Returns True once Contact1 reports a session key. Wrong credentials and an empty reply both
    ''' raise G.LOGINERRORCNT and return False.
    ''' </summary>
    Public Function Contact() As Boolean
        Dim T As Integer
        RETURNSTATUS = -1
        ' Only status 0 ("ERROR" in the reply, or no session key in it) leads to another try. Bad
        ' credentials and an empty reply stop at once.
        For T = 1 To 3
            Contact1()
            If RETURNSTATUS = 2 Then
                MsgBox("gebruikersnaam of paswoord zijn niet correct." & vbCrLf & "Gelieve deze opnieuw in te geven." & vbCrLf & "Opgelet na 4 verkeerde pogingen zal uw account gedurende 10 minuten onbeschikbaar zijn")
                G.LOGINERRORCNT += 1
                Return False

            ElseIf RETURNSTATUS = 3 Then
                G.LOGINERRORCNT += 1
                Return False
            ElseIf RETURNSTATUS = 1 Then
                Return True
            End If
        Next T
        MsgBox("kan geen verbinding met server maken na 3 pogingen")
        Return False
    End Function
    ''' <summary>
    ''' Points G.JSON at G.P.SERVERLINK, asks for a session key with the stored user and password,
    ''' and sorts the reply into RETURNSTATUS. On success the key is released at once, so success
    ''' only shows that the login works. The reply checks are text searches done in order, so a
    ''' reply containing both the credential message and ERROR counts as status 2.
    ''' </summary>
    Private Sub Contact1()
        Dim S, HC, PW, T As String
        Dim AR, ARANS As CU.JSONobj
        G.JSON.LS_BASEURL = G.P.SERVERLINK

        S = "{""method"":""get_session_key"",""params"":[""USER"",""PW""],""id"":1}"
        PW = G.AES.DECODEB64(G.P.PASSWORD)
        ' Both placeholders are filled in one Replace, so neither value is searched for the other.
        S = S.Replace("[""USER"",""PW""]", "[""" & JsonEscape(G.P.USER) & """,""" & JsonEscape(PW) & """]")

        HC = G.JSON.SEND_COMMAND(S)
        If HC = "" Then RETURNSTATUS = 3 : MsgBox("Het lijkt alsof JSON RPC niet aan staat") : Exit Sub

        If HC.Contains("Invalid user name or password") Then RETURNSTATUS = 2 : Exit Sub
        If HC.Contains("ERROR") Then RETURNSTATUS = 0 : Exit Sub
        ' Only replies that pass the text checks are logged and parsed.
        G.U.LOG_Do(HC, True)
        AR = G.JSON.Parse(HC)
        ' A reply that did not parse, or whose result is null or a status object, holds no session
        ' key.
        If AR.IKBEN = CU.JSONobj.IKBENE.FOUTJSON OrElse AR.DIC("result").IKBEN <> CU.JSONobj.IKBENE.STRING Then RETURNSTATUS = 0 : Exit Sub
        ARANS = AR.DIC("result")
        T = ARANS.S

        S = "{""method"":""release_session_key"",""params"":[""sessionid""],""id"":1}"
        S = S.Replace("sessionid", T)
        HC = G.JSON.SEND_COMMAND(S)
        ' The reply to the release request is not examined; reaching this point is what sets
        ' status 1.
        RETURNSTATUS = 1
    End Sub

    ''' <summary>
    ''' Makes a value fit inside a JSON string literal by escaping backslashes and double quotes;
    ''' Nothing is returned unchanged. Backslashes are doubled first, so the backslashes added for
    ''' quotes are not doubled again. Example: a"b\ becomes a\"b\\.
    ''' </summary>
    Private Function JsonEscape(ByVal V As String) As String
        If V Is Nothing Then Return V
        Return V.Replace("\", "\\").Replace("""", "\""")
    End Function
End Class
