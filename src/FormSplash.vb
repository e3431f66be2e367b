''' <summary>
''' Shown while FormMain starts and shuts down; LabelStat tells the current step.
''' </summary>
Public Class FormSplash

    Private Sub LabelStat_TextChanged(sender As Object, e As EventArgs) Handles LabelStat.TextChanged
        ' The steps run on the UI thread, so each new text is painted at once.
        LabelStat.Refresh()
    End Sub

End Class
