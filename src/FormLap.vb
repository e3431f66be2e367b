''' <summary>
''' Edit Lap: sets one lap of a finished session OK or NG and recomputes the session summary.
''' </summary>
Public Class FormLap

    ''' <summary>
    ''' Session id and lap kept by SetLap so the save updates the same session_d row; SetLap must
    ''' run before the Save button is used.
    ''' </summary>
    Dim mSessionId As String
    Dim mLap As String

    Public Sub SetLap(sessionId As String, lap As String)
        mSessionId = sessionId
        mLap = lap
        ' lap_time is stored in milliseconds, and the real cast keeps the division exact, so 65432
        ' gives 65.432 seconds, shown below as "65.432".
        Dim table As DataTable = CDecoder.Query(FormMain.con, "select h.tp_no, m.driver_name, h.session_start_time, d.lap, cast(d.lap_time as real)/1000 lap_time, d.error_flg from session_d d join session_h h on d.session_id = h.session_id left join m_tp m on h.tp_no = m.tp_no where d.session_id = @sessionId and d.lap = @lap",
                                                "@sessionId", sessionId, "@lap", lap)
        With table.Rows(0)
            LabelTPNumValue.Text = .Item("tp_no").ToString
            LabelDriverValue.Text = .Item("driver_name").ToString
            LabelStartValue.Text = .Item("session_start_time").ToString
            LabelLapValue.Text = .Item("lap").ToString
            LabelLapTimeValue.Text = CDbl(.Item("lap_time")).ToString("0.000")
            ' error_flg 0 means OK and any other value means NG, so exactly one button ends up
            ' checked.
            RadioButtonOK.Checked = .Item("error_flg") = 0
            RadioButtonNG.Checked = .Item("error_flg") <> 0
        End With
    End Sub

    Private Sub ButtonSave_Click(sender As Object, e As EventArgs) Handles ButtonSave.Click
        CDecoder.Execute(FormMain.con, "update session_d set error_flg = @errorFlg where session_id = @sessionId and lap = @lap",
                         "@errorFlg", If(RadioButtonNG.Checked, 1, 0), "@sessionId", mSessionId, "@lap", mLap)
        ' The summary is recomputed only after the flag is written, so it counts this lap with its
        ' new flag.
        CDecoder.UpdateSessionSummary(FormMain.con, mSessionId)
        DialogResult = DialogResult.OK
    End Sub

End Class
