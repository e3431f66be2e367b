''' <summary>
''' Asks for the config password. The box is empty each time the dialog opens.
''' </summary>
Public Class DialogConfigPasswd

    Private Sub DialogConfigPasswd_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If Visible Then
            TextBoxPassword.Clear()
            TextBoxPassword.Focus()
        End If
    End Sub

End Class
