''' <summary>
''' Keeps MYRTF filling the client area on every resize, leaving 10 pixels right and bottom; butEND
''' hides the window rather than closing it.
''' </summary>
Public Class RTF_Class

    Private Sub RTF_Class_Resize(sender As Object, e As EventArgs) Handles Me.Resize

        MYRTF.Width = Me.ClientSize.Width - MYRTF.Left - 10
        MYRTF.Height = Me.ClientSize.Height - MYRTF.Top - 10
    End Sub

    Private Sub butEND_Click(sender As Object, e As EventArgs) Handles butEND.Click
        Hide()

    End Sub
End Class
