''' <summary>
''' A form whose only action is to close when OK is clicked.
''' </summary>
Public Class MAIN_PROJECT_USER

    Private Sub butOK_Click(sender As Object, e As EventArgs) Handles butOK.Click
        Close()
    End Sub
End Class
