''' <summary>
''' Answers the message and input boxes that the program opens while a test runs, so that no test
''' waits on a dialog. ANSWERS are used in order (a DialogResult, an input text, texts for the
''' text boxes in tab order, or the text of the button to click in a choice list); when they run
''' out, every box gets OK/Yes. TEXTS keeps what each box said.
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
        For Each F As Form In Application.OpenForms.Cast(Of Form).ToList()
            If Not F.Modal Then Continue For
            Dim FLD = F.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            Dim TXT As String = If(FLD IsNot Nothing, CStr(FLD.GetValue(F)), F.Text)
            Dim A As Object = If(ANSWERS.Count > 0, ANSWERS.Dequeue(), Nothing)
            Dim TBS = F.Controls.OfType(Of TextBox)().OrderBy(Function(B) B.TabIndex).ToList()
            For I = 0 To TBS.Count - 1
                If TypeOf A Is String Then TBS(I).Text = A
                If TypeOf A Is String() Then TBS(I).Text = A(I)
            Next
            Dim BUT = F.Controls.OfType(Of Button)().FirstOrDefault(Function(B) B.Text.Equals(A))
            TEXTS.Add(TXT)
            If BUT IsNot Nothing Then
                BUT.PerformClick()
            ElseIf TypeOf A Is DialogResult Then
                F.DialogResult = A
            ElseIf FLD IsNot Nothing Then
                F.DialogResult = If(F.Controls.OfType(Of Button).Any(Function(B) B.Text.Replace("&", "") = "Yes"), DialogResult.Yes, DialogResult.OK)
            Else
                F.DialogResult = DialogResult.OK
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        T.Stop()
    End Sub
End Class
