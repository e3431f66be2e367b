' xUnit tests that drive the timing form and its decoder end to end inside OnUi. Each test seeds
' SQLite rows with Sql and feeds passings through Laps and Pass, or raw status text through
' Decoder.ReceiveText. It then runs the form's private timer and click handlers by name with
' [Call] and flattens grids, combo boxes, charts and tables into joined strings to compare. The
' shared helpers at the bottom do that flattening. Shown raises DirtyFlg before ticking
' TimerUpdateView1, so every driver-list check reads a fresh refresh.
Imports Practice2

Public Class TimingTests
    Inherits TestBase

    <Fact>
    Sub LiveTimingShowsPassingsMarqueeNoiseAndDrivers()
        OnUi(Sub()
                 Sql("insert into m_tp(tp_no, class, driver_name) values(7, 'GT', 'Ann')")
                 Laps(7, 0, 16, 17, 15, 18, 19)
                 Laps(8, 0, 20)
                 ' NoiseRow builds these records as "#69" plus the level in two hex digits, so 0F
                 ' is level 15, which is the "Noise 15" asserted below.
                 Decoder.ReceiveText("#690F" + vbCr)
                 Assert.Equal(3, Decoder.MarqueeQ.Count)
                 [Call]("TimerUpdateClock_Tick")
                 Dim pass = Form.DataGridViewPass.Rows
                 Assert.Equal(5, pass.Count)
                 Assert.Equal("GT|Ann|17.000", Cells(pass(0), "ColumnClass", "ColumnName", "ColumnTime"))
                 ' A transponder with no m_tp row shows an empty class and its own number in the
                 ' name column.
                 Assert.Equal("|8|20.000", Cells(pass(4), "ColumnClass", "ColumnName", "ColumnTime"))
                 Assert.Equal(" Best Lap 8 20.000", Form.TextBoxMarquee.Text)
                 Assert.Equal(Color.Yellow, Form.TextBoxMarquee.ForeColor)
                 Assert.Equal("Noise 15", Form.TextBoxNoise.Text)
                 [Call]("TimerUpdateView1_Tick")
                 ' The cells are TP number, lap count, best lap and run mark: car 7 has five timed
                 ' laps and its best is 15 s.
                 Assert.Equal("7|5|15|R", Cells(Form.DataGridView1.Rows(0), "TPNum", "Laps", "BestLap", "R"))
                 ' A new session of lap 0 only keeps the driver's best lap.
                 Laps(7, 146000)
                 [Call]("TimerUpdateView1_Tick")
                 Assert.Equal("7|5|15|R", Cells(Form.DataGridView1.Rows(0), "TPNum", "Laps", "BestLap", "R"))
                 ' A passing while the driver list's scroll bar holds capture shows once it is let go.
                 Dim bar As VScrollBar = Form.DataGridView1.Controls.OfType(Of VScrollBar).First
                 bar.Capture = True
                 Laps(9, 0)
                 [Call]("TimerUpdateView1_Tick")
                 bar.Capture = False
                 [Call]("TimerUpdateView1_Tick")
                 ' The three rows are cars 7, 8 and 9, so car 9 from the captured tick was not
                 ' lost.
                 Assert.Equal(3, Form.DataGridView1.Rows.Count)

                 ' Connecting to a port that cannot open must leave the clock, marquee and noise
                 ' box in their red error state after the next clock tick.
                 Decoder.SerialConnect("/dev/does-not-exist", True)
                 [Call]("TimerUpdateClock_Tick")
                 Decoder.SerialClose()
                 ' Stopping the decoder's private timer leaves nothing firing after the test ends.
                 FieldOf(Decoder, "_mTimer").Stop()
                 Assert.Equal("Dec Err", Form.TextBoxMainClock.Text)
                 Assert.Equal(" Decoder Port Error /dev/does-not-exist", Form.TextBoxMarquee.Text)
                 Assert.Equal(Color.Red, Form.TextBoxMarquee.ForeColor)
                 Assert.Equal(Color.Red, Form.TextBoxNoise.BackColor)
             End Sub)
    End Sub

    <Fact>
    Sub SessionRulesLapZeroNgLapMaxAndTimeouts()
        OnUi(Sub()
                 ' 3 s is under lapMin, 5 s and 60 s are the limits, 60.001 s starts a new session.
                 Laps(1, 0, 20, 3, 5, 60, 60.001)
                 Pass(2, 0)
                 Assert.Equal(4, Decoder.PassListQ.Count)
                 ' Each lap is tp:lap:ms:error_flg. The 3 s lap is kept with error_flg 1, and the
                 ' 60.001 s gap opens a second session for car 1 that starts again at lap 0.
                 Assert.Equal("1:0:0:0,1:1:20000:0,1:2:3000:1,1:3:5000:0,1:4:60000:0,1:0:0:0,2:0:0:0",
                              Col("select tp_no||':'||lap||':'||lap_time||':'||error_flg from session_d join session_h using(session_id) order by session_id, lap"))
                 ' Session 1 is closed with 4 laps. Its 88000 ms is 20+3+5+60 s, so the NG lap
                 ' counts, and the average is 88000 / 4 = 22000. The best is 5000 at lap 3, and
                 ' lap-0-only sessions have NULL ave_lap.
                 Assert.Equal("1:0:4:88000:5000:3:22000,1:1:0:0:0:0:-,2:1:0:0:0:0:-",
                              Col("select tp_no||':'||run_flg||':'||laps||':'||session_time||':'||best_lap||':'||best_lap_at||':'||ifnull(ave_lap,'-') from session_h order by session_id"))

                 ' Backdating the latest passing of car 1 by 61 s makes that session look timed
                 ' out without waiting.
                 Sql("update session_d set rec_time = @p0 where session_id = (select max(session_id) from session_h where tp_no = 1)", Now.AddSeconds(-61).ToString("yyyy-MM-dd HH:mm:ss"))
                 Decoder.DirtyFlg = False
                 CallOn(Decoder, "ChkTimeOut")
                 Assert.True(Decoder.DirtyFlg)
                 Assert.Equal("0,0,1", Col("select run_flg from session_h order by session_id"))
                 ' Car 1's session is now closed, so this passing opens a fourth session row
                 ' instead of extending it.
                 Pass(1, 149001)
                 Assert.Equal("0,0,1,1", Col("select run_flg from session_h order by session_id"))
                 ' The forced check closes every running session regardless of how recent its last
                 ' passing is.
                 Decoder.ChkTimeOutForce()
                 Assert.Equal("0,0,0,0", Col("select run_flg from session_h order by session_id"))
             End Sub)
    End Sub

    <Fact>
    Sub DrillDownShowsSessionsLapsSummaryAndCharts()
        OnUi(Sub()
                 Laps(7, 0, 20, 20, 20, 20, 20, 22, 23)
                 ' 210000 ms is 65 s after the first session's 145 s of laps, and the next Laps
                 ' call at 300000 ms is another 90 s later, so each starts a new session.
                 Pass(7, 210000) ' a session of lap 0 only (ave_lap NULL) between the two
                 Laps(7, 300000, 16, 3, 15, 17, 15, 18.5)
                 [Call]("TimerUpdateView1_Tick")
                 Form.DataGridView1.Rows(0).Selected = True
                 [Call]("DataGridView1_CellMouseClick", Nothing, Nothing)
                 Assert.Equal(3, Form.DataGridView2.Rows.Count)
                 Assert.True(Form.DataGridView2.Rows(2).Selected)
                 Dim h As DataRow = Table("select * from session_h order by session_id desc").Rows(0)
                 ' The session time is 16+3+15+17+15+18.5 = 84.5 s. Best lap 15 s is credited to
                 ' lap 3, not the tied lap 5.
                 Assert.Equal("6|84500|15000|3", String.Join("|", h("laps"), h("session_time"), h("best_lap"), h("best_lap_at")))
                 Dim g3 = Form.DataGridView3
                 Assert.Equal(7, g3.Rows.Count)
                 ' The best three in a row is 15, 17 and 15, giving 15.667. The windows holding
                 ' the 3 s NG lap (3, 15, 17 would give 11.667) are skipped. The average 84.5 / 6
                 ' = 14.083 still counts the NG lap.
                 Assert.Equal("15.667|14.083", Cells(g3.Rows(6), "Cont3", "AveLap"))
                 ' The grid must match session_h, which stores both values in milliseconds.
                 Assert.Equal((CDbl(h("cont_best_lap")) / 1000).ToString("0.000") + "|" + (CDbl(h("ave_lap")) / 1000).ToString("0.000"), Cells(g3.Rows(6), "Cont3", "AveLap"))
                 ' Row 0 (lap 0) is blanked by LapColours. Only the first of the two 15 s laps is
                 ' yellow, and the NG lap gets no colour.
                 Assert.Equal(",Red,0,Yellow,Red,0,Red", LapColours(g3))
                 Assert.True(g3.Item("LapTime", 2).Style.Font.Strikeout)
                 ' Only the two sessions with timed laps are plotted; the lap-0-only session adds
                 ' no point to either series.
                 Assert.Equal("20,15", Ys(Form.ChartLap2.Series(0)))
                 Assert.Equal("20,15.667", Ys(Form.ChartLap2.Series(1)))
                 ' Lap times of the selected session, without lap 0.
                 Assert.Equal("16,3,15,17,15,18.5", Ys(Form.ChartLap3.Series(0)))

                 Form.DataGridView2.Rows(0).Selected = True
                 [Call]("DataGridView2_CellClick", Nothing, Nothing)
                 Assert.Equal(8, g3.Rows.Count)
                 ' Of the five tied 20 s laps only lap 1 is marked best.
                 Assert.Equal(",Yellow,0,0,0,0,Pink,Red", LapColours(g3))
                 Assert.Equal(7, Form.ChartLap3.Series(0).Points.Count)
                 ' A session without an OK lap marks no lap as best.
                 Form.DataGridView2.Rows(1).Selected = True
                 [Call]("DataGridView2_CellClick", Nothing, Nothing)
                 Assert.Equal(1, g3.Rows.Count)
                 Assert.NotEqual(Color.Yellow, g3.Item("LapTime", 0).Style.BackColor)
             End Sub)
    End Sub

    <Fact>
    Sub DriverListFiltersByDayRunClassAndSecretMode()
        OnUi(Sub()
                 Sql("insert into m_tp(tp_no, class, driver_name, data_hide) values(1, 'GT', 'Ann', 1), (2, 'F1', 'Bob', 0), (4, 'F3', 'Dan', 0)")
                 Laps(1, 0, 20)
                 Laps(2, 0, 21)
                 Laps(3, 0, 22)
                 Sql("update session_h set run_flg = 0 where tp_no = 2")
                 Sql("insert into session_h(tp_no, session_start_time, laps, best_lap, cont_best_lap, ave_lap, run_flg) values(4, @p0, 1, 19000, 679999, 19000, 0)", Now.AddDays(-1).ToString("yyyy-MM-dd HH:mm:ss"))
                 ' Only today's sessions show by default, so car 4's session from yesterday is
                 ' left out.
                 Assert.Equal("1,2,3/3", Shown())
                 Form.ComboBoxMainClassSelect.SelectedIndex = 1 ' the designer's list, before any rebuild
                 Assert.Equal("1,3/2", Shown())
                 [Call]("ComboBoxMainClassSelect_MouseDown", Nothing, Nothing)
                 ' Rebuilt from today's drivers: car 3 has no m_tp row and F3 belongs to
                 ' yesterday, so neither adds a class.
                 Assert.Equal("< ALL >,< RUN >,F1,GT", Items(Form.ComboBoxMainClassSelect))
                 Form.ComboBoxMainClassSelect.SelectedItem = "< RUN >"
                 Assert.Equal("1,3/2", Shown())

                 Form.CheckBoxToday.Checked = False
                 [Call]("ComboBoxMainClassSelect_MouseDown", Nothing, Nothing)
                 Assert.Equal("< ALL >,< RUN >,F1,F3,GT", Items(Form.ComboBoxMainClassSelect))
                 Form.ComboBoxMainClassSelect.SelectedItem = "F3"
                 Assert.Equal("4/1", Shown())
                 Form.ComboBoxMainClassSelect.SelectedItem = "< ALL >"
                 ' The order 4,1,2,3 matches ascending best lap (19, 20, 21, 22 s).
                 Assert.Equal("4,1,2,3/4", Shown())
                 Settings.secretMode = True
                 ' Secret mode drops car 1, the only driver with data_hide = 1.
                 Assert.Equal("4,2,3/3", Shown())
             End Sub)
    End Sub

    <Fact>
    Sub BestLapChartPlotsSessionBestsPerDriver()
        OnUi(Sub()
                 Sql("insert into m_tp(tp_no, class, driver_name) values(1, 'GT', 'Ann'), (2, null, '')")
                 Laps(1, 0, 20, 19)
                 Pass(1, 100000)
                 Laps(1, 200000, 18)
                 Laps(2, 0, 21)
                 Dim yesterday As String = Now.AddDays(-1).ToString("yyyy-MM-dd")
                 Sql("insert into session_h(tp_no, session_start_time, laps, best_lap, run_flg) values(3, @p0, 1, 17000, 0)", yesterday + " 10:00:00")
                 [Call]("ComboBoxBestLapDateSelect_MouseDown", Nothing, Nothing)
                 ' Dates are listed oldest first after the "< Today >" entry.
                 Assert.Equal("< Today >," + yesterday + "," + Now.ToString("yyyy-MM-dd"), Items(Form.ComboBoxBestLapDateSelect))
                 Form.ComboBoxBestLapDateSelect.SelectedIndex = 0
                 [Call]("ComboBoxBestLapClassSelect_MouseDown", Nothing, Nothing)
                 ' Car 2's NULL class adds no entry.
                 Assert.Equal("< ALL >,GT", Items(Form.ComboBoxBestLapClassSelect))
                 Form.ComboBoxBestLapClassSelect.SelectedIndex = 0
                 Settings.lapMin = 12
                 Form.ComboBoxBestLapChartRange.Text = "20"
                 [Call]("ButtonBLChart_Click")
                 ' Ann's lap-0-only middle session gives no point. Car 2's empty name falls back
                 ' to its TP number in the legend.
                 Assert.Equal("Ann:19,18|2:21", Plot(Form.ChartBL))
                 ' The axis runs from lapMin to lapMin plus the range: 12 to 12 + 20 = 32.
                 Assert.Equal(12.0, Form.ChartBL.ChartAreas(0).AxisY.Minimum)
                 Assert.Equal(32.0, Form.ChartBL.ChartAreas(0).AxisY.Maximum)

                 Form.ComboBoxBestLapClassSelect.SelectedIndex = 1
                 [Call]("ButtonBLChart_Click")
                 Assert.Equal("Ann:19,18", Plot(Form.ChartBL))
                 Form.ComboBoxBestLapClassSelect.SelectedIndex = 0
                 Form.ComboBoxBestLapDateSelect.SelectedIndex = 1
                 [Call]("ButtonBLChart_Click")
                 ' Index 1 is yesterday, when only car 3 ran.
                 Assert.Equal("3:17", Plot(Form.ChartBL))
             End Sub)
    End Sub

    <Fact>
    Sub NoiseMinutesBecomeRowsAndTheNoiseChart()
        OnUi(Sub()
                 Dim minute As String = NoiseRow(10, 20, 15)
                 Dim rows = Table("select * from noise_data", Decoder.DBConnectionNoise).Rows
                 Assert.Equal(1, rows.Count)
                 ' The row holds minute, max, min, average and sample count: (10+20+15) / 3 = 15.
                 ' The flushing record itself is not counted.
                 Assert.Equal(minute + "|20|10|15|3", String.Join("|", rows(0).ItemArray))
                 Pass(1, 0, 40, 150)
                 Pass(1, 20000, 42, 160)
                 [Call]("ComboBoxNoiseDateSelect_MouseDown", Nothing, Nothing)
                 Assert.Equal("< Today >," + Now.ToString("yyyy-MM-dd"), Items(Form.ComboBoxNoiseDateSelect))
                 For Each i In {0, 1}
                     Form.ComboBoxNoiseDateSelect.SelectedIndex = i
                     [Call]("ButtonNoiseChartUpdate_Click")
                     ' The third and fourth Pass arguments appear as signal hit and signal
                     ' strength. "< Today >" and today's explicit date must draw the same chart.
                     Assert.Equal("20|10|15|150,160|40,42", String.Join("|", {"Noise Max", "Noise Min", "Noise Ave", "Signal Strength", "Signal Hit"}.Select(Function(n) Ys(Form.ChartNoise.Series(n)))))
                 Next
             End Sub)
    End Sub

    <Fact>
    Sub PurgeKeepsRecentDataAndDeleteAllBacksUp()
        OnUi(Sub()
                 Sql("insert into m_tp(tp_no, driver_name) values(1, 'Ann')")
                 Laps(1, 0, 20)
                 For Each t In {(3, 33), (2, 27)}
                     Sql("insert into session_h(tp_no, session_start_time, run_flg) values(@p0, @p1, 0); insert into session_d(session_id, lap) values(last_insert_rowid(), 0)", t.Item1, Now.AddDays(-t.Item2).ToString("yyyy-MM-dd HH:mm:ss"))
                 Next
                 Decoder.DeleteLapDataEarlier(0)
                 ' An argument of 0 deletes nothing.
                 Assert.Equal("1,3,2/1,1,3,2", Sessions())
                 Decoder.DeleteLapDataEarlier(1)
                 ' With 1, the 33-day-old session and its lap row go and the 27-day-old one stays.
                 Assert.Equal("1,2/1,1,2", Sessions())

                 NoiseRow(10)
                 ' Old backup files are removed so BackupCount finds exactly one file for each
                 ' name.
                 For Each f In Directory.GetFiles(".", "*_*.db")
                     File.Delete(f)
                 Next
                 Form.DeleteAllData()
                 Assert.Equal("/", Sessions())
                 Assert.Equal(1L, Scalar("select count(*) from m_tp"))
                 Assert.Equal(0L, Table("select count(*) from noise_data", Decoder.DBConnectionNoise).Rows(0)(0))
                 ' The backups hold the state just before deletion: two sessions and one noise
                 ' row.
                 Assert.Equal(2L, BackupCount("LapData", "session_h"))
                 Assert.Equal(1L, BackupCount("NoiseData", "noise_data"))
             End Sub)
    End Sub

    '******** helpers ********

    Private Shared Function Cells(pRow As DataGridViewRow, ParamArray pCols() As String) As String
        ' Joins the named cells in order with "|". A cell with a null value throws.
        Return String.Join("|", pCols.Select(Function(c) pRow.Cells(c).Value.ToString))
    End Function

    Private Shared Function Col(pSql As String) As String
        ' Returns "" for an empty result, so Sessions reads "/" when both tables are empty.
        Return String.Join(",", Table(pSql).Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString))
    End Function

    Private Shared Function Items(pCombo As ComboBox) As String
        Return String.Join(",", pCombo.Items.Cast(Of Object))
    End Function

    Private Shared Function Ys(pSeries As DataVisualization.Charting.Series) As String
        Return String.Join(",", pSeries.Points.Select(Function(p) p.YValues(0)))
    End Function

    Private Shared Function Plot(pChart As DataVisualization.Charting.Chart) As String
        Return String.Join("|", pChart.Series.Select(Function(s) s.LegendText + ":" + Ys(s)))
    End Function

    Private Shared Function LapColours(pGrid As DataGridView) As String
        ' Row 0 is the lap-0 row and is blanked. The others give their LapTime back colour name.
        Return String.Join(",", pGrid.Rows.Cast(Of DataGridViewRow).Select(Function(r) If(r.Index = 0, "", r.Cells("LapTime").Style.BackColor.Name)))
    End Function

    ''' <summary>The driver list after a refresh: TP numbers in order / LabelDriverCount.</summary>
    Private Function Shown() As String
        ' Raising DirtyFlg first makes the tick treat the data as changed, even when only filters,
        ' settings or SQL rows changed.
        Decoder.DirtyFlg = True
        [Call]("TimerUpdateView1_Tick")
        Return String.Join(",", Form.DataGridView1.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells("TPNum").Value)) + "/" + Form.LabelDriverCount.Text
    End Function

    Private Shared Function Sessions() As String
        Return Col("select tp_no from session_h order by session_id") + "/" + Col("select tp_no from session_d join session_h using(session_id) order by session_id, lap")
    End Function

    ''' <summary>Feeds status records, then one more as if a minute had passed; returns the stored minute.</summary>
    Private Shared Function NoiseRow(ParamArray pLevels() As Integer) As String
        ' Clearing the private level buffer keeps records from earlier tests out of the stored
        ' row.
        FieldOf(Decoder, "mNoiseLevels").Clear()
        For Each level In pLevels
            Decoder.ReceiveText("#69" + level.ToString("X2") + vbCr)
        Next
        ' The previous minute with seconds set to 00 is both the value forced into the decoder and
        ' the key the caller expects in noise_data.
        Dim minute As String = Now.AddMinutes(-1).ToString("yyyy-MM-dd HH:mm:00")
        Decoder.GetType().GetField("mNoiseMinute", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).SetValue(Decoder, minute)
        ' With the decoder's minute now in the past, this record makes it write the buffered
        ' levels as one row.
        Decoder.ReceiveText("#6905" + vbCr)
        Return minute
    End Function

    Private Shared Function BackupCount(pName As String, pTable As String) As Object
        ' Single throws unless exactly one backup file matches, which is why the purge test
        ' deletes old ones first.
        Using c As New Data.SQLite.SQLiteConnection("Data Source=" + Directory.GetFiles(".", pName + "_*.db").Single)
            c.Open()
            Return Table("select count(*) from " + pTable, c).Rows(0)(0)
        End Using
    End Function

End Class
