''' <summary>
''' Program name, version and licence, with the licence registration by pass code.
''' </summary>
Public Class DialogAbout

    ''' <summary>
    ''' Opened by FormMain_Load when the licence is missing or expired, before the program exits.
    ''' </summary>
    Public Sub LicenseMode()
        ShowDialog()
    End Sub

    Private Sub DialogAbout_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        LabelTitle.Text = My.Application.Info.ProductName + "  " + My.Application.Info.Version.ToString
    End Sub

    ''' <summary>
    ''' Registers the pass code through FormMain.LicenseRegist and tells what came back. An empty
    ''' pass code is refused without a post.
    ''' </summary>
    Private Sub ButtonRegist_Click(sender As Object, e As EventArgs) Handles ButtonRegist.Click
        If TextBoxPassCode.Text.Trim = "" Then
            MsgBox(My.Resources.AboutString4, MsgBoxStyle.Information, "License")
            Return
        End If
        Select Case FormMain.LicenseRegist(TextBoxPassCode.Text.Trim)
            Case 0
                MsgBox(My.Resources.AboutString0, MsgBoxStyle.Information, "License")
            Case 1
                MsgBox(My.Resources.AboutString1, MsgBoxStyle.Exclamation, "License")
            Case 2
                MsgBox(My.Resources.AboutString2, MsgBoxStyle.Exclamation, "License")
            Case Else
                MsgBox(My.Resources.AboutString3, MsgBoxStyle.Exclamation, "License")
        End Select
    End Sub

End Class
