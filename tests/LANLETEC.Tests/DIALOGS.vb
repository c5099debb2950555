''' <summary>
''' Answers the message and input boxes that the program opens while a test runs, so that no test
''' waits on a dialog. ANSWERS are used in order (a DialogResult or an input text); when they run
''' out, every box gets OK/Yes. TEXTS keeps what each box said. An input text that is the text of
''' a button of the form (a SELECTClass list) clicks that button.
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
            For Each TB In F.Controls.OfType(Of TextBox)()
                If TypeOf A Is String Then TB.Text = A
            Next
            TEXTS.Add(TXT)
            Dim BUT = F.Controls.OfType(Of Button).FirstOrDefault(Function(X) TypeOf A Is String AndAlso X.Text = A)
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
