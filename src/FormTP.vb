''' <summary>
''' Register Name: the m_tp row of one transponder. The hide flag can be changed only in admin
''' mode (from Config).
''' </summary>
Public Class FormTP

    Public mAdminMode As Boolean = False

    ''' <summary>
    ''' Loads the transponder's names through FormMain.con; empty for an unregistered one.
    ''' </summary>
    Public Sub SetTPNum(tpNum As String)
        TextBoxTPNum.Text = tpNum
        Dim table As DataTable = CDecoder.Query(FormMain.con, "select class, driver_name, driver_name_sub, team, data_hide from m_tp where tp_no = @tpNo", "@tpNo", tpNum)
        If table.Rows.Count > 0 Then
            TextBoxClass.Text = table.Rows(0)("class").ToString
            TextBoxDriverName.Text = table.Rows(0)("driver_name").ToString
            TextBoxDriverNameSub.Text = table.Rows(0)("driver_name_sub").ToString
            TextBoxTeam.Text = table.Rows(0)("team").ToString
            CheckBoxHide.Checked = table.Rows(0)("data_hide").ToString = "1"
        Else
            TextBoxClass.Clear()
            TextBoxDriverName.Clear()
            TextBoxDriverNameSub.Clear()
            TextBoxTeam.Clear()
            CheckBoxHide.Checked = False
        End If
    End Sub

    Private Sub FormTP_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        ' mAdminMode is set after SetTPNum, so it is applied when the form shows.
        CheckBoxHide.Enabled = mAdminMode
    End Sub

    Private Sub ButtonSave_Click(sender As Object, e As EventArgs) Handles ButtonSave.Click
        CDecoder.Execute(FormMain.con, "insert or replace into m_tp(tp_no, class, driver_name, driver_name_sub, team, data_hide) values(@tpNo, @class, @driverName, @driverNameSub, @team, @hide)",
                         "@tpNo", TextBoxTPNum.Text, "@class", TextBoxClass.Text, "@driverName", TextBoxDriverName.Text,
                         "@driverNameSub", TextBoxDriverNameSub.Text, "@team", TextBoxTeam.Text, "@hide", If(CheckBoxHide.Checked, 1, 0))
        DialogResult = DialogResult.OK
    End Sub

End Class
