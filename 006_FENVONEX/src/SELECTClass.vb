' Shows modal button-list dialogs on one reused form: a pick-one or pick-several choice list, a
' masked text prompt, and a two-column reordering screen. Each public routine rebuilds FRM's
' controls, calls ShowDialog, and then reads back the state that the click handlers left behind.
' MYCATEGORY carries the text of the button that closed the dialog. CATS holds the answers
' currently marked, and SORTBUTS2 with SORTSW1 hold the right column and the pending pick of
' ReSort. Calls must not overlap, because they all share FRM and these fields.
Imports System.Windows.Forms
Imports CU

Public Class SELECTClass
    ''' <summary>
    ''' Text of the button that ended the dialog, such as an answer, "OK" or "CANCEL"; the callers
    ''' branch on it after ShowDialog returns.
    ''' </summary>
    Dim MYCATEGORY As String
    Dim MULTISELECT As Boolean
    ''' <summary>
    ''' Keys are the answers currently marked, and each value is the placeholder "T"; a marked
    ''' answer's button is painted Bisque.
    ''' </summary>
    Dim CATS As SortedList = New SortedList
    ''' <summary>
    ''' Default background of a freshly created Button, saved so that a deselected answer can be
    ''' repainted back to it.
    ''' </summary>
    Dim NOCOLOR As Color
    Dim FRM As Form = New Form
    ''' <summary>
    ''' Kept across calls because only buttons are disposed when FRM is rebuilt, so HInputbox can
    ''' add this same box again.
    ''' </summary>
    Dim HBOX As TextBox = New TextBox
    Public Go_SelectedString As String
    ''' <summary>
    ''' Set by CLICKON from the clicked button's Tag: the answer's array index, or -1 for CANCEL.
    ''' </summary>
    Public Go_SelectedIndex As Integer
    Public Go_OK As Boolean

    ''' <summary>
    ''' Single-choice list from an array; the result is left in Go_OK, Go_SelectedString and
    ''' Go_SelectedIndex instead of being returned.
    ''' </summary>
    Sub GoAR(ANSWERS As String(), MES As String)
        Dim ANSW As String
        Dim ANST() As String
        Dim IND As Integer
        Dim Vert As Integer = 2
        Dim BUT As Button
        Dim MLEN, TOP As Integer
        Dim ROW As Integer = 30

        ' An empty array shows a message, sets Go_OK to False and returns before any form is
        ' shown.
        If ANSWERS.Count = 0 Then
            MsgBox(" ANSWERS is leeg")
            Go_OK = False
            Exit Sub
        End If

        ' Multi-select is forced off here, so Vert stays 2 and every click closes the dialog. CATS
        ' is cleared and never filled, so no button starts out highlighted.
        MULTISELECT = False
        If MULTISELECT Then VERT = 3
        CATS.Clear()
        '********************************
        ' totaallengte bepalen
        '******************************
        ANST = ANSWERS
        For IND = 0 To ANST.Count - 1
            ANSW = ANST(IND)
            If ANSW.Length > MLEN Then MLEN = ANSW.Length
        Next
        ' MLEN is an Integer, so the product is rounded back: a longest answer of 24 characters
        ' gives 30, then a width of 300. An answer of 10 characters gives 12.5, rounded to 12,
        ' then raised to the minimum of 20.
        MLEN *= 1.25
        If MLEN < 20 Then MLEN = 20

        FRM.Width = MLEN * 10
        FRM.Text = MES

        ' Each answer and the extra rows take 30 pixels, plus a 40-pixel margin: 5 answers give
        ' (5+2)*30+40 = 250.
        FRM.Height = (ANST.Count + VERT) * ROW + 40
        ' Old buttons are disposed before the controls are cleared, so repeated calls on the
        ' reused FRM don't keep them alive.
        For Each BUT In FRM.Controls.OfType(Of Button).ToList()
            BUT.Dispose()
        Next
        FRM.Controls.Clear()

        ' Caps the form at 90% of the primary screen's height and turns on scrolling so that the
        ' lower buttons can still be reached.
        If FRM.Height > (Screen.PrimaryScreen.Bounds.Height * 0.9) Then
            FRM.Height = Screen.PrimaryScreen.Bounds.Height * 0.9
            FRM.AutoScroll = True
        End If
        FRM.StartPosition = FormStartPosition.CenterScreen
        FRM.ControlBox = False

        '********************************
        ' knoppen aanmaken
        '******************************
        For IND = 0 To ANST.Count - 1
            ANSW = ANST(IND)
            BUT = New Button
            BUT.Height = ROW
            BUT.Width = FRM.Width
            BUT.Top = TOP
            ' The Tag is the answer's index in ANSWERS; CLICKON copies it into Go_SelectedIndex.
            BUT.Tag = IND
            TOP = TOP + ROW
            BUT.Text = ANSW
            If CATS.ContainsKey(ANSW) Then
                BUT.BackColor = Color.Bisque
            End If
            FRM.Controls.Add(BUT)
            AddHandler BUT.Click, AddressOf Me.CLICKON
        Next

        ' CANCEL always sits below the answers and carries Tag -1.
        BUT = New Button
        NOCOLOR = BUT.BackColor
        BUT.Height = ROW
        BUT.Width = FRM.Width
        BUT.Top = TOP
        BUT.Tag = -1
        TOP = TOP + ROW
        BUT.Text = "CANCEL"
        AddHandler BUT.Click, AddressOf Me.CLICKON
        FRM.Controls.Add(BUT)
        FRM.TopMost = True
        FRM.ControlBox = True
        ' Preset to "CANCEL" because the control box is shown, so closing the window from its
        ' title bar counts as a cancel.
        MYCATEGORY = "CANCEL"
        FRM.ShowDialog(G.MYMAIN)
        Go_OK = True
        ' Go_OK is True even on cancel; a cancel is signalled by an empty string and index -1.
        If MYCATEGORY = "CANCEL" Then
            Go_SelectedString = ""
            Go_SelectedIndex = -1
        Else
            Go_SelectedString = MYCATEGORY
        End If
    End Sub

    ''' <summary>
    ''' ANSWERS starts with its own separator character, for example "|a|&amp;b|c". An entry
    ''' prefixed with "&amp;" starts out marked. Single-select returns the clicked text or "".
    ''' Multi-select returns the list rebuilt with the final marks, or "" on cancel.
    ''' </summary>
    Function Go(ANSWERS As String, MES As String, Optional MULTISELECT_ As Boolean = False) As String
        Dim ANSW, ANSWERSSEP, SEPARATOR As String
        Dim ANST() As String
        Dim IND As Integer
        Dim VERT As Integer
        Dim BUT As Button
        Dim MLEN, TOP As Integer
        Dim ROW As Integer = 30

        If ANSWERS = "" Then
            MsgBox(" ANSWER is leeg")
            Return ""
        End If
        MULTISELECT = MULTISELECT_
        VERT = 2
        If MULTISELECT Then VERT = 3
        CATS.Clear
        '********************************
        ' totaallengte bepalen
        '******************************
        SEPARATOR = ANSWERS.Substring(0, 1)
        ANSW = ANSWERS.Substring(1, ANSWERS.Length - 1)
        ANST = ANSW.Split(SEPARATOR)
        For IND = 0 To ANST.Count - 1
            ANSW = ANST(IND)
            ' The "&" is stripped from both the entry and ANST, so "b" is shown and recorded in
            ' CATS, and the later rebuild adds the prefix back only if it is still marked.
            If ANSW.StartsWith("&") Then
                ANSW = ANSW.Substring(1, ANSW.Length - 1)
                CATS(ANSW) = "T"
                ANST(IND) = ANSW
            End If
            If ANSW.Length > MLEN Then MLEN = ANSW.Length
        Next
        MLEN *= 1.25
        If MLEN < 20 Then MLEN = 20

        FRM.Width = MLEN * 10
        FRM.Text = MES
        For Each BUT In FRM.Controls.OfType(Of Button).ToList()
            BUT.Dispose()
        Next
        FRM.Controls.Clear()


        ' Multi-select reserves three extra rows instead of two, the third being for the OK
        ' button.
        FRM.Height = (ANST.Count + vert) * ROW + 40
        If FRM.Height > (Screen.PrimaryScreen.Bounds.Height * 0.9) Then
            FRM.Height = Screen.PrimaryScreen.Bounds.Height * 0.9
            FRM.AutoScroll = True
        End If
        FRM.StartPosition = FormStartPosition.CenterScreen
        FRM.ControlBox = False

        '********************************
        ' knoppen aanmaken
        '******************************
        For IND = 0 To ANST.Count - 1
            ANSW = ANST(IND)
            BUT = New Button
            BUT.Height = ROW
            BUT.Width = FRM.Width
            BUT.Top = TOP
            BUT.Tag = IND
            TOP = TOP + ROW
            BUT.Text = ANSW
            If CATS.ContainsKey(ANSW) Then
                BUT.BackColor = Color.Bisque
            End If
            FRM.Controls.Add(BUT)
            AddHandler BUT.Click, AddressOf CLICKON
        Next

        If MULTISELECT Then
            BUT = New Button
            BUT.Height = ROW
            BUT.Width = FRM.Width
            BUT.Top = TOP
            ' In multi-select mode, OK only records "OK" in MYCATEGORY; the marks already live in
            ' CATS.
            BUT.Tag = 0
            TOP = TOP + ROW
            BUT.Text = "OK"
            AddHandler BUT.Click, AddressOf CLICKON
            FRM.Controls.Add(BUT)
        End If

        BUT = New Button
        NOCOLOR = BUT.BackColor
        BUT.Height = ROW
        BUT.Width = FRM.Width
        BUT.Top = TOP
        BUT.Tag = -1
        TOP = TOP + ROW
        BUT.Text = "CANCEL"
        AddHandler BUT.Click, AddressOf CLICKON
        FRM.Controls.Add(BUT)
        FRM.TopMost = True

        FRM.ShowDialog()
        ' MYCATEGORY is not reset before ShowDialog; only the dialog's own buttons can close it,
        ' because the control box stays off here.
        If MYCATEGORY = "CANCEL" Then
            Return ""
        ElseIf MYCATEGORY = "OK" And MULTISELECT Then
            ' check welke entries anders dan oorspronkelijk gekleurd zijn
            ANSWERSSEP = ""
            ' Rebuilds the input's format from the current marks: if "a" was toggled on and "b"
            ' off, "|a|&b|c" comes back as "|&a|b|c".
            For IND = 0 To ANST.Count - 1
                ANSW = ANST(IND)
                If CATS.ContainsKey(ANSW) Then ANSW = "&" & ANSW
                ANSWERSSEP = ANSWERSSEP & SEPARATOR & ANSW
            Next
            Return ANSWERSSEP
        Else
            Return MYCATEGORY
        End If

    End Function

    ''' <summary>
    ''' Shared Click handler of the buttons made by Go and GoAR.
    ''' </summary>
    Private Sub CLICKON(sender As Object, e As EventArgs)
        Dim B As Button = sender
        Go_SelectedIndex = B.Tag
        MYCATEGORY = B.Text
        If MULTISELECT Then
            If MYCATEGORY = "OK" Or MYCATEGORY = "CANCEL" Then
                ' Close ends ShowDialog (a modal form is only hidden) and keeps FRM and its controls
                ' for the next call; under Mono only Close enables the other forms again.
                FRM.Close()
            Else
                ' Clicking an answer in multi-select mode toggles it between marked (Bisque, in
                ' CATS) and unmarked (NOCOLOR, removed), and leaves the dialog open.
                If CATS.ContainsKey(MYCATEGORY) Then
                    B.BackColor = NOCOLOR
                    CATS.Remove(MYCATEGORY)
                Else
                    CATS(MYCATEGORY) = "T"
                    B.BackColor = Color.Bisque
                End If
            End If
        Else
            ' In single-select mode any button, answer or CANCEL, ends the dialog, and its text
            ' stays in MYCATEGORY.
            FRM.Close()
        End If
    End Sub
    ''' <summary>
    ''' Masked one-line prompt: returns the typed text after OK, or "" after CANCEL, which clears
    ''' the box first.
    ''' </summary>
    Public Function HInputbox(Titel As String) As String
        FRM.Width = 500
        FRM.Height = 150
        FRM.Text = Titel
        If FRM.Height > (Screen.PrimaryScreen.Bounds.Height * 0.9) Then
            FRM.Height = Screen.PrimaryScreen.Bounds.Height * 0.9
        End If
        FRM.StartPosition = FormStartPosition.CenterScreen
        ' With the control box off, only the OK and CANCEL buttons can close this prompt.
        FRM.ControlBox = False
        For Each BUT As Button In FRM.Controls.OfType(Of Button).ToList()
            BUT.Dispose()
        Next
        FRM.Controls.Clear()

        HBOX.Text = ""
        HBOX.Height = 30
        HBOX.Width = 150
        HBOX.Top = 10
        HBOX.Left = 10
        ' Typed characters show as "*".
        HBOX.PasswordChar = "*"
        FRM.Controls.Add(HBOX)

        Dim BUT1 As Button = New Button
        BUT1.Height = 30
        BUT1.Width = 100
        BUT1.Top = 50
        BUT1.Left = 10
        BUT1.Text = "OK"
        AddHandler BUT1.Click, AddressOf CLICKONOK
        FRM.Controls.Add(BUT1)

        Dim BUT2 As Button = New Button
        BUT2.Height = 30
        BUT2.Width = 100
        BUT2.Top = 50
        BUT2.Left = 150
        BUT2.Text = "CANCEL"
        AddHandler BUT2.Click, AddressOf CLICKONCANCEL
        FRM.Controls.Add(BUT2)

        FRM.TopMost = True

        FRM.ShowDialog()
        Return HBOX.Text

    End Function

    Private Sub CLICKONOK(sender As Object, e As EventArgs)
        FRM.Close()
    End Sub
    Private Sub CLICKONCANCEL(sender As Object, e As EventArgs)
        HBOX.Text = ""
        FRM.Close()
    End Sub

    ''' <summary>
    ''' Lets the user align COL2's entries against COL1's: COL1 is fixed on the left and COL2's
    ''' texts can be moved on the right. On OK it returns the right column's texts in RES(1) to
    ''' RES(COL1.Count), including "-" placeholders, with RES(0) left unset. Otherwise it returns
    ''' Nothing.
    ''' </summary>
    Public Function ReSort(COL1 As Collection, COL2 As Collection, TITEL As String, TITELSIZE As Integer) As String()
        Dim ANSW As String
        Dim IND As Integer

        Dim RES(COL1.Count) As String
        Dim BUT As Button

        ' An empty COL1 gives a message and Nothing.
        If COL1.Count = 0 Then
            MsgBox("COL1 bij resort bevat geen elementen")
            Return Nothing
        End If
    '********************************
    ' alleen items in beiden mogen getoond
    '******************************
        If COL2.Count > COL1.Count Then
            ' Reached when COL2 holds more entries than COL1; the right column could not be lined
            ' up against the left.
            MsgBox("deze test bevat meer items dan uw groep: U kunt deze test hier niet gebruiken zie: " & G.MYTEMP & "\t.txt")

            ' Writes both lists to t.txt, one numbered line per item with no space before the
            ' text, such as "COL1 3apple", then returns Nothing.
            Dim FD As IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(G.MYTEMP & "\t.txt", False)
            Dim GZ As Integer = 0
            For Each ANSW In COL1
                GZ += 1
                FD.WriteLine("COL1 " & GZ & ANSW)
            Next
            GZ = 0
            For Each ANSW In COL2
                GZ += 1
                FD.WriteLine("COL2 " & GZ & ANSW)
            Next
            FD.Close()

            Return Nothing
        End If

        '********************************
        ' hier zijn beide even groot 
        '******************************
        FRM = New System.Windows.Forms.Form
        ' The previous FRM is replaced by a new form, and every later call reuses this new one.
        CATS.Clear()
        Dim ROW As Integer = 30
        FRM.Width = 500
        FRM.AutoScroll = True
        ' Leaves room for the rows, ten spare rows, the title box and 10 pixels: 20 items with
        ' TITELSIZE 60 give 30*30+60+10 = 970 before the screen cap.
        FRM.Height = (COL1.Count + 10) * ROW + TITELSIZE + 10

        If FRM.Height > (Screen.PrimaryScreen.Bounds.Height * 0.9) Then
            FRM.Height = Screen.PrimaryScreen.Bounds.Height * 0.9
            FRM.AutoScroll = True
        End If
        FRM.StartPosition = FormStartPosition.CenterScreen
        FRM.ControlBox = False

        Dim TOP, TOPSTART As Integer
        ' The title is a disabled, multiline text box across the top, and both columns start below
        ' it.
        If TITELSIZE > 0 Then
            Dim TITELBOX As New TextBox
            TITELBOX.Top = 0
            TITELBOX.Width = FRM.Width
            TITELBOX.Multiline = True
            TITELBOX.Height = TITELSIZE
            TITELBOX.Text = TITEL
            TITELBOX.Enabled = False
            TITELBOX.Left = 0
            FRM.Controls.Add(TITELBOX)
            TOPSTART = TITELSIZE
        End If
        '********************************
        ' button maken 
        '******************************
        IND = 1
        ' The collections are 1-based, so SORTBUTS2's positions match the Tags 1, 2, 3… given
        ' below.
        SORTBUTS1.Clear()
        SORTBUTS2.Clear()
        SORTSW1 = -1
        TOP = TOPSTART
        For Each ANSW In COL1
            BUT = New Button
            BUT.Height = ROW
            ' Each column button is 500/2-20 = 230 wide, and the right column starts at x = 230.
            BUT.Width = FRM.Width / 2 - 20
            BUT.Top = TOP
            BUT.Tag = IND
            BUT.Left = 0
            BUT.BackColor = Color.Bisque
            IND += 1
            TOP = TOP + ROW
            BUT.Text = ANSW
            FRM.Controls.Add(BUT)
            SORTBUTS1.Add(BUT)
            AddHandler BUT.Click, AddressOf Me.CLICKONSB1
         Next

        TOP = TOPSTART
        IND = 1
        For Each ANSW In COL2
            BUT = New Button
            BUT.Height = ROW
            BUT.Width = FRM.Width / 2 - 20
            BUT.Left = BUT.Width
            BUT.Top = TOP
            BUT.BackColor = Color.Bisque
            BUT.Tag = IND
            IND += 1
            TOP = TOP + ROW
            BUT.Text = ANSW
            FRM.Controls.Add(BUT)
            SORTBUTS2.Add(BUT)
            AddHandler BUT.Click, AddressOf Me.CLICKONSB2
        Next

        ' Pads the right column with "-" placeholders so both columns have COL1.Count rows.
        Dim VERSCHIL As Integer = COL1.Count - COL2.Count
        For I As Integer = 1 To VERSCHIL
            BUT = New Button
            BUT.Height = ROW
            BUT.Top = TOP
            BUT.BackColor = Color.Bisque
            BUT.Width = FRM.Width / 2 - 20
            BUT.Left = BUT.Width
            BUT.Tag = IND
            IND += 1
            TOP = TOP + ROW
            BUT.Text = "-"
            FRM.Controls.Add(BUT)
            SORTBUTS2.Add(BUT)
            AddHandler BUT.Click, AddressOf Me.CLICKONSB2
        Next

        BUT = New Button
        NOCOLOR = BUT.BackColor
        BUT.Height = ROW
        BUT.Width = 100
        BUT.Top = TOP
        BUT.Tag = FRM
        BUT.Left = 0
        BUT.Text = "OK"
        AddHandler BUT.Click, AddressOf CLICKONSORTOK
        FRM.Controls.Add(BUT)

        BUT = New Button
        NOCOLOR = BUT.BackColor
        BUT.Height = ROW
        BUT.Width = 100
        BUT.Left = 150
        BUT.Top = TOP
        BUT.Tag = FRM
        TOP = TOP + ROW
        BUT.Text = "CANCEL"
        AddHandler BUT.Click, AddressOf CLICKONSORTCANCEL
        FRM.Controls.Add(BUT)
        ' 0 means that no right entry is waiting to be swapped.
        SORTSW1 = 0
        FRM.TopMost = True

        FRM.ShowDialog()
        ' MYCATEGORY is set only by CLICKONSORTOK and CLICKONSORTCANCEL, and with the control box
        ' off those are the only ways to close the dialog.
        If MYCATEGORY = "CANCEL" Then
            Return Nothing
        ElseIf MYCATEGORY = "OK" Then
            For IND = 1 To COL1.Count
                BUT = SORTBUTS2.Item(IND)
                RES(IND) = BUT.Text
            Next
            Return RES
        End If
        Return Nothing
    End Function

    Dim SORTBUTS1 As Collection = New Collection
    Dim SORTBUTS2 As Collection = New Collection
    ''' <summary>
    ''' Tag, which is also the SORTBUTS2 position, of the right button picked first for a swap, or 0
    ''' when none is picked.
    ''' </summary>
    Dim SORTSW1 As Integer

    ''' <summary>
    ''' Toggles a left row between included (Bisque) and excluded (White), then refills the right
    ''' column: included rows take the real right texts in their present order, and excluded rows
    ''' get "-".
    ''' </summary>
    Private Sub CLICKONSB1(sender As Object, e As EventArgs)
        Dim B As Button = sender
        Dim BUT As Button
        If B.BackColor = Color.White Then
            B.BackColor = Color.Bisque
        Else
            B.BackColor = Color.White
        End If
        Dim HCOL1 As Collection = New Collection
        Dim HCOL2 As Collection = New Collection
        Dim IND As Integer = SORTBUTS1.Count
        Dim IND2 As Integer = SORTBUTS2.Count
        Dim ATEXT As String
        ' Collects the real right texts in order and drops the placeholders.
        For Each BUT In SORTBUTS2
            ATEXT = BUT.Text
            If ATEXT <> "-" Then
                HCOL1.Add(BUT.Text)
            End If
        Next

        IND = 0
        IND2 = 0
        ' Example: with right texts x, y, "-" and left row 1 turned White, the rows become "-", x,
        ' y.
        For Each BUT In SORTBUTS1
            IND += 1
            If BUT.BackColor = Color.Bisque Then
                If IND2 < HCOL1.Count Then
                    IND2 += 1
                    HCOL2.Add(HCOL1.Item(IND2))
                Else
                    HCOL2.Add("-")
                End If
            Else
                HCOL2.Add("-")
            End If
        Next

        ' Too few included rows to hold every real text: the click is undone by repainting the row
        ' Bisque, and the right column is left as it was.
        If IND2 < HCOL1.Count Then
            MsgBox("de bewerking kan niet worden uitgevoerd")
            B.BackColor = Color.Bisque
            Exit Sub
        End If

        IND = 0
        ' The right texts move, so a right entry picked before this click is no longer picked.
        SORTSW1 = 0
        For Each ATEXT In HCOL2
            IND += 1
            BUT = SORTBUTS2(IND)
            BUT.Text = ATEXT
            BUT.BackColor = Color.Bisque
        Next
    End Sub

    ''' <summary>
    ''' Two clicks on the right column swap two texts. The first click marks a button White and
    ''' stores its Tag, and the second click exchanges the texts and repaints the whole column
    ''' Bisque.
    ''' </summary>
    Private Sub CLICKONSB2(sender As Object, e As EventArgs)
        Dim BUT As Button
        Dim B As Button = sender
        ' Placeholders can't be picked or swapped; only the left column moves them.
        If B.Text = "-" Then Exit Sub
        If SORTSW1 = 0 Then
            B.BackColor = Color.White
            SORTSW1 = B.Tag
            Exit Sub
        End If
        ' Clicking the same button twice swaps it with itself, so only the colours reset.
        BUT = SORTBUTS2(SORTSW1)
        Dim ATEXT As String = BUT.Text
        BUT.Text = B.Text
        B.Text = ATEXT
        SORTSW1 = 0
        For Each BUT In SORTBUTS2
            BUT.BackColor = Color.Bisque
        Next
    End Sub
    ''' <summary>
    ''' These buttons aren't routed through CLICKON, so they set MYCATEGORY themselves for ReSort to
    ''' read.
    ''' </summary>
    Private Sub CLICKONSORTOK(sender As Object, e As EventArgs)
        MYCATEGORY = "OK"
        FRM.Close()
    End Sub
    Private Sub CLICKONSORTCANCEL(sender As Object, e As EventArgs)
        MYCATEGORY = "CANCEL"
        FRM.Close()
    End Sub
End Class
