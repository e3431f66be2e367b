' FormConfig copies My.Settings into its controls each time it becomes visible, and ButtonOK
' writes them all back and saves. The serial port is stored as an index into the sorted port
' names, so the combo box and GetComportName must use the same order. The transponder grid reads
' from Connection, which must be set before the form is shown. Double-clicking a row edits it in
' FormTP and reloads the grid; Delete All is passed to FormMain after a confirmation.
Imports System.Data.SQLite
Imports System.IO.Ports

''' <summary>
''' The settings this program reads, the registered transponders and Delete All Data. OK saves the
''' settings; Cancel keeps the old values.
''' </summary>
Public Class FormConfig

    ''' <summary>
    ''' The lap connection, handed over by FormMain before ShowDialog.
    ''' </summary>
    Public Connection As SQLiteConnection

    ''' <summary>
    ''' The port that My.Settings.comPortID selects, as an index into the sorted port names; "" when
    ''' there is no such port.
    ''' </summary>
    Public Shared Function GetComportName() As String
        Dim names() As String = SortedPortNames()
        ' A negative index or one past the list gives "". Example: GetPortNames returns COM3,
        ' COM1; after sorting this is COM1, COM3, so comPortID 1 selects COM3.
        If My.Settings.comPortID >= 0 And My.Settings.comPortID < names.Length Then
            Return names(My.Settings.comPortID)
        End If
        Return ""
    End Function

    Private Shared Function SortedPortNames() As String()
        Dim names() As String = SerialPort.GetPortNames()
        ' Sorting keeps the index independent of the order GetPortNames returns, so a saved index
        ' selects the same name here and in the combo box.
        Array.Sort(names)
        Return names
    End Function

    Private Sub FormConfig_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If Not Visible Then Return
        ComboBoxPort.Items.Clear()
        ComboBoxPort.Items.AddRange(SortedPortNames())
        ' An index past the list leaves nothing selected, and then ButtonOK keeps the old
        ' comPortID.
        If My.Settings.comPortID < ComboBoxPort.Items.Count Then
            ComboBoxPort.SelectedIndex = My.Settings.comPortID
        End If
        NumericUpDownLapMin.Value = My.Settings.lapMin
        NumericUpDownLapMax.Value = My.Settings.lapMax
        NumericUpDownChartRange.Value = My.Settings.chartRange
        ' Any value other than 0 shows as item 1, and OK saves it back as 1.
        ComboBoxDisplayData.SelectedIndex = If(My.Settings.displayData = 0, 0, 1)
        ComboBoxAddInfo.SelectedIndex = If(My.Settings.AddInfo = 0, 0, 1)
        NumericUpDownAutoDeleteMonth.Value = My.Settings.autoDeleteMonth
        TextBoxTrackName.Text = My.Settings.trackName
        TextBoxMailAddress.Text = My.Settings.mailAddress
        TextBoxConfigPasswd.Text = My.Settings.configPasswd
        CheckBoxLapMail.Checked = My.Settings.lapMail
        CheckBoxAdEnable.Checked = My.Settings.adEnable
        CheckBoxSecretMode.Checked = My.Settings.secretMode
        CheckBoxShutdownPasswd.Checked = My.Settings.shutdownPasswd
        CheckBoxRegistNamePasswd.Checked = My.Settings.registNamePasswd
        LoadTPList()
    End Sub

    Private Sub LoadTPList()
        ' The column aliases are the names the grid cells are read by, as TPNum is in the
        ' double-click handler.
        DataGridViewTP.DataSource = CDecoder.Query(Connection, "select tp_no TPNum, class Class, driver_name Driver, driver_name_sub DriverSub, team Team, data_hide Hide from m_tp order by tp_no")
    End Sub

    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click
        ' With no port selected, the stored index stays unchanged.
        If ComboBoxPort.SelectedIndex >= 0 Then
            My.Settings.comPortID = ComboBoxPort.SelectedIndex
        End If
        My.Settings.lapMin = NumericUpDownLapMin.Value
        My.Settings.lapMax = NumericUpDownLapMax.Value
        My.Settings.chartRange = NumericUpDownChartRange.Value
        My.Settings.displayData = ComboBoxDisplayData.SelectedIndex
        My.Settings.AddInfo = ComboBoxAddInfo.SelectedIndex
        My.Settings.autoDeleteMonth = NumericUpDownAutoDeleteMonth.Value
        My.Settings.trackName = TextBoxTrackName.Text
        My.Settings.mailAddress = TextBoxMailAddress.Text
        My.Settings.configPasswd = TextBoxConfigPasswd.Text
        My.Settings.lapMail = CheckBoxLapMail.Checked
        My.Settings.adEnable = CheckBoxAdEnable.Checked
        My.Settings.secretMode = CheckBoxSecretMode.Checked
        My.Settings.shutdownPasswd = CheckBoxShutdownPasswd.Checked
        My.Settings.registNamePasswd = CheckBoxRegistNamePasswd.Checked
        My.Settings.Save()
        ' Setting DialogResult closes the modal dialog and reports OK.
        DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' Opens the transponder in FormTP in admin mode, then reads the list again.
    ''' </summary>
    Private Sub DataGridViewTP_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridViewTP.CellDoubleClick
        ' A header cell gives row index -1 and has no transponder.
        If e.RowIndex < 0 Then Return
        FormTP.SetTPNum(DataGridViewTP.Rows(e.RowIndex).Cells("TPNum").Value.ToString)
        FormTP.mAdminMode = True
        FormTP.ShowDialog()
        ' The grid is reloaded to show changes made in FormTP.
        LoadTPList()
    End Sub

    Private Sub ButtonDeleteAll_Click(sender As Object, e As EventArgs) Handles ButtonDeleteAll.Click
        If MessageBox.Show(My.Resources.ConfigString1, "Delete All Data", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.Yes Then
            FormMain.DeleteAllData()
        End If
    End Sub

End Class
