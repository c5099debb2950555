''' <summary>
''' Answers the message and input boxes that the program opens while a test runs, so that no test
''' waits on a dialog. ANSWERS are used in order (a DialogResult, an input text, texts for the text
''' boxes in tab order, or the texts of buttons of a list form to click in turn, as "X|Y|OK"); when
''' they run out, every box gets OK/Yes.
''' Only the last opened box is answered. TEXTS keeps what each box said.
''' </summary>
Public Class DIALOGS
    Implements IDisposable
    Public ANSWERS As New Queue(Of Object)
    Public TEXTS As New List(Of String)
    Private WithEvents T As New Timer With {.Interval = 50}

    Public Sub New(ParamArray A() As Object)
        For Each X In A
            ANSWERS.Enqueue(X)
        Next
        T.Start()
    End Sub

    Private Sub T_Tick(sender As Object, e As EventArgs) Handles T.Tick
        For Each F As Form In Application.OpenForms.Cast(Of Form).Where(Function(X) X.Modal AndAlso X.Visible).Reverse().Take(1).ToList()
            Dim FLD = F.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            Dim TXT As String = If(FLD IsNot Nothing, CStr(FLD.GetValue(F)), F.Text)
            Dim A As Object = If(ANSWERS.Count > 0, ANSWERS.Dequeue(), Nothing)
            Dim BTS = If(TypeOf A Is String, CStr(A).Split("|"c), {}).Select(Function(N) BUTTONS(F).FirstOrDefault(Function(B) B.Visible AndAlso B.Text = N)).ToList()
            Dim CLICK = BTS.Count > 0 AndAlso BTS.Last() IsNot Nothing
            Dim TBS = F.Controls.OfType(Of TextBox)().OrderBy(Function(B) B.TabIndex).ToList()
            For I = 0 To TBS.Count - 1
                If TypeOf A Is String And Not CLICK Then TBS(I).Text = A
                If TypeOf A Is String() Then TBS(I).Text = A(I)
            Next
            TEXTS.Add(TXT)
            If CLICK Then
                F.BeginInvoke(New MethodInvoker(Sub() BTS.ForEach(Sub(B) B?.PerformClick())))
            ElseIf TypeOf A Is DialogResult Then
                F.DialogResult = A
            ElseIf FLD IsNot Nothing Then
                F.DialogResult = If(F.Controls.OfType(Of Button).Any(Function(B) B.Text.Replace("&", "") = "Yes"), DialogResult.Yes, DialogResult.OK)
            Else
                F.DialogResult = DialogResult.OK
            End If
        Next
    End Sub

    Private Function BUTTONS(C As Control) As IEnumerable(Of Button)
        Return C.Controls.OfType(Of Button).Concat(C.Controls.Cast(Of Control).SelectMany(Function(X) BUTTONS(X)))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        T.Stop()
    End Sub
End Class
