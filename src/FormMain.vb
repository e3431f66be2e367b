' Main window of a transponder lap-timing program in practice mode. Load opens the lap database
' through one shared CDecoder, trims old data, opens the decoder's serial port, checks the license
' and starts the timers; closing saves settings, closes the port and closes the database last. The
' decoder feeds the form through its MarqueeQ and PassListQ queues and its DirtyFlg, which
' TimerUpdateClock and TimerUpdateView1 poll on the UI thread. A set flag leads to a requery into
' three linked grids: per-transponder totals in DataGridView1, the chosen transponder's sessions
' in DataGridView2 and the chosen session's laps in DataGridView3, each read from the selection of
' the one before, with charts drawn from the same DataTables. The best-lap and noise tabs, the
' config, name and lap dialogs, and a tab-separated export run only on user action.
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Data.SQLite

''' <summary>
''' Owns the reused DataTables and the selection flags that tie the three grids together; several
''' handlers end by setting mDecoder.DirtyFlg so the next TimerUpdateView1 tick redraws instead of
''' querying right away.
''' </summary>
Public Class FormMain

    ''' <summary>
    ''' Shared, so it is built once when the type is first used, before any instance field below;
    ''' its lap connection is handed to CLicense and CLogger and used by every query in this form,
    ''' but it is opened only by DBOpen in FormMain_Load.
    ''' </summary>
    Shared mDecoder As New CDecoder(CDecoder.AppModeType.amPractice)
    ''' <summary>
    ''' Exposes mDecoder's lap connection through the type name; it is read when the type is
    ''' initialised, before DBOpen runs in FormMain_Load.
    ''' </summary>
    Public Shared con As SQLiteConnection = mDecoder.DBConnectionLap
    ''' <summary>
    ''' Computed once, when the form is created: midnight of that day as text in the same yyyy-MM-dd
    ''' HH:mm:ss shape the start times are parsed with, so a plain string comparison picks rows from
    ''' that day on. Every "today" filter uses it when displayData is not 0; with displayData 0 the
    ''' queries use SQLite's date('now','localtime') instead, which is evaluated at each query.
    ''' </summary>
    Dim TodayStr As String = DateTime.Today.ToString("yyyy-MM-dd 00:00:00")

    ''' <summary>
    ''' Field initialisers run in order. mLogger needs mLicense and mAddMsg needs mPCInfo, so these
    ''' lines must keep this order. The connection is handed over before DBOpen runs in
    ''' FormMain_Load.
    ''' </summary>
    Dim mLicense As New CLicense(mDecoder.DBConnectionLap, CLicense.AppCodeType.Practice)
    ''' <summary>
    ''' mLogger carries every status post (PostPGStatus) and every caught exception
    ''' (PostExceptionLog) in this form; the Boolean result of a status post drives the network
    ''' indicator colour.
    ''' </summary>
    Dim mLogger As New CLogger(mLicense, mDecoder.DBConnectionLap, CLogger.AppCodeType.Practice)
    Dim mPCInfo As New CPCInfo
    ''' <summary>
    ''' mAddMsg supplies the startup marquee text and, when adEnable is set, the messages for
    ''' TimerADMessage; it is built from the PC's current culture name.
    ''' </summary>
    Dim mAddMsg As New CAddMsg(mPCInfo.CurrentCultureName, CAddMsg.AppCodeType.Practice)

    ''' <summary>
    ''' Startup order matters: the database is opened before old data is deleted and before any
    ''' query, the splash reports each step, and the race start, timers and first grid fill happen
    ''' only when every license check passed; otherwise the process exits with code -1.
    ''' </summary>
    Private Sub FormMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Dim licenseOK As Boolean = True

        'Prev app chk
        If PrevInstance() Then
            ' Another process with this name is already running: the message is shown and
            ' Environment.Exit(0) ends the process at once, before anything is opened.
            MessageBox.Show(My.Resources.MainString3)
            Environment.Exit(0)
            licenseOK = False
        End If

        ' Refresh paints the form before the splash goes up over it.
        Me.Refresh()

        'Splash show 
        FormSplash.Show()

        FormSplash.LabelStat.Text = "LAP DB Open..."
        ' Must run before DeleteLapDataEarlier and everything else that reads or writes the lap
        ' database.
        mDecoder.DBOpen()

        FormSplash.LabelStat.Text = "Delete Old Data..."
        ' The autoDeleteMonth setting is passed as is; rows older than that bound are removed
        ' before the grids are first filled.
        mDecoder.DeleteLapDataEarlier(My.Settings.autoDeleteMonth)

        FormSplash.LabelStat.Text = "Decoder Port Open..."
        ' The port name comes from FormConfig, the same source ButtonConfig_Click compares against
        ' later to decide whether to reconnect.
        mDecoder.SerialConnect(FormConfig.GetComportName, True)

        FormSplash.LabelStat.Text = "load logo..."
        ' The path is relative, so logo.png is looked up in the process's current directory;
        ' without the file the picture box keeps whatever it had.
        If File.Exists("logo.png") Then
            PictureBoxLogo.Load("logo.png")
        End If

        FormSplash.LabelStat.Text = "load data..."

        Dim netOK As Boolean = False
        FormSplash.LabelStat.Text = "Check License..."
        ' The network check here only colours TextBoxNetStatus green or red; startup continues
        ' either way, and from then on TimerPostStatus recolours it from each status post.
        netOK = CNetwork.IsInternetConnected
        If netOK = True Then
            TextBoxNetStatus.BackColor = Color.Green
        Else
            TextBoxNetStatus.BackColor = Color.Red
        End If
        TimerPostStatus.Start()

        ' The splash closes before the license checks, so their message boxes and the about dialog
        ' appear without it.
        FormSplash.Close()

        'License Chk
        If mLicense.ChkPCDate = False Then
            ' The checks form an ElseIf chain, so only the first failure is logged and shown, in
            ' the order PC date, expiry date, SID; any failure leaves licenseOK False and the
            ' process exits further down.
            mLogger.PostPGStatus("Error", "PC Date")
            MessageBox.Show(My.Resources.MainString4, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            licenseOK = False
        ElseIf mLicense.ChkExpireDate = False Then
            mLogger.PostPGStatus("Error", "Expire")
            MessageBox.Show(My.Resources.MainString5, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' On an expired license the about dialog is opened in license mode before the exit
            ' below.
            DialogAbout.LicenseMode()
            licenseOK = False
        ElseIf mLicense.ChkSID = False Then
            mLogger.PostPGStatus("Error", "SID")
            MessageBox.Show(My.Resources.MainString6, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            licenseOK = False
        End If

        TextBoxMarquee.ForeColor = Color.White
        TextBoxMarquee.Text = mAddMsg.GetStartupMessage()

        ' Runs once: after Upgrade, firstBoot is cleared and saved so later starts skip this
        ' block.
        If My.Settings.firstBoot Then
            My.Settings.Upgrade()
            My.Settings.firstBoot = False
            My.Settings.Save()
        End If

        ' Only a fully licensed start reaches RaceStart, the timers and InitItems; setting
        ' DirtyFlg makes the first TimerUpdateView1 tick fill the grids rather than waiting for
        ' the decoder to report a change.
        If licenseOK Then
            mDecoder.RaceStart(Nothing)
            TimerUpdateClock.Start()
            TimerUpdateView1.Start()
            InitItems()
            mDecoder.DirtyFlg = True
            If My.Settings.adEnable = True Then
                TimerADMessage.Start()
            End If
            mLogger.PostPGStatus("PG", "START")
        Else
            ' Any failed license check ends the process with exit code -1 without showing the
            ' grids.
            Environment.Exit(-1)
        End If
        DataGridView1.Focus()
    End Sub

    ''' <summary>
    ''' Sets the selector texts to the same sentinel strings the query handlers test for ("&lt;
    ''' Today &gt;", "&lt; ALL &gt;"), so those literals must stay identical in both places; it also
    ''' restores the Today check box, sets the title and maximises the window.
    ''' </summary>
    Private Sub InitItems()
        ' Span of the best-lap chart's Y axis, in seconds of lap time added to lapMin;
        ' ButtonBLChart_Click reads it back with CInt.
        ComboBoxBestLapChartRange.Text = 10
        ComboBoxBestLapDateSelect.Text = "< Today >"
        ComboBoxBestLapClassSelect.Text = "< ALL >"
        ComboBoxMainClassSelect.Text = "< ALL >"
        ComboBoxNoiseDateSelect.SelectedItem = "< Today >"
        ' The value saved by FormMain_FormClosing is restored here, so the Today filter survives
        ' restarts.
        CheckBoxToday.Checked = My.Settings.showNewDataOnly
        ' The network status box is shown only when lap mail is enabled; ButtonConfig_Click
        ' reapplies this after the config dialog.
        TextBoxNetStatus.Visible = My.Settings.lapMail
        PrintVerNameAndTrackName()

        WindowState = FormWindowState.Maximized
        DialogAbout.LabelLicense.Text = mLicense.LicenseText
    End Sub

    ''' <summary>
    ''' Counts running processes that share this process's name, including this one, so a second
    ''' copy sees 2 and returns True; any other program running under the same process name also
    ''' counts.
    ''' </summary>
    Shared Function PrevInstance() As Boolean
        Dim thisProcName As String = System.Diagnostics.Process.GetCurrentProcess.ProcessName

        Dim ps As System.Diagnostics.Process() = System.Diagnostics.Process.GetProcessesByName(thisProcName)
        If ps.Length > 1 Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Appends the file version and the track name to the window title. A track name still at "My
    ''' Track Name" is replaced by the host name; the new value is kept in memory here and written
    ''' by My.Settings.Save at closing.
    ''' </summary>
    Private Sub PrintVerNameAndTrackName()
        Dim fvi As FileVersionInfo = FileVersionInfo.GetVersionInfo(Reflection.Assembly.GetExecutingAssembly.Location)
        Dim version As String = fvi.FileVersion
        If My.Settings.trackName = "My Track Name" Then
            My.Settings.trackName = mPCInfo.HostName
        End If

        Me.Text = Me.Text + "  " + version
        Me.Text = Me.Text + "  " + My.Settings.trackName

    End Sub

    ''' <summary>
    ''' Closing can be refused twice: by the optional shutdown password (wrong password or a
    ''' cancelled dialog) and by the Yes/No confirmation. After that the steps run in a fixed order:
    ''' save settings, close the serial port, force the session time-out update, post the END status
    ''' and last-use mark, pause three seconds on the UI thread, and close the database last because
    ''' the steps before it use it.
    ''' </summary>
    Private Sub FormMain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        If My.Settings.shutdownPasswd Then
            If (DialogConfigPasswd.ShowDialog = DialogResult.OK) Then
                If DialogConfigPasswd.TextBoxPassword.Text <> My.Settings.configPasswd Then
                    MsgBox(My.Resources.MainString1, MsgBoxStyle.Information)
                    mLogger.PostPGStatus("Error", "Shutdown Password")
                    e.Cancel = True
                    Return
                End If
            Else
                e.Cancel = True
                Return
            End If
        End If

        ' Reached only when no password is required or the right one was given; answering No
        ' cancels the close with nothing saved.
        If MessageBox.Show(My.Resources.MainString2, "Confirm", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
            e.Cancel = True
            Return
        End If

        FormSplash.Show()
        FormSplash.LabelStat.Text = "Save Setting..."
        ' Saves the Today check box so InitItems can restore it on the next start.
        My.Settings.showNewDataOnly = CheckBoxToday.Checked
        My.Settings.Save()

        FormSplash.LabelStat.Text = "Close Port..."
        ' The port is closed before the forced session update, so no new passings arrive while
        ' that update runs.
        mDecoder.SerialClose()

        FormSplash.LabelStat.Text = "Session Data Update..."
        mDecoder.ChkTimeOutForce()

        FormSplash.LabelStat.Text = "Save Data..."
        mLogger.PostPGStatus("PG", "END")
        mLicense.SetLastUse()
        FormSplash.LabelStat.Text = "Close DB"
        ' Blocks the UI thread for 3000 ms before the database is closed; the splash keeps showing
        ' "Close DB" meanwhile.
        System.Threading.Thread.Sleep(3000)
        FormSplash.LabelStat.Text = "Close DB..."
        mDecoder.DBClose()
        FormSplash.Close()
    End Sub

    ''' <summary>
    ''' Posts a RUN heartbeat at each tick and colours the network box by the post's result: green
    ''' when PostPGStatus returns True, red otherwise. An exception goes to the same logger's
    ''' exception log.
    ''' </summary>
    Private Sub TimerPostStatus_Tick(sender As Object, e As EventArgs) Handles TimerPostStatus.Tick

        Try
            Dim netOK As Boolean = False
            netOK = mLogger.PostPGStatus("PG", "RUN")
            If netOK = True Then
                TextBoxNetStatus.BackColor = Color.Green
            Else
                TextBoxNetStatus.BackColor = Color.Red
            End If
        Catch ex As Exception
            mLogger.PostExceptionLog("TimerPostStatus_Tick ", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the UI thread and drains both decoder queues completely each tick, so nothing queued
    ''' waits for the next tick. Every marquee entry is applied in turn, so only the last one stays
    ''' on screen; passings are added one by one and PrintPassing keeps the last five.
    ''' </summary>
    Private Sub TimerUpdateClock_Tick(sender As Object, e As EventArgs) Handles TimerUpdateClock.Tick

        While mDecoder.MarqueeQ.Count > 0
            AddMarquee(mDecoder.MarqueeQ.Dequeue)
        End While

        While mDecoder.PassListQ.Count > 0
            PrintPassing(mDecoder.PassListQ.Dequeue)
        End While

        ' The noise text is always shown; the red background marks a lost decoder connection,
        ' which UpdateTextBoxMainClock also shows as "Dec Err".
        TextBoxNoise.Text = mDecoder.NoiseStatStr
        If mDecoder.DecoderConnected Then
            TextBoxNoise.BackColor = SystemColors.Control
        Else
            TextBoxNoise.BackColor = Color.Red
        End If

        UpdateTextBoxMainClock()

    End Sub

    ''' <summary>
    ''' One-shot timer: AddMarquee restarts it with each message and the first tick stops it and
    ''' clears the marquee, so a message stays for one timer interval after the latest one arrived.
    ''' Its exception path writes to Exception.log in the current directory instead of using
    ''' mLogger.
    ''' </summary>
    Private Sub TimerMarquee_Tick(sender As Object, e As EventArgs) Handles TimerMarquee.Tick
        Try
            TimerMarquee.Stop()
            TextBoxMarquee.Clear()
        Catch ex As Exception
            My.Computer.FileSystem.WriteAllText("Exception.log", Now.ToString + " TimerMarquee_Tick " + vbCrLf, True, System.Text.Encoding.ASCII)
        End Try
    End Sub

    ''' <summary>
    ''' The main refresh: after a forced garbage collection it does nothing unless the decoder or a
    ''' handler set DirtyFlg. It then refreshes the totals grid, the session grid and chart of the
    ''' selected transponder, and the lap grid and chart of the selected session, in that order,
    ''' since each reads the selection the one before leaves.
    ''' </summary>
    Private Sub TimerUpdateView1_Tick(sender As Object, e As EventArgs) Handles TimerUpdateView1.Tick

        Try
            ' Collect, wait for finalizers, collect again: objects released by finalizers in the
            ' first pass are reclaimed by the second. This runs at every tick, whether or not
            ' DirtyFlg is set.
            System.GC.Collect()
            System.GC.WaitForPendingFinalizers()
            System.GC.Collect()

            If mDecoder.DirtyFlg = False Then
                Return
            End If
            ' UpdateView1 skips the refresh while the driver list's scroll bar holds capture, so
            ' the flag stays set for a later tick.
            If CheckCapturedView1() Then Return

            UpdateView1()

            ' A transponder with a running session (R is "R") gets its sessions and chart
            ' refreshed at every dirty tick. dataGridUpdateLast remembers that, so the first dirty
            ' tick after the mark goes away refreshes once more and clears it; the final state of
            ' that session is shown and later ticks leave the grid alone.
            If DataGridView1.SelectedRows.Count > 0 Then
                If DataGridView1.SelectedRows(0).Cells("R").Value.ToString = "R" Then
                    UpdateView2(DataGridView1.SelectedRows(0).Cells("TPNum").Value)
                    UpdateChartLap2()
                    dataGridUpdateLast = True
                ElseIf dataGridUpdateLast Then
                    UpdateView2(DataGridView1.SelectedRows(0).Cells("TPNum").Value)
                    UpdateChartLap2()
                    dataGridUpdateLast = False
                End If
            Else
                ' With no transponder selected the tables and charts are emptied, so details of a
                ' transponder no longer listed do not stay on screen.
                dataTable1.Clear()
                dataTable2.Clear()
                dataTable3.Clear()
                ChartLap2.Series(0).Points.Clear()
                ChartLap2.Series(1).Points.Clear()
                ChartLap3.Series(0).Points.Clear()
            End If

            ' The lap grid and its chart are redrawn only while the selected session is still
            ' running (run_flg is 1); a finished session keeps its lap list as last drawn.
            If DataGridView2.SelectedRows.Count > 0 Then
                If DataGridView2.SelectedRows(0).Cells("R").Value.ToString = "1" Then
                    UpdateView3(DataGridView2.SelectedRows(0).Cells("session_id").Value)
                    UpdateChartLap3()
                End If
            End If

            ' Cleared only after a refresh. An exception in this tick skips this line, so the next
            ' tick tries again.
            mDecoder.DirtyFlg = False
        Catch ex As Exception
            mLogger.PostExceptionLog("TimerView1_Tick", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Picks the clock text and colour from RaceMode and RaceStatus; each Case Else leaves the box
    ''' as it was. Practice shows the wall clock; Endurance shows the set minutes in setup and
    ''' elapsed time once started; LAP shows the set laps in setup, then elapsed time for a
    ''' staggered start or done/total laps for a flag start. A disconnected decoder overrides all of
    ''' this with "Dec Err".
    ''' </summary>
    Private Sub UpdateTextBoxMainClock()

        If mDecoder.DecoderConnected = True Then

            Select Case mDecoder.RaceMode

                Case CDecoder.RaceModeType.None
                    TextBoxMainClock.Text = "-1"

                Case CDecoder.RaceModeType.Practice

                    Select Case mDecoder.RaceStatus

                        Case CDecoder.RaceStatusType.rsSetup
                            TextBoxMainClock.Text = "00:00:00"
                            TextBoxMainClock.ForeColor = Color.LimeGreen

                        Case CDecoder.RaceStatusType.rsStart
                            TextBoxMainClock.Text = Now.ToString("HH:mm:ss")
                            TextBoxMainClock.ForeColor = Color.LimeGreen

                        Case CDecoder.RaceStatusType.rsStop
                            TextBoxMainClock.Text = ""

                        Case Else
                    End Select

                Case CDecoder.RaceModeType.Endurance

                    Select Case mDecoder.RaceStatus

                        Case CDecoder.RaceStatusType.rsSetup
                            TextBoxMainClock.Text = mDecoder.RaceTime.ToString + "Min"
                            TextBoxMainClock.ForeColor = Color.LimeGreen

                        Case CDecoder.RaceStatusType.rsStart
                            ' Elapsed time is built from the hh, mm and ss parts of Now minus
                            ' StartTime, e.g. 1 h 5 min 9 s shows 01:05:09. The text turns red
                            ' once elapsed exceeds RaceTime minutes: with RaceTime 30 it stays
                            ' green up to 30 minutes and is red after that.
                            TextBoxMainClock.Text = (Now - mDecoder.StartTime).ToString("hh") + ":" + (Now - mDecoder.StartTime).ToString("mm") + ":" + (Now - mDecoder.StartTime).ToString("ss")
                            If Now - mDecoder.StartTime > New TimeSpan(0, mDecoder.RaceTime, 0) Then
                                TextBoxMainClock.ForeColor = Color.Red
                            Else
                                TextBoxMainClock.ForeColor = Color.LimeGreen
                            End If

                        Case CDecoder.RaceStatusType.rsStop
                            TextBoxMainClock.Text = ""

                        Case Else
                    End Select


                Case CDecoder.RaceModeType.LAP

                    Select Case mDecoder.StartMode
                        Case CDecoder.StartModeType.smStagger
                            Select Case mDecoder.RaceStatus

                                Case CDecoder.RaceStatusType.rsSetup
                                    TextBoxMainClock.Text = mDecoder.RaceLaps.ToString + "LAP"
                                    TextBoxMainClock.ForeColor = Color.LimeGreen

                                Case CDecoder.RaceStatusType.rsStart
                                    TextBoxMainClock.Text = (Now - mDecoder.StartTime).ToString("hh") + ":" + (Now - mDecoder.StartTime).ToString("mm") + ":" + (Now - mDecoder.StartTime).ToString("ss")
                                    TextBoxMainClock.ForeColor = Color.LimeGreen

                                Case CDecoder.RaceStatusType.rsStop
                                    TextBoxMainClock.Text = ""

                                Case Else
                            End Select
                        Case CDecoder.StartModeType.smFlag
                            Select Case mDecoder.RaceStatus

                                Case CDecoder.RaceStatusType.rsSetup
                                    TextBoxMainClock.Text = mDecoder.RaceLaps.ToString + "LAP"
                                    TextBoxMainClock.ForeColor = Color.LimeGreen

                                Case CDecoder.RaceStatusType.rsStart
                                    ' Shown as done/total laps, e.g. 9/10 in green; at 10/10 or
                                    ' beyond NowLaps is no longer below RaceLaps and the text
                                    ' turns yellow until the status becomes rsFinish.
                                    TextBoxMainClock.Text = mDecoder.NowLaps.ToString + "/" + mDecoder.RaceLaps.ToString
                                    If mDecoder.NowLaps < mDecoder.RaceLaps Then
                                        TextBoxMainClock.ForeColor = Color.LimeGreen
                                    Else
                                        TextBoxMainClock.ForeColor = Color.Yellow
                                    End If

                                Case CDecoder.RaceStatusType.rsFinish
                                    TextBoxMainClock.Text = "Finish"
                                    TextBoxMainClock.ForeColor = Color.Red

                                Case CDecoder.RaceStatusType.rsStop
                                    TextBoxMainClock.Text = ""

                                Case Else
                            End Select


                    End Select

                Case Else
            End Select

        Else

            TextBoxMainClock.Text = "Dec Err"

        End If

    End Sub

    ''' <summary>
    ''' Adds one row of class, driver and lap time to the recent-passing grid, keeping at most five
    ''' rows by dropping the oldest. The lap time gets three decimals, e.g. 15.2 shows as 15.200.
    ''' </summary>
    Private Sub PrintPassing(pPassingData As PassingDataForDisplay)

        ' The template height applies to rows added after it, so it is set before Rows.Add.
        DataGridViewPass.RowTemplate.Height = 28
        DataGridViewPass.Rows.Add(
                pPassingData.className,
                pPassingData.driverName,
                pPassingData.lapTime.ToString("0.000")
                )
        ' When the sixth row arrives the count is 6, so row 0, the oldest, is removed, leaving
        ' five.
        If DataGridViewPass.Rows.Count > 5 Then
            DataGridViewPass.Rows.RemoveAt(0)
        End If

        ' Clearing the selection keeps the newly added row from showing as selected.
        DataGridViewPass.ClearSelection()

    End Sub

    ''' <summary>
    ''' Shows one marquee message in its own colour and restarts TimerMarquee, so the clear-out is
    ''' counted from the most recent message.
    ''' </summary>
    Sub AddMarquee(pMarquee As MarqueeData)
        TimerMarquee.Stop()
        TextBoxMarquee.Text = " " + pMarquee.messageStr
        TextBoxMarquee.ForeColor = pMarquee.color
        TimerMarquee.Start()
    End Sub

    ''' <summary>
    ''' Requeries the per-transponder totals into dataTable1 under the class and Today filters, lays
    ''' out the columns for the current grid width, then puts back the selected transponder and
    ''' scroll position. Called by the refresh tick, by ShowLapEdit and on every resize; it skips
    ''' all work while the grid's scroll bar holds capture, and any exception is logged.
    ''' </summary>
    Private Sub UpdateView1()

        Try

            'check capture
            If CheckCapturedView1() Then Return

            Dim cName As String
            ' A DBNull item is taken as "< ALL >"; with no item selected CType gives Nothing and
            ' the method returns before querying.
            If TypeOf ComboBoxMainClassSelect.SelectedItem Is System.DBNull Then
                cName = "< ALL >"
            Else
                cName = CType(ComboBoxMainClassSelect.SelectedItem, String)
            End If

            If cName Is Nothing Then Return

            Dim subSqlStart As String
            Dim subSqlWhere As String
            Dim subSqlGroup As String
            Dim subSqlOrderby As String

            ' Per transponder: Run counts sessions, and BestLap, Cont3 and AveLap are minimums
            ' over sessions converted from milliseconds (15234 becomes 15.234). BestLap skips the
            ' sessions without an OK lap (best_lap 0), and is 0 only when none has one. R is 'R'
            ' only when exactly one session has run_flg set.
            subSqlStart = "select session_h.tp_no TPNum, m_tp.class Class, m_tp.driver_name Driver, m_tp.driver_name_sub driver_name_sub, m_tp.team Team, count(session_h.session_id) Run, sum(session_h.laps) Laps, cast(ifnull(min(nullif(session_h.best_lap, 0)), 0) as real)/1000 BestLap, cast(min( session_h.cont_best_lap) as real)/1000 Cont3, cast(min( session_h.ave_lap) as real)/1000 AveLap, case when sum(run_flg)=1 then 'R' else '' end R, m_tp.data_hide hide from session_h left join m_tp on session_h.tp_no=m_tp.tp_no"
            ' Starts with no filter; the branches below fill it in. Rows are ordered by BestLap
            ' ascending, so transponders with no OK lap (BestLap 0) sort first.
            subSqlWhere = ""
            subSqlGroup = " group by session_h.tp_no"
            subSqlOrderby = " order by BestLap"

            ' The filters are "< ALL >" (every transponder), "< RUN >" (only sessions with run_flg
            ' 1) and a class name bound as @className. With Today checked and displayData 0 the
            ' bound is date('now','localtime'), a yyyy-MM-dd text; any start time of that day has
            ' the same prefix and more characters, so it compares greater and is kept, while
            ' earlier days compare smaller. With displayData not 0 the bound is TodayStr.
            If cName = "< ALL >" Then

                If CheckBoxToday.Checked Then
                    If My.Settings.displayData = 0 Then
                        subSqlWhere = " where session_h.session_start_time > date('now','localtime')"
                    Else
                        subSqlWhere = " where session_h.session_start_time > '" + TodayStr + "'"
                    End If
                Else
                    subSqlWhere = " "
                End If

            ElseIf cName = "< RUN >" Then

                If CheckBoxToday.Checked Then
                    If My.Settings.displayData = 0 Then
                        subSqlWhere = " where session_h.run_flg = 1 and session_h.session_start_time > date('now','localtime') "
                    Else
                        subSqlWhere = " where session_h.run_flg = 1 and session_h.session_start_time > '" + TodayStr + "'"
                    End If
                Else
                    subSqlWhere = " where session_h.run_flg = 1"
                End If
            Else

                If CheckBoxToday.Checked Then
                    If My.Settings.displayData = 0 Then
                        subSqlWhere = " where m_tp.class =@className and session_h.session_start_time > date('now','localtime')"
                    Else
                        subSqlWhere = " where m_tp.class =@className and session_h.session_start_time > '" + TodayStr + "'"
                    End If
                Else
                    subSqlWhere = " where m_tp.class =@className  "
                End If
            End If

            Dim subSql As String
            Dim sql As String
            subSql = subSqlStart + subSqlWhere + subSqlGroup + subSqlOrderby

            ' Wraps the grouped query and keeps rows whose hide is 0 or NULL; NULL also covers
            ' transponders with no m_tp row, since the left join leaves their m_tp columns empty.
            If My.Settings.secretMode Then
                sql = "select * from (" + subSql + ") where hide = 0 or hide is null"
            Else
                sql = subSql
            End If

            Dim com As SQLiteDataAdapter
            com = New SQLiteDataAdapter(sql, mDecoder.DBConnectionLap)
            ' @className is bound only when the WHERE text names it, which is exactly when a class
            ' rather than a sentinel is selected.
            If cName <> "< ALL >" And cName <> "< RUN >" Then
                com.SelectCommand.Parameters.AddWithValue("@className", cName)
            End If

            ' The selected transponder and first visible row are read before the table is
            ' refilled, since the refill resets both; selectedTPNum 0 stands for no selection.
            Dim selectedTPNum As Integer
            Dim scrollPos As Integer
            If DataGridView1.SelectedRows.Count > 0 Then
                selectedTPNum = DataGridView1.SelectedRows(0).Cells("TPNum").Value
            Else
                selectedTPNum = 0
            End If
            scrollPos = DataGridView1.FirstDisplayedScrollingRowIndex

            ' Rows.Clear keeps dataTable1's columns and its binding, and Fill adds the new rows to
            ' it.
            dataTable1.Rows.Clear()
            com.Fill(dataTable1)
            com.Dispose()
            DataGridView1.DataSource = dataTable1

            DataGridView1.Columns("TPNum").Width = 60
            DataGridView1.Columns("driver_name_sub").Visible = False
            ' Column layout by grid width. Above 650 pixels the spare width is split evenly over
            ' Class, Driver and Team on top of 120 each, e.g. width 800 gives 150 spare and 170
            ' per column, and one of Cont3 or AveLap is shown as AddInfo picks. Narrower grids
            ' hide both, then split the spare width the same way (above 595), give it to Team
            ' (above 475), to Class with Team hidden (above 355), or to Driver alone.
            If DataGridView1.Width > 650 Then
                Dim cWidth As Integer = DataGridView1.Width - 650
                DataGridView1.Columns("Class").Visible = True
                DataGridView1.Columns("Team").Visible = True
                ' cWidth / 3 is a Double and the sum is rounded to whole pixels when assigned,
                ' e.g. 100 spare pixels give 153.
                DataGridView1.Columns("Class").Width = 120 + cWidth / 3
                DataGridView1.Columns("Driver").Width = 120 + cWidth / 3
                DataGridView1.Columns("Team").Width = 120 + cWidth / 3
                If My.Settings.AddInfo = 0 Then
                    DataGridView1.Columns("Cont3").Visible = True
                    DataGridView1.Columns("AveLap").Visible = False
                Else
                    DataGridView1.Columns("Cont3").Visible = False
                    DataGridView1.Columns("AveLap").Visible = True
                End If
            Else
                DataGridView1.Columns("Cont3").Visible = False
                DataGridView1.Columns("AveLap").Visible = False
                If DataGridView1.Width > 595 Then
                    Dim cWidth As Integer = DataGridView1.Width - 595
                    DataGridView1.Columns("Class").Visible = True
                    DataGridView1.Columns("Team").Visible = True
                    DataGridView1.Columns("Class").Width = 120 + cWidth / 3
                    DataGridView1.Columns("Driver").Width = 120 + cWidth / 3
                    DataGridView1.Columns("Team").Width = 120 + cWidth / 3
                ElseIf DataGridView1.Width > 475 Then
                    Dim cWidth As Integer = DataGridView1.Width - 475
                    DataGridView1.Columns("Class").Visible = True
                    DataGridView1.Columns("Class").Width = 120
                    DataGridView1.Columns("Driver").Width = 120
                    DataGridView1.Columns("Team").Visible = True
                    DataGridView1.Columns("Team").Width = cWidth
                ElseIf DataGridView1.Width > 355 Then
                    Dim cWidth As Integer = DataGridView1.Width - 355
                    DataGridView1.Columns("Class").Visible = True
                    DataGridView1.Columns("Class").Width = cWidth
                    DataGridView1.Columns("Driver").Width = 120
                    DataGridView1.Columns("Team").Visible = False
                Else
                    Dim cWidth As Integer = DataGridView1.Width - 235
                    DataGridView1.Columns("Team").Visible = False
                    DataGridView1.Columns("Class").Visible = False
                    DataGridView1.Columns("Driver").Width = cWidth
                End If
            End If
            DataGridView1.Columns("Run").Width = 40
            DataGridView1.Columns("Run").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            DataGridView1.Columns("Laps").Width = 40
            DataGridView1.Columns("Laps").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            DataGridView1.Columns("BestLap").Width = 55
            DataGridView1.Columns("BestLap").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            DataGridView1.Columns("BestLap").DefaultCellStyle.Format = "##0.000"
            DataGridView1.Columns("Cont3").Width = 55
            DataGridView1.Columns("Cont3").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            DataGridView1.Columns("Cont3").DefaultCellStyle.Format = "##0.000"
            DataGridView1.Columns("AveLap").Width = 55
            DataGridView1.Columns("AveLap").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            DataGridView1.Columns("AveLap").DefaultCellStyle.Format = "##0.000"
            DataGridView1.Columns("R").Width = 17
            DataGridView1.Columns("R").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            DataGridView1.Columns("hide").Visible = False

            Dim chkSel As Boolean = False
            Dim x As Integer

            ' Every row whose TPNum matches the remembered one is selected. When none matches, the
            ' transponder has left the filtered list, and the session and lap tables and charts
            ' are emptied with it.
            For x = 0 To DataGridView1.Rows.Count - 1
                If DataGridView1.Rows(x).Cells("TPNum").Value = selectedTPNum Then
                    DataGridView1.Rows(x).Selected = True
                    chkSel = True
                End If
            Next
            If chkSel = False Then
                dataTable2.Clear()
                dataTable3.Clear()
                ChartLap2.Series(0).Points.Clear()
                ChartLap2.Series(1).Points.Clear()
                ChartLap3.Series(0).Points.Clear()
            End If

            ' The old scroll position is restored only when it is still a valid row index; -1 or
            ' an index past the new end is ignored.
            If scrollPos >= 0 And scrollPos < DataGridView1.Rows.Count Then
                DataGridView1.FirstDisplayedScrollingRowIndex = scrollPos
            End If

            ' The label shows the number of transponders listed; clicking it starts the export.
            LabelDriverCount.Text = dataTable1.Rows.Count

        Catch ex As Exception
            mLogger.PostExceptionLog("UpdateView1", ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Loads every session of one transponder into dataTable2, oldest first by session_id, under
    ''' the Today filter, then restores or resets the selection. Stored milliseconds are divided by
    ''' 1000 into seconds, and best_lap_at passes through as "at", the lap number UpdateView3 marks
    ''' as best.
    ''' </summary>
    Private Sub UpdateView2(pTPNum As String)

        Dim strSQL As String

        Try

            'check capture
            If CheckCapturedView2() Then Return

            ' RunTime is built from session_time in milliseconds: the whole seconds go through
            ' datetime to hh:mm:ss and the last three digits become the fraction, e.g. 75234 gives
            ' 00:01:15.234.
            strSQL = "select session_id, session_start_time StartTime, laps Laps, substr(datetime(session_time/1000,'unixepoch'), -8,8)|| '.' || substr(substr(session_time, -3,3)||'00', 1,3) RunTime, cast(best_lap as real)/1000 BestLap, best_lap_at at, cast(cont_best_lap as real)/1000 Cont3, cast(ave_lap as real)/1000 AveLap, run_flg R from session_h"
            If CheckBoxToday.Checked Then
                If My.Settings.displayData = 0 Then
                    strSQL = strSQL + " where tp_no=@tpNo and session_start_time > date('now', 'localtime') order by session_id"
                Else
                    strSQL = strSQL + " where tp_no=@tpNo and session_start_time > '" + TodayStr + "' order by session_id"
                End If
            Else
                strSQL = strSQL + " where tp_no=@tpNo order by session_id"
            End If

            Dim com As SQLiteDataAdapter
            com = New SQLiteDataAdapter(strSQL, mDecoder.DBConnectionLap)
            com.SelectCommand.Parameters.AddWithValue("@tpNo", pTPNum)
            Dim scrollPos As Integer
            Dim selectedRow As Integer

            ' selectedRow stays 0 when nothing is selected, so a kept selection then falls back to
            ' the first row.
            If DataGridView2.SelectedRows.Count > 0 Then
                selectedRow = DataGridView2.SelectedRows(0).Index
            End If
            scrollPos = DataGridView2.FirstDisplayedScrollingRowIndex

            dataTable2.Rows.Clear()
            com.Fill(dataTable2)
            com.Dispose()
            DataGridView2.DataSource = dataTable2

            ' session_id and R are hidden but stay in the table; UpdateView3, lap edit and lap
            ' mail read session_id from the selected row, and the refresh tick and ShowLapEdit
            ' read R.
            DataGridView2.Columns("session_id").Visible = False
            DataGridView2.Columns("StartTime").Width = 112
            DataGridView2.Columns("Laps").Width = 35
            DataGridView2.Columns("Laps").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            DataGridView2.Columns("RunTime").Width = 80
            DataGridView2.Columns("RunTime").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            DataGridView2.Columns("BestLap").Width = 55
            DataGridView2.Columns("BestLap").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            DataGridView2.Columns("BestLap").DefaultCellStyle.Format = "##0.000"
            DataGridView2.Columns("at").Width = 20
            DataGridView2.Columns("at").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            DataGridView2.Columns("Cont3").Width = 55
            DataGridView2.Columns("Cont3").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            DataGridView2.Columns("Cont3").DefaultCellStyle.Format = "##0.000"
            DataGridView2.Columns("AveLap").Width = 55
            DataGridView2.Columns("AveLap").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            DataGridView2.Columns("AveLap").DefaultCellStyle.Format = "##0.000"
            If My.Settings.AddInfo = 0 Then
                DataGridView2.Columns("Cont3").Visible = True
                DataGridView2.Columns("AveLap").Visible = False
            Else
                DataGridView2.Columns("Cont3").Visible = False
                DataGridView2.Columns("AveLap").Visible = True
            End If

            DataGridView2.Columns("R").Visible = False

            'select and scroll pos
            If dataGridClicked2 Then
                Try
                    DataGridView2.Rows(selectedRow).Selected = True
                    If scrollPos >= 0 And scrollPos < DataGridView2.Rows.Count Then
                        DataGridView2.FirstDisplayedScrollingRowIndex = scrollPos
                    End If
                Catch ex As Exception
                    DataGridView2.ClearSelection()
                    DataGridView2.Rows(DataGridView2.Rows.Count - 1).Selected = True
                    DataGridView2.FirstDisplayedScrollingRowIndex = DataGridView2.Rows.Count - 1
                End Try
            Else
                DataGridView2.ClearSelection()
                DataGridView2.Rows(DataGridView2.Rows.Count - 1).Selected = True
                DataGridView2.FirstDisplayedScrollingRowIndex = DataGridView2.Rows.Count - 1
            End If


            ' Sorting is turned off, so grid rows keep the session_id order of the query and a
            ' restored row index points at the same place in the table.
            For Each c As DataGridViewColumn In DataGridView2.Columns
                c.SortMode = DataGridViewColumnSortMode.NotSortable
            Next

        Catch ex As Exception
            mLogger.PostExceptionLog("UpdateView2", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the laps of one session into dataTable3 ordered by lap, fills the running average and
    ''' best three-lap columns in code, binds the grid, strikes out NG laps, marks the best lap and
    ''' restores or resets the selection. Row 0 is lap 0, whose lap_time is 0, so the per-lap loops
    ''' begin at row 1.
    ''' </summary>
    Private Sub UpdateView3(pSessionID As String)

        Try
            'check capture
            If CheckCapturedView3() Then Return

            Dim com As SQLiteDataAdapter
            ' Diff is the lap's margin over the session best in seconds and NULL for lap 0; Stat
            ' turns error_flg into OK or NG; AveLap and Cont3 come back empty and are filled
            ' below.
            com = New SQLiteDataAdapter("select substr(datetime(d.pass_time/1000,'unixepoch'), -8,8) PassTime, d.lap Lap, substr(datetime(d.session_time/1000,'unixepoch'), -8,8)|| '.' || substr(substr(d.session_time, -3,3)||'00', 1,3) Time, cast(d.lap_time as real)/1000 LapTime, case when d.lap_time = 0 then null else cast(d.lap_time - h.best_lap as real)/1000 end Diff, d.hit Hit, d.strength Strength, case when d.error_flg=0 then 'OK' else 'NG' end Stat, '' AveLap, '' Cont3 from session_d d, session_h h where d.session_id=h.session_id and d.session_id=@sessionId order by lap" _
                                        , mDecoder.DBConnectionLap)
            com.SelectCommand.Parameters.AddWithValue("@sessionId", pSessionID)
            Dim scrollPos As Integer
            Dim selectedRow As Integer
            If DataGridView3.SelectedRows.Count > 0 Then
                selectedRow = DataGridView3.SelectedRows(0).Index
            End If
            scrollPos = DataGridView3.FirstDisplayedScrollingRowIndex

            Dim preAve As Integer
            preAve = dataTable3.Rows.Count
            dataTable3.Rows.Clear()
            com.Fill(dataTable3)
            com.Dispose()
            Dim x As Integer
            Dim y As Integer
            Dim sum As Double
            sum = 0
            ' Running average from lap 1 on: the sum of lap times so far divided by the lap
            ' number, kept as text with three decimals. Laps of 15.0 and 16.0 give 15.000 then
            ' 15.500. NG laps count toward it.
            For x = 1 To dataTable3.Rows.Count - 1
                sum += dataTable3.Rows(x)("LapTime")
                dataTable3.Rows(x)("AveLap") = CDbl(sum / dataTable3.Rows(x)("Lap")).ToString("0.000")
            Next

            ' Cont3 is the best average of three consecutive laps seen so far. l2, l3 and l4 hold
            ' the last three laps and start at 999.999, and an NG lap gets 999.999 added, so no
            ' window holding a filler or an NG lap can beat a clean one. Laps 15, 16 and 14 give
            ' 671.666, 343.666, then 15.000; z only falls, so each row shows the best so far.
            Dim l2, l3, l4 As Double
            Dim z As Double = 999.999
            l2 = 999.999
            l3 = 999.999
            l4 = 999.999
            For y = 1 To dataTable3.Rows.Count - 1
                l4 = l3
                l3 = l2
                If dataTable3.Rows(y)("Stat") = "OK" Then
                    l2 = dataTable3.Rows(y)("LapTime")
                Else
                    l2 = dataTable3.Rows(y)("LapTime") + 999.999
                End If

                If z > (l2 + l3 + l4) / 3 Then
                    z = (l2 + l3 + l4) / 3
                End If
                ' The name "cont3" reaches the Cont3 column because DataTable column names match
                ' without regard to case when only one column fits.
                dataTable3.Rows(y)("cont3") = z.ToString("0.000")
            Next

            ' Binding follows both loops, so the grid shows the computed text.
            DataGridView3.DataSource = dataTable3

            ' PassTime, Diff and Stat stay in the table but are hidden; Stat is still read for the
            ' strikeout below.
            DataGridView3.Columns("PassTime").Visible = False
            DataGridView3.Columns("Lap").Width = 35
            DataGridView3.Columns("Lap").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            DataGridView3.Columns("Time").Width = 80
            DataGridView3.Columns("Time").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            DataGridView3.Columns("LapTime").Width = 55
            DataGridView3.Columns("LapTime").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            DataGridView3.Columns("LapTime").DefaultCellStyle.Format = "##0.000"
            DataGridView3.Columns("Diff").Visible = False
            DataGridView3.Columns("Diff").Width = 40
            DataGridView3.Columns("Diff").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            DataGridView3.Columns("Diff").DefaultCellStyle.Format = "##0.000"
            DataGridView3.Columns("Hit").Width = 40
            DataGridView3.Columns("Hit").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            DataGridView3.Columns("Strength").Width = 40
            DataGridView3.Columns("Strength").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            DataGridView3.Columns("Stat").Visible = False
            DataGridView3.Columns("Stat").Width = 40
            DataGridView3.Columns("Stat").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            DataGridView3.Columns("AveLap").Width = 55
            DataGridView3.Columns("AveLap").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            DataGridView3.Columns("Cont3").Width = 55
            DataGridView3.Columns("Cont3").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            ' AddInfo picks the same one of AveLap or Cont3 in all three grids and in ChartLap2.
            If My.Settings.AddInfo = 0 Then
                DataGridView3.Columns("AveLap").Visible = False
                DataGridView3.Columns("Cont3").Visible = True
            Else
                DataGridView3.Columns("AveLap").Visible = True
                DataGridView3.Columns("Cont3").Visible = False
            End If


            ' Same selection rule as UpdateView2, driven by dataGridClicked3; by default the last
            ' row, the newest lap, is selected.
            If dataGridClicked3 Then
                Try
                    DataGridView3.Rows(selectedRow).Selected = True
                    If scrollPos >= 0 And scrollPos < DataGridView3.Rows.Count Then
                        DataGridView3.FirstDisplayedScrollingRowIndex = scrollPos
                    End If
                Catch ex As Exception
                    DataGridView3.ClearSelection()
                    DataGridView3.Rows(DataGridView3.Rows.Count - 1).Selected = True
                    DataGridView3.FirstDisplayedScrollingRowIndex = DataGridView3.Rows.Count - 1
                End Try
            Else
                DataGridView3.ClearSelection()
                DataGridView3.Rows(DataGridView3.Rows.Count - 1).Selected = True
                DataGridView3.FirstDisplayedScrollingRowIndex = DataGridView3.Rows.Count - 1
            End If

            For Each c As DataGridViewColumn In DataGridView3.Columns
                c.SortMode = DataGridViewColumnSortMode.NotSortable
            Next

            ' A strikeout style for the Lap, Time and LapTime cells of NG laps. Each cell gets its own
            ' copy, so the miss check's colour on one LapTime cell stays in that cell.
            Dim style As New DataGridViewCellStyle
            style.Font = New Font(
                DataGridView3.Font,
                DataGridView3.Font.Style Or FontStyle.Strikeout
                )

            With dataTable3
                For x = 0 To .Rows.Count - 1
                    If .Rows(x)("Stat") = "NG" Then
                        DataGridView3.Item("Lap", x).Style = style.Clone()
                        DataGridView3.Item("Time", x).Style = style.Clone()
                        DataGridView3.Item("LapTime", x).Style = style.Clone()
                    End If
                Next
            End With
            ' best_lap_at of the selected session is used directly as a row index. This holds
            ' because row 0 is lap 0 and rows are ordered by lap. It is 0 while the session has no
            ' OK lap, and then no lap is marked.
            If DataGridView2.SelectedRows(0).Cells("at").Value > 0 Then
                DataGridView3.Rows(DataGridView2.SelectedRows(0).Cells("at").Value).Cells("LapTime").Style.BackColor = Color.Yellow
            End If
        Catch ex As Exception
            mLogger.PostExceptionLog("UpdateView3", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Plots one point pair per session of the selected transponder, in session order: best lap in
    ''' series 0 and, by AddInfo, Cont3 or AveLap in series 1. A session is plotted only when both
    ''' values are below lapMax, e.g. with lapMax 30 a session whose best lap is 31.5 is left off
    ''' entirely.
    ''' </summary>
    Private Sub UpdateChartLap2()

        Try
            Dim bestLap As Double
            Dim aveLap As Double
            Dim cont3 As Double
            ChartLap2.Series(0).Points.Clear()
            ChartLap2.Series(1).Points.Clear()
            Dim x As Integer
            For x = 0 To dataTable2.Rows.Count - 1
                ' A session with only lap 0 has no AveLap (NULL) and is not plotted.
                If IsDBNull(dataTable2.Rows(x)("AveLap")) Then Continue For
                bestLap = dataTable2.Rows(x)("BestLap")
                aveLap = dataTable2.Rows(x)("AveLap")
                cont3 = dataTable2.Rows(x)("Cont3")
                If My.Settings.AddInfo = 0 Then
                    If bestLap < My.Settings.lapMax And cont3 < My.Settings.lapMax Then
                        ChartLap2.Series(0).Points.Add({bestLap})
                        ChartLap2.Series(1).Points.Add({cont3})
                    End If
                Else
                    If bestLap < My.Settings.lapMax And aveLap < My.Settings.lapMax Then
                        ChartLap2.Series(0).Points.Add({bestLap})
                        ChartLap2.Series(1).Points.Add({aveLap})
                    End If
                End If
            Next
        Catch ex As Exception
            mLogger.PostExceptionLog("UpdateChartLap2", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Draws the laps of the selected session, sets the Y scale from how far the session average
    ''' lies above its best lap, and works out the spread of lap times for the miss check. It reads
    ''' the session best and average from DataGridView2's selected row and the laps from dataTable3,
    ''' so it runs after UpdateView3 with a session selected.
    ''' </summary>
    Private Sub UpdateChartLap3()

        Try
            Dim avLap As Double
            Dim bestLap As Double
            ChartLap3.Series(0).Points.Clear()
            If dataTable3.Rows.Count > 0 Then
                bestLap = DataGridView2.SelectedRows(0).Cells("BestLap").Value
                If Not DataGridView2.SelectedRows(0).Cells("AveLap").Value Is DBNull.Value Then
                    avLap = DataGridView2.SelectedRows(0).Cells("AveLap").Value
                Else
                    avLap = 0.0
                End If
                ' Twice the gap between average and best picks the tick interval, and the axis
                ' spans five intervals from the best lap rounded down. Best 15.2 and average 15.8
                ' give 1.2, interval 0.5, axis 15.0 to 17.5. A doubled gap over 15 sets interval 0
                ' and lets the chart scale itself with NaN limits; a missing average counts as 0,
                ' which makes the gap negative and picks 0.2.
                Dim tmpLap As Double = (avLap - bestLap) * 2
                If tmpLap <= 1 Then
                    ChartLap3.ChartAreas(0).AxisY.Interval = 0.2
                ElseIf tmpLap <= 2.5 Then
                    ChartLap3.ChartAreas(0).AxisY.Interval = 0.5
                ElseIf tmpLap <= 5 Then
                    ChartLap3.ChartAreas(0).AxisY.Interval = 1.0
                ElseIf tmpLap <= 10 Then
                    ChartLap3.ChartAreas(0).AxisY.Interval = 2.0
                ElseIf tmpLap <= 15 Then
                    ChartLap3.ChartAreas(0).AxisY.Interval = 3.0
                Else
                    ChartLap3.ChartAreas(0).AxisY.Interval = 0
                End If

                If ChartLap3.ChartAreas(0).AxisY.Interval = 0 Then
                    ChartLap3.ChartAreas(0).AxisY.Minimum = Double.NaN
                    ChartLap3.ChartAreas(0).AxisY.Maximum = Double.NaN
                Else
                    ChartLap3.ChartAreas(0).AxisY.Minimum = Math.Floor(bestLap / ChartLap3.ChartAreas(0).AxisY.Interval) * ChartLap3.ChartAreas(0).AxisY.Interval
                    ChartLap3.ChartAreas(0).AxisY.Maximum = ChartLap3.ChartAreas(0).AxisY.Minimum + ChartLap3.ChartAreas(0).AxisY.Interval * 5
                End If
            End If

            Dim sumOfSquares As Double
            Dim x As Integer
            Dim deviation As Double

            ' Lap 0 is skipped; each lap is plotted and its squared difference from the session
            ' average is summed.
            For x = 1 To dataTable3.Rows.Count - 1
                ChartLap3.Series(0).Points.Add(dataTable3.Rows(x)("LapTime"))
                sumOfSquares += (dataTable3.Rows(x)("LapTime") - avLap) * (dataTable3.Rows(x)("LapTime") - avLap)
            Next

            ' Divides by the number of laps plotted, the rows less lap 0. Laps 15 and 17 around an
            ' average of 16 give (1 + 1) / 2 = 1, a deviation of 1.0.
            deviation = Math.Sqrt(sumOfSquares / (dataTable3.Rows.Count - 1))

            UpdateView3MissCheck(deviation, avLap)
        Catch ex As Exception
            mLogger.PostExceptionLog("UpdateChartLap3", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs after UpdateView3 has bound the grid, since it colours DataGridView3 cells by
    ''' dataTable3 row index; UpdateChartLap3 calls it with the deviation and session average it
    ''' computed.
    ''' </summary>
    Sub UpdateView3MissCheck(pDeviation As Double, pAvLap As Double)
        Dim x As Integer
        ' Pink when a lap is more than one deviation above average. Red when it is more than 10%
        ' above average; that test runs second, so red wins. Average 16.0 and deviation 0.5 make
        ' 16.6 pink and 17.7 red (limit 17.6).
        For x = 1 To dataTable3.Rows.Count - 1
            If (dataTable3.Rows(x)("LapTime") > pAvLap + pDeviation) Then
                DataGridView3.Item("LapTime", x).Style.BackColor = Color.Pink
            End If
            If (dataTable3.Rows(x)("LapTime") > pAvLap + pAvLap * 0.1) Then
                DataGridView3.Item("LapTime", x).Style.BackColor = Color.Red
            End If
        Next
    End Sub

    ''' <summary>
    ''' Finds the grid's own vertical scroll bar among its child controls; Capture is True while the
    ''' user holds it with the mouse, and the callers then skip the rebuild so rows do not change
    ''' under a drag in progress.
    ''' </summary>
    Private Function CheckCapturedView1() As Boolean
        Dim v As VScrollBar = Nothing
        For Each c As Control In DataGridView1.Controls
            If TypeOf c Is VScrollBar Then
                v = DirectCast(c, VScrollBar)
                Exit For
            End If
        Next
        If v IsNot Nothing And v.Capture Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Same test for DataGridView2, used by UpdateView2.
    ''' </summary>
    Private Function CheckCapturedView2() As Boolean
        Dim v As VScrollBar = Nothing
        For Each c As Control In DataGridView2.Controls
            If TypeOf c Is VScrollBar Then
                v = DirectCast(c, VScrollBar)
                Exit For
            End If
        Next
        If v IsNot Nothing And v.Capture Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Same test for DataGridView3, used by UpdateView3.
    ''' </summary>
    Private Function CheckCapturedView3() As Boolean
        Dim v As VScrollBar = Nothing
        For Each c As Control In DataGridView3.Controls
            If TypeOf c Is VScrollBar Then
                v = DirectCast(c, VScrollBar)
                Exit For
            End If
        Next
        If v IsNot Nothing And v.Capture Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Rebuilds the class list each time the drop-down is pressed: the two sentinels first, then
    ''' each non-empty class with sessions, limited to today when the Today box is checked. The
    ''' sentinel texts must match the tests in UpdateView1 and the export.
    ''' </summary>
    Private Sub ComboBoxMainClassSelect_MouseDown(sender As Object, e As MouseEventArgs) Handles ComboBoxMainClassSelect.MouseDown

        Try
            Dim com As SQLiteDataAdapter
            Dim x As Integer
            Dim sql As String
            If CheckBoxToday.Checked Then
                If My.Settings.displayData = 0 Then
                    sql = "select m_tp.class, count(*) from session_h left join m_tp on session_h.tp_no=m_tp.tp_no where m_tp.class not null and m_tp.class<>'' and session_start_time > date('now', 'localtime') group by m_tp.class"
                Else
                    sql = "select m_tp.class, count(*) from session_h left join m_tp on session_h.tp_no=m_tp.tp_no where m_tp.class not null and m_tp.class<>'' and session_start_time > '" + TodayStr + "' group by m_tp.class"
                End If
            Else
                sql = "select m_tp.class, count(*) from session_h left join m_tp on session_h.tp_no=m_tp.tp_no where m_tp.class not null and m_tp.class<>''  group by m_tp.class"
            End If

            com = New SQLiteDataAdapter(sql, mDecoder.DBConnectionLap)
            dataTableBL0.Clear()
            com.Fill(dataTableBL0)
            com.Dispose()
            ComboBoxMainClassSelect.Items.Clear()
            ComboBoxMainClassSelect.Items.Add("< ALL >")
            ComboBoxMainClassSelect.Items.Add("< RUN >")
            For x = 0 To dataTableBL0.Rows.Count - 1
                ComboBoxMainClassSelect.Items.Add(dataTableBL0.Rows(x)("class"))
            Next
        Catch ex As Exception
            mLogger.PostExceptionLog("ComboBoxMainClassSelect_MouseDown", ex.Message)
        End Try
    End Sub

    Private Sub ComboBoxMainClassSelect_MouseCaptureChanged(sender As Object, e As EventArgs) Handles ComboBoxMainClassSelect.MouseCaptureChanged
        ' In Visual Basic, Nothing compared with "" is equal, so an empty selection when capture
        ' ends falls back to "< ALL >".
        If ComboBoxMainClassSelect.SelectedItem = "" Then
            ComboBoxMainClassSelect.SelectedItem = "< ALL >"
        End If
    End Sub

    Private Sub ComboBoxMainClassSelect_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxMainClassSelect.SelectedIndexChanged
        ' Only marks the data dirty; the next TimerUpdateView1 tick does the requery.
        mDecoder.DirtyFlg = True
    End Sub

    ''' <summary>
    ''' Sets the flag and runs the refresh tick at once, so the grids follow the check box without
    ''' waiting for the timer; the tick clears the flag when it finishes.
    ''' </summary>
    Private Sub CheckBoxToday_Click(sender As Object, e As EventArgs) Handles CheckBoxToday.Click

        Try
            mDecoder.DirtyFlg = True
            TimerUpdateView1_Tick(Me, e)
        Catch ex As Exception
            mLogger.PostExceptionLog("CheckBoxToday_Click", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The refresh timer is stopped while a key is down and restarted on key up. Enter, Up and Down
    ''' are swallowed, so the keyboard cannot move the selection; it changes by mouse, whose click
    ''' loads the detail grids.
    ''' </summary>
    Private Sub DataGridView1_KeyDown(sender As Object, e As KeyEventArgs) Handles DataGridView1.KeyDown

        TimerUpdateView1.Stop()
        If e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            e.Handled = True
        End If
    End Sub

    Private Sub DataGridView1_KeyUp(sender As Object, e As KeyEventArgs) Handles DataGridView1.KeyUp
        TimerUpdateView1.Start()
    End Sub

    Private Sub DataGridView1_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.CellClick

    End Sub

    ''' <summary>
    ''' A click on a transponder resets both clicked flags, so the session grid selects its newest
    ''' session and the lap grid its newest lap. UpdateView2 runs first because UpdateView3 reads
    ''' the session id from the selection it leaves.
    ''' </summary>
    Private Sub DataGridView1_CellMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DataGridView1.CellMouseClick

        Try
            If DataGridView1.SelectedRows.Count > 0 Then
                dataGridClicked2 = False
                UpdateView2(DataGridView1.SelectedRows(0).Cells("TPNum").Value)
                UpdateChartLap2()
                dataGridClicked3 = False
                UpdateView3(DataGridView2.SelectedRows(0).Cells("session_id").Value)
                UpdateChartLap3()
            End If
        Catch ex As Exception
            mLogger.PostExceptionLog("DataGridView1_CellMouseClick", ex.Message)
        End Try
    End Sub

    Private Sub DataGridView1_CellMouseDown(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DataGridView1.CellMouseDown

        Try
            ' A right-click selects the row under the pointer, so handlers that read SelectedRows
            ' afterwards act on that row.
            If e.Button = System.Windows.Forms.MouseButtons.Right Then
                DataGridView1.ClearSelection()
                DataGridView1.Rows(e.RowIndex).Selected = True
            End If
        Catch ex As Exception
            mLogger.PostExceptionLog("DataGridView1_CellMouseDown", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Restarts the refresh timer, which DataGridView1_KeyDown stops.
    ''' </summary>
    Private Sub DataGridView1_MouseUp(sender As Object, e As MouseEventArgs) Handles DataGridView1.MouseUp
        TimerUpdateView1.Start()
    End Sub

    ''' <summary>
    ''' Colours the R cell pink for transponders with a running session; only string values are
    ''' tested, so DBNull cells are left alone.
    ''' </summary>
    Private Sub DataGridView1_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles DataGridView1.CellFormatting
        Dim DG As DataGridView = DirectCast(sender, DataGridView)
        If DG.Columns(e.ColumnIndex).Name = "R" Then
            If TypeOf (e.Value) Is String Then
                Dim runMark As String = DirectCast(e.Value, String)
                If runMark = "R" Then
                    e.CellStyle.BackColor = Color.Pink
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' A session the user clicked stays selected: dataGridClicked2 True keeps it through later
    ''' refreshes, while dataGridClicked3 False opens the lap grid at its newest lap.
    ''' </summary>
    Private Sub DataGridView2_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView2.CellClick
        Try
            If DataGridView2.SelectedRows.Count > 0 Then
                dataGridClicked2 = True
                dataGridClicked3 = False
                UpdateView3(DataGridView2.SelectedRows(0).Cells("session_id").Value)
                UpdateChartLap3()
            End If
        Catch ex As Exception
            mLogger.PostExceptionLog("DataGridView2_CellClick", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Right-click selection, as for DataGridView1.
    ''' </summary>
    Private Sub DataGridView2_CellMouseDown(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DataGridView2.CellMouseDown
        Try
            If e.Button = System.Windows.Forms.MouseButtons.Right Then
                DataGridView2.ClearSelection()
                DataGridView2.Rows(e.RowIndex).Selected = True
            End If
        Catch ex As Exception
            mLogger.PostExceptionLog("DataGridView2_CellMouseDown", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Marks in yellow the session whose best lap equals the transponder's best in DataGridView1's
    ''' selected row, e.g. a session best of 15.234 when the total shows 15.234. Both are the same
    ''' millisecond count cast to real and divided by 1000, so exact equality matches them.
    ''' </summary>
    Private Sub DataGridView2_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles DataGridView2.CellFormatting
        Dim DG As DataGridView = DirectCast(sender, DataGridView)
        If DG.Columns(e.ColumnIndex).Name = "BestLap" Then
            If TypeOf (e.Value) Is Double Then
                Dim BestLap As Double = DirectCast(e.Value, Double)
                If Not (DataGridView1.SelectedRows(0).Cells("BestLap").Value Is DBNull.Value) Then
                    If BestLap = DataGridView1.SelectedRows(0).Cells("BestLap").Value Then
                        e.CellStyle.BackColor = Color.Yellow
                    End If
                End If
            End If
        End If
    End Sub
    '*********** AD *******************************************
    Private Sub TimerADMessage_Tick(sender As Object, e As EventArgs) Handles TimerADMessage.Tick

        ' Each tick shows the next message from mAddMsg in white; an empty message stops the
        ' timer, which only FormMain_Load starts.
        Dim msg As String
        msg = mAddMsg.GetADMessage
        If msg = "" Then
            TimerADMessage.Stop()
        Else
            TextBoxMarquee.ForeColor = Color.White
            TextBoxMarquee.Text = msg
        End If

    End Sub


    '******************** BL Chart **************************************************
    Private Sub ButtonBLChart_Click(sender As Object, e As EventArgs) Handles ButtonBLChartUpdate.Click

        ' Builds the best-lap scatter: first the transponders that ran on the chosen day, then one
        ' query per transponder for its sessions, each becoming a point series of best lap against
        ' session start time. Sessions with no laps are NULL in the first query's BestLap, and
        ' points are added only for a best lap above 0.
        Try
            Dim com As SQLiteDataAdapter
            Dim x As Integer
            Dim y As Integer
            Dim classSql As String
            Dim secretSql As String
            Dim sql As String
            ' The class clause binds @className and is left out for "< ALL >"; the secret clause
            ' drops transponders with data_hide set, keeping 0 and NULL.
            If ComboBoxBestLapClassSelect.Text = "< ALL >" Then
                classSql = ""
            Else
                classSql = " and m_tp.class=@className "
            End If

            secretSql = ""
            If My.Settings.secretMode Then
                secretSql = " and (m_tp.data_hide = 0 or m_tp.data_hide is null)"
            End If

            ' "< Today >" uses the same two date bounds as the main grid; any other item is a
            ' yyyy-MM-dd date from ComboBoxBestLapDateSelect compared with
            ' date(session_start_time).
            If ComboBoxBestLapDateSelect.Text = "< Today >" Then
                If My.Settings.displayData = 0 Then
                    sql = "select session_h.tp_no TPNum, m_tp.class Class, m_tp.driver_name Driver, count(session_h.session_id) Run, sum(session_h.laps) Laps, cast(min(case when session_h.laps=0 then null else session_h.best_lap end) as real)/1000 BestLap, case when sum(run_flg)=1 then 'R' else '' end R from session_h left join m_tp on session_h.tp_no=m_tp.tp_no where session_h.session_start_time > date('now', 'localtime') " + classSql + secretSql + " group by session_h.tp_no order by BestLap"
                Else
                    sql = "select session_h.tp_no TPNum, m_tp.class Class, m_tp.driver_name Driver, count(session_h.session_id) Run, sum(session_h.laps) Laps, cast(min(case when session_h.laps=0 then null else session_h.best_lap end) as real)/1000 BestLap, case when sum(run_flg)=1 then 'R' else '' end R from session_h left join m_tp on session_h.tp_no=m_tp.tp_no where session_h.session_start_time > '" + TodayStr + "'  " + classSql + secretSql + " group by session_h.tp_no order by BestLap"
                End If
            Else
                sql = "select session_h.tp_no TPNum, m_tp.class Class, m_tp.driver_name Driver, count(session_h.session_id) Run, sum(session_h.laps) Laps, cast(min(case when session_h.laps=0 then null else session_h.best_lap end) as real)/1000 BestLap, case when sum(run_flg)=1 then 'R' else '' end R from session_h left join m_tp on session_h.tp_no=m_tp.tp_no where date(session_h.session_start_time) = @selDate  " + classSql + secretSql + " group by session_h.tp_no order by BestLap"
            End If

            com = New SQLiteDataAdapter(sql, mDecoder.DBConnectionLap)
            If ComboBoxBestLapClassSelect.Text <> "< ALL >" Then
                com.SelectCommand.Parameters.AddWithValue("@className", ComboBoxBestLapClassSelect.Text)
            End If
            If ComboBoxBestLapDateSelect.Text <> "< Today >" Then
                com.SelectCommand.Parameters.AddWithValue("@selDate", ComboBoxBestLapDateSelect.Text)
            End If
            dataTableBL1.Rows.Clear()
            com.Fill(dataTableBL1)
            com.Dispose()

            ' Series are rebuilt from scratch; each is added under the name of its index, so
            ' transponder x owns Series(x).
            ChartBL.Series.Clear()

            For x = 0 To dataTableBL1.Rows.Count - 1
                If ComboBoxBestLapDateSelect.Text = "< Today >" Then
                    If My.Settings.displayData = 0 Then
                        sql = "select session_start_time StartTime, cast(best_lap as real)/1000 BestLap, best_lap_at at, round(cast(session_time as real)/1000/laps, 3) AveLap from session_h where tp_no=@tpNo and session_start_time > date('now', 'localtime') order by session_id"
                    Else
                        sql = "select session_start_time StartTime, cast(best_lap as real)/1000 BestLap, best_lap_at at, round(cast(session_time as real)/1000/laps, 3) AveLap from session_h where tp_no=@tpNo  and session_start_time > '" + TodayStr + "' order by session_id"
                    End If
                Else
                    sql = "select session_start_time StartTime, cast(best_lap as real)/1000 BestLap, best_lap_at at, round(cast(session_time as real)/1000/laps, 3) AveLap from session_h where tp_no=@tpNo and date(session_h.session_start_time) = @selDate order by session_id"
                End If
                com = New SQLiteDataAdapter(sql, mDecoder.DBConnectionLap)
                com.SelectCommand.Parameters.AddWithValue("@tpNo", dataTableBL1.Rows(x)("TPNum").ToString)
                If ComboBoxBestLapDateSelect.Text <> "< Today >" Then
                    com.SelectCommand.Parameters.AddWithValue("@selDate", ComboBoxBestLapDateSelect.Text)
                End If
                dataTableBL2.Clear()
                com.Fill(dataTableBL2)
                com.Dispose()
                ChartBL.Series.Add(x)
                ChartBL.Series(x).ChartType = DataVisualization.Charting.SeriesChartType.Point
                ' The legend shows the driver name, or the TPNum when the name is NULL or empty.
                If TypeOf dataTableBL1.Rows(x)("Driver") Is System.DBNull Then
                    ChartBL.Series(x).LegendText = dataTableBL1.Rows(x)("TPNum").ToString
                Else
                    If dataTableBL1.Rows(x)("Driver") = "" Then
                        ChartBL.Series(x).LegendText = dataTableBL1.Rows(x)("TPNum").ToString
                    Else
                        ChartBL.Series(x).LegendText = dataTableBL1.Rows(x)("Driver").ToString
                    End If
                End If
                For y = 0 To dataTableBL2.Rows.Count - 1
                    If dataTableBL2.Rows(y)("BestLap") > 0 Then
                        ' Start times are parsed with the exact pattern yyyy-MM-dd HH:mm:ss; a
                        ' value in any other shape throws and ends the whole chart build in the
                        ' Catch.
                        ChartBL.Series(x).Points.AddXY(
                        DateTime.ParseExact(dataTableBL2.Rows(y)("StartTime"), "yyyy-MM-dd HH:mm:ss", Nothing),
                        dataTableBL2.Rows(y)("BestLap")
                        )
                    End If
                Next
            Next
            ' The Y axis starts at lapMin and spans the chosen range, e.g. lapMin 14 and range 10
            ' give 14 to 24 seconds.
            ChartBL.ChartAreas(0).AxisY.Minimum = My.Settings.lapMin
            ChartBL.ChartAreas(0).AxisY.Maximum = ChartBL.ChartAreas(0).AxisY.Minimum + CInt(ComboBoxBestLapChartRange.Text)
        Catch ex As Exception
            mLogger.PostExceptionLog("ButtonBLChart_Click", ex.Message)
        End Try

    End Sub

    Private Sub ComboBoxBestLapDateSelect_MouseCaptureChanged(sender As Object, e As EventArgs) Handles ComboBoxBestLapDateSelect.MouseCaptureChanged
        ' An empty selection falls back to "< Today >"; Nothing equals "" in this comparison.
        If ComboBoxBestLapDateSelect.SelectedItem = "" Then
            ComboBoxBestLapDateSelect.SelectedItem = "< Today >"
        End If
    End Sub

    Private Sub ComboBoxBestLapClassSelect_MouseCaptureChanged(sender As Object, e As EventArgs) Handles ComboBoxBestLapClassSelect.MouseCaptureChanged
        ' An empty selection falls back to "< ALL >".
        If ComboBoxBestLapClassSelect.SelectedItem = "" Then
            ComboBoxBestLapClassSelect.SelectedItem = "< ALL >"
        End If
    End Sub

    Private Sub ComboBoxBestLapChartRange_MouseCaptureChanged(sender As Object, e As EventArgs) Handles ComboBoxBestLapChartRange.MouseCaptureChanged
        ' An empty selection falls back to a range of 10.
        If ComboBoxBestLapChartRange.SelectedItem = "" Then
            ComboBoxBestLapChartRange.SelectedItem = "10"
        End If
    End Sub

    ''' <summary>
    ''' Lists the days with sessions inside the chart range. The bound is chartRange days before
    ''' today and the test is strictly after it, so chartRange 7 lists today and the six days
    ''' before. dataTableBL0 is shared with the two class-list loaders and refilled by each.
    ''' </summary>
    Private Sub ComboBoxBestLapDateSelect_MouseDown(sender As Object, e As MouseEventArgs) Handles ComboBoxBestLapDateSelect.MouseDown
        Try
            Dim com As SQLiteDataAdapter
            Dim x As Integer
            Dim sql As String
            sql = "select date(session_start_time) s_date, count(*) from session_h where date(session_start_time) > date('now','localtime', '-" + My.Settings.chartRange.ToString + " days') group by date(session_start_time)"

            com = New SQLiteDataAdapter(sql, mDecoder.DBConnectionLap)
            dataTableBL0.Clear()
            com.Fill(dataTableBL0)
            com.Dispose()
            ComboBoxBestLapDateSelect.Items.Clear()
            ComboBoxBestLapDateSelect.Items.Add("< Today >")
            For x = 0 To dataTableBL0.Rows.Count - 1
                ComboBoxBestLapDateSelect.Items.Add(dataTableBL0.Rows(x)("s_date"))
            Next
        Catch ex As Exception
            mLogger.PostExceptionLog("ComboBoxBestLapDateSelect_MouseDown", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Lists classes with sessions on the chosen day. Unlike the main class list the SQL keeps NULL
    ''' and empty classes, and the loop skips them, since ToString of DBNull is "".
    ''' </summary>
    Private Sub ComboBoxBestLapClassSelect_MouseDown(sender As Object, e As MouseEventArgs) Handles ComboBoxBestLapClassSelect.MouseDown
        Try
            Dim com As SQLiteDataAdapter
            Dim x As Integer
            Dim sql As String
            If ComboBoxBestLapDateSelect.Text = "< Today >" Then
                If My.Settings.displayData = 0 Then
                    sql = "select m_tp.class, count(*) from session_h left join m_tp on session_h.tp_no=m_tp.tp_no where session_start_time > date('now', 'localtime') group by m_tp.class"
                Else
                    sql = "select m_tp.class, count(*) from session_h left join m_tp on session_h.tp_no=m_tp.tp_no where session_start_time > '" + TodayStr + "' group by m_tp.class"
                End If
            Else
                sql = "select m_tp.class, count(*) from session_h left join m_tp on session_h.tp_no=m_tp.tp_no where date(session_h.session_start_time) = @selDate group by m_tp.class"
            End If
            com = New SQLiteDataAdapter(sql, mDecoder.DBConnectionLap)
            If ComboBoxBestLapDateSelect.Text <> "< Today >" Then
                com.SelectCommand.Parameters.AddWithValue("@selDate", ComboBoxBestLapDateSelect.Text)
            End If
            dataTableBL0.Clear()
            com.Fill(dataTableBL0)
            com.Dispose()
            ComboBoxBestLapClassSelect.Items.Clear()
            ComboBoxBestLapClassSelect.Items.Add("< ALL >")
            For x = 0 To dataTableBL0.Rows.Count - 1
                If dataTableBL0.Rows(x)("class").ToString <> "" Then
                    ComboBoxBestLapClassSelect.Items.Add(dataTableBL0.Rows(x)("class"))
                End If
            Next
        Catch ex As Exception
            mLogger.PostExceptionLog("ComboBoxBestLapClassSelect_MouseDown", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the noise chart in two passes for the chosen day: max, min and average noise from the
    ''' noise database, then signal strength and hit count per passing from the lap database.
    ''' dataTableNoise is refilled for the second pass; Fill adds that query's columns to it, and
    ''' the second loop reads only those.
    ''' </summary>
    Private Sub ButtonNoiseChartUpdate_Click(sender As Object, e As EventArgs) Handles ButtonNoiseChartUpdate.Click

        Try
            Dim com As SQLiteDataAdapter
            Dim x As Integer
            Dim sql As String

            If ComboBoxNoiseDateSelect.Text = "< Today >" Then
                sql = "select log_time, max, min, ave, cnt from noise_data where log_time > date('now', 'localtime') order by log_time"
            Else
                sql = "select log_time, max, min, ave, cnt from noise_data where date(log_time) = @selDate order by log_time"
            End If
            com = New SQLiteDataAdapter(sql, mDecoder.DBConnectionNoise)
            If ComboBoxNoiseDateSelect.Text <> "< Today >" Then
                com.SelectCommand.Parameters.AddWithValue("@selDate", ComboBoxNoiseDateSelect.Text)
            End If
            dataTableNoise.Rows.Clear()
            com.Fill(dataTableNoise)
            com.Dispose()
            ChartNoise.Series("Noise Max").Points.Clear()
            ChartNoise.Series("Noise Min").Points.Clear()
            ChartNoise.Series("Noise Ave").Points.Clear()
            For x = 0 To dataTableNoise.Rows.Count - 1
                ' Columns come back as max, min and ave and are read as Max, Min and Ave; the
                ' case-insensitive DataTable lookup joins them.
                ChartNoise.Series("Noise Max").Points.AddXY(
                    DateTime.ParseExact(dataTableNoise.Rows(x)("log_time"), "yyyy-MM-dd HH:mm:ss", Nothing),
                    dataTableNoise.Rows(x)("Max")
                )
                ChartNoise.Series("Noise Min").Points.AddXY(
                    DateTime.ParseExact(dataTableNoise.Rows(x)("log_time"), "yyyy-MM-dd HH:mm:ss", Nothing),
                    dataTableNoise.Rows(x)("Min")
                )
                ChartNoise.Series("Noise Ave").Points.AddXY(
                    DateTime.ParseExact(dataTableNoise.Rows(x)("log_time"), "yyyy-MM-dd HH:mm:ss", Nothing),
                    dataTableNoise.Rows(x)("Ave")
                )

            Next

            If ComboBoxNoiseDateSelect.Text = "< Today >" Then
                sql = "select strength, hit, rec_time from session_d where rec_time > date('now', 'localtime') order by rec_time"
            Else
                sql = "select strength, hit, rec_time from session_d where date(rec_time) = @selDate order by rec_time"
            End If
            com = New SQLiteDataAdapter(sql, mDecoder.DBConnectionLap)
            If ComboBoxNoiseDateSelect.Text <> "< Today >" Then
                com.SelectCommand.Parameters.AddWithValue("@selDate", ComboBoxNoiseDateSelect.Text)
            End If
            dataTableNoise.Rows.Clear()
            com.Fill(dataTableNoise)
            com.Dispose()
            ChartNoise.Series("Signal Strength").Points.Clear()
            ChartNoise.Series("Signal Hit").Points.Clear()
            For x = 0 To dataTableNoise.Rows.Count - 1

                ChartNoise.Series("Signal Strength").Points.AddXY(
                    DateTime.ParseExact(dataTableNoise.Rows(x)("rec_time"), "yyyy-MM-dd HH:mm:ss", Nothing),
                    dataTableNoise.Rows(x)("strength")
                )
                ChartNoise.Series("Signal Hit").Points.AddXY(
                    DateTime.ParseExact(dataTableNoise.Rows(x)("rec_time"), "yyyy-MM-dd HH:mm:ss", Nothing),
                    dataTableNoise.Rows(x)("hit")
                )

            Next

        Catch ex As Exception
            mLogger.PostExceptionLog("ButtonNoiseChartUpdate_Click", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Lists days with noise records inside the chart range, with the same strict bound as the
    ''' best-lap date list but on the noise database.
    ''' </summary>
    Private Sub ComboBoxNoiseDateSelect_MouseDown(sender As Object, e As MouseEventArgs) Handles ComboBoxNoiseDateSelect.MouseDown
        Try
            Dim com As SQLiteDataAdapter
            Dim x As Integer
            Dim sql As String
            sql = "select date(log_time) l_date, count(*) from noise_data where date(log_time) > date('now','localtime', '-" + My.Settings.chartRange.ToString + " days') " + " group by date(log_time)"

            com = New SQLiteDataAdapter(sql, mDecoder.DBConnectionNoise)
            dataTableNoise0.Clear()
            com.Fill(dataTableNoise0)
            com.Dispose()
            ComboBoxNoiseDateSelect.Items.Clear()
            ComboBoxNoiseDateSelect.Items.Add("< Today >")
            For x = 0 To dataTableNoise0.Rows.Count - 1
                ComboBoxNoiseDateSelect.Items.Add(dataTableNoise0.Rows(x)("l_date"))
            Next

        Catch ex As Exception
            mLogger.PostExceptionLog("ComboBoxNoiseDateSelect_MouseDown", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Registers a pass code through mLicense and logs the outcome by its return code: 0 success, 1
    ''' pass code refused, 2 this PC not licensed, -1 no network. Other codes are returned without a
    ''' log entry. The pass code is part of every logged message.
    ''' </summary>
    Public Function LicenseRegist(pPassCode As String) As Integer
        Dim rtn As Integer = mLicense.LicecseRegistPost(pPassCode)
        If rtn = 0 Then
            mLogger.PostPGStatus("License Regist", "OK " + pPassCode)
        Else
            If rtn = 1 Then
                mLogger.PostPGStatus("Error", "License Regist Pass Code False " + pPassCode)
            End If
            If rtn = 2 Then
                mLogger.PostPGStatus("Error", "License Regist This PC not Licensed " + pPassCode)
            End If
            If rtn = -1 Then
                mLogger.PostPGStatus("Error", "License Regist Network not Connected " + pPassCode)
            End If
        End If
        Return rtn
    End Function

    ''' <summary>
    ''' Backs up each database before deleting its data, lap data first, then noise data, and posts
    ''' a status line when done.
    ''' </summary>
    Public Sub DeleteAllData()
        mDecoder.DBBackupLapData()
        mDecoder.DBDeleteAllLapData()
        mDecoder.DBBackupNoiseData()
        mDecoder.DBDeleteAllNoiseData()
        mLogger.PostPGStatus("PG", "Delete All Data")
    End Sub

    ''' <summary>
    ''' Behind the config password: the dialog gets the lap connection, the grids are marked dirty
    ''' on return, and the serial port is reopened only when the port name differs from the
    ''' decoder's current one. The network box visibility is reapplied whether or not the password
    ''' passed.
    ''' </summary>
    Private Sub ButtonConfig_Click(sender As Object, e As EventArgs) Handles ButtonConfig.Click

        Try

            If (DialogConfigPasswd.ShowDialog = DialogResult.OK) Then
                If DialogConfigPasswd.TextBoxPassword.Text = My.Settings.configPasswd Then
                    FormConfig.Connection = mDecoder.DBConnectionLap
                    FormConfig.ShowDialog()
                    mDecoder.DirtyFlg = True
                    mLogger.PostPGStatus("PG", "CONFIG CLOSE")
                    Dim portName As String = FormConfig.GetComportName()
                    If Not (mDecoder.ComPortName = portName) Then
                        mDecoder.SerialClose()
                        mDecoder.SerialConnect(portName, True)
                        mLogger.PostPGStatus("PG", "COM PORT CHANGE")
                    End If
                Else
                    MsgBox(My.Resources.MainString1, MsgBoxStyle.Information)
                    mLogger.PostPGStatus("Error", "Config Password")
                End If
            End If
            TextBoxNetStatus.Visible = My.Settings.lapMail
        Catch ex As Exception
            mLogger.PostExceptionLog("ButtonConfig_Click", ex.Message)
        End Try
    End Sub

    Private Sub ButtonAbout_Click(sender As Object, e As EventArgs) Handles ButtonAbout.Click
        DialogAbout.ShowDialog()
    End Sub

    ''' <summary>
    ''' Mails the selected session through the decoder, only when lap mail is enabled; the message
    ''' box reports the Boolean result of LapMailNow.
    ''' </summary>
    Private Sub ToolStripMenuMailSend_Click(sender As Object, e As EventArgs) Handles ToolStripMenuMailSend.Click

        Try
            If DataGridView2.SelectedRows.Count > 0 Then
                If My.Settings.lapMail Then
                    If mDecoder.LapMailNow(DataGridView2.SelectedRows(0).Cells("session_id").Value) Then
                        MsgBox(My.Resources.MainString13, MsgBoxStyle.Information, "Lap Mail")
                    Else
                        MsgBox(My.Resources.MainString14 + vbCr + My.Resources.MainString15, MsgBoxStyle.Information, "Lap Mail")
                    End If
                Else
                    MsgBox(My.Resources.MainString16, MsgBoxStyle.Information, "Lap Mail")
                End If
            End If
        Catch ex As Exception
            mLogger.PostExceptionLog("ToolStripMenuMailSend_Click", ex.Message)
        End Try
    End Sub

    Private Sub RegisterNameToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RegisterNameToolStripMenuItem.Click
        ShowTPMaster()
    End Sub

    ''' <summary>
    ''' Opens the name register for the selected transponder, first asking for the config password
    ''' when registNamePasswd is set. A cancelled or wrong password stops here; after the dialog
    ''' closes the grids are marked dirty so new names appear.
    ''' </summary>
    Private Sub ShowTPMaster()
        Try
            If My.Settings.registNamePasswd Then
                If (DialogConfigPasswd.ShowDialog = DialogResult.OK) Then
                    If DialogConfigPasswd.TextBoxPassword.Text <> My.Settings.configPasswd Then
                        MsgBox(My.Resources.MainString1, MsgBoxStyle.Information)
                        mLogger.PostPGStatus("Error", "ShowTPMaster Password")
                        Return
                    End If
                Else
                    Return
                End If
            End If
            If DataGridView1.SelectedRows.Count > 0 Then
                FormTP.SetTPNum(DataGridView1.SelectedRows(0).Cells("TPNum").Value.ToString)
                FormTP.mAdminMode = False
                FormTP.ShowDialog()
                mDecoder.DirtyFlg = True
            End If
        Catch ex As Exception
            mLogger.PostExceptionLog("ShowTPMaster ", ex.Message)
        End Try

    End Sub

    Private Sub ToolStripMenuItemEdit_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemEdit.Click
        ShowLapEdit()
    End Sub

    ''' <summary>
    ''' Edits the selected lap: refused while its session is still running (R is "1") and for lap 0.
    ''' After the edit the whole chain is redrawn in grid order, and SearchView1 reselects the
    ''' transponder the user had before UpdateView2 loads its sessions.
    ''' </summary>
    Private Sub ShowLapEdit()

        Try

            Dim tpNum As String
            If DataGridView1.SelectedRows.Count > 0 Then
                tpNum = DataGridView1.SelectedRows(0).Cells("TPNum").Value.ToString
            Else
                tpNum = ""
            End If

            If DataGridView3.SelectedRows.Count > 0 Then
                If DataGridView2.SelectedRows(0).Cells("R").Value = "1" Then
                    MsgBox(My.Resources.MainString11, MsgBoxStyle.Information, "LAP Edit")
                    Return
                End If
                If DataGridView3.SelectedRows(0).Cells("Lap").Value = "0" Then
                    MsgBox(My.Resources.MainString12, MsgBoxStyle.Information, "LAP Edit")
                    Return
                End If
                FormLap.SetLap(
                    DataGridView2.SelectedRows(0).Cells("session_id").Value.ToString(),
                    DataGridView3.SelectedRows(0).Cells("Lap").Value.ToString
                    )
                FormLap.ShowDialog()
                UpdateView1()
                SearchView1(tpNum)
                UpdateView2(tpNum)
                UpdateChartLap2()
                UpdateView3(DataGridView2.SelectedRows(0).Cells("session_id").Value.ToString)
                UpdateChartLap3()
            End If
        Catch ex As Exception
            mLogger.PostExceptionLog("ShowLapEdit", ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Selects and scrolls to the first row whose TPNum starts with the given text; the text is
    ''' used as a regular expression prefix, so "12" matches 12 and 123, whichever comes first, and
    ''' an empty string matches the first row.
    ''' </summary>
    Public Sub SearchView1(strSearch As String)

        Dim i As Integer

        For i = 0 To DataGridView1.Rows.Count - 1
            If Regex.IsMatch(DataGridView1.Rows(i).Cells("TPNum").Value.ToString(), "^" + strSearch) Then
                DataGridView1.Rows(i).Selected = True
                DataGridView1.FirstDisplayedScrollingRowIndex = i
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Each grid keeps one DataTable for its lifetime; refreshes clear its rows and refill it, so
    ''' columns and bindings persist and grid row indexes equal table row indexes.
    ''' </summary>
    Dim dataTable1 As New DataTable
    Dim dataTable2 As New DataTable
    Dim dataTable3 As New DataTable
    ''' <summary>
    ''' Scratch table shared by the main class list and the best-lap date and class lists; each
    ''' loader clears it before filling.
    ''' </summary>
    Dim dataTableBL0 As New DataTable
    Dim dataTableBL1 As New DataTable
    Dim dataTableBL2 As New DataTable
    Dim dataTableNoise As New DataTable
    Dim dataTableNoise0 As New DataTable

    ''' <summary>
    ''' True after the user clicked a session in DataGridView2, so refreshes keep that row;
    ''' DataGridView1 clicks reset it.
    ''' </summary>
    Dim dataGridClicked2 As Boolean = False
    ''' <summary>
    ''' Set while the last refresh followed a running transponder, giving one more refresh after its
    ''' run mark clears.
    ''' </summary>
    Dim dataGridUpdateLast As Boolean = False


    ''' <summary>
    ''' The keep-selection flag for DataGridView3; every session change resets it, so the lap grid
    ''' opens at the newest lap.
    ''' </summary>
    Dim dataGridClicked3 As Boolean = False

    ''' <summary>
    ''' Behind the config password, writes the rows now in the totals table as tab-separated UTF-8
    ''' text to the desktop: TPNum, driver, sub name, team, best lap and Cont3 with three decimals,
    ''' and the class only in the "&lt; ALL &gt;" view.
    ''' </summary>
    Private Sub LabelDriverCount_Click(sender As Object, e As EventArgs) Handles LabelDriverCount.Click

        If (DialogConfigPasswd.ShowDialog = DialogResult.OK) Then
            If DialogConfigPasswd.TextBoxPassword.Text <> My.Settings.configPasswd Then
                MsgBox(My.Resources.MainString1, MsgBoxStyle.Information)
                mLogger.PostPGStatus("Error", "ExportCSV Password")
                Return
            End If
        Else
            Return
        End If

        Try
            Dim strData As String = ""
            With dataTable1
                Dim x As Integer
                Dim bestLap As Double
                Dim cont3 As Double
                Dim tmpClassStr As String
                For x = 0 To .Rows.Count - 1
                    bestLap = .Rows(x)("BestLap")
                    cont3 = .Rows(x)("Cont3")
                    tmpClassStr = ""
                    If ComboBoxMainClassSelect.SelectedItem.ToString = "< ALL >" Then
                        tmpClassStr = .Rows(x)("Class").ToString()
                    End If
                    ' "n3" formats with the current culture's group separator, e.g. 1234.5 becomes
                    ' 1,234.500 under an English culture.
                    strData = strData + .Rows(x)("TPNum").ToString() + vbTab + .Rows(x)("Driver").ToString() + vbTab + .Rows(x)("driver_name_sub").ToString() + vbTab + .Rows(x)("Team").ToString() + vbTab + bestLap.ToString("n3") + vbTab + cont3.ToString("n3") + vbTab + tmpClassStr + vbCrLf
                Next
            End With
            Dim fileName As String
            fileName = ComboBoxMainClassSelect.SelectedItem.ToString()
            If fileName = "" Then
                fileName = "all"
            End If
            ' The file name comes from the selected item, so "< ALL >" makes list_< ALL >.txt,
            ' which becomes list___ALL__.txt once the angle brackets and spaces are replaced.
            fileName = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory) + "\" + ValidFileName("list_" + fileName + ".txt")
            My.Computer.FileSystem.WriteAllText(fileName, strData, False, System.Text.Encoding.UTF8)
            MsgBox("Export Finish")
        Catch ex As Exception
            mLogger.PostExceptionLog("ExportCSV", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces each character the platform forbids in file names, then each space, with an
    ''' underscore; e.g. "a:b c.txt" becomes "a_b_c.txt".
    ''' </summary>
    Public Shared Function ValidFileName(ByVal s As String) As String

        Dim work As String = s
        For Each c As Char In Path.GetInvalidFileNameChars()
            work = work.Replace(c, "_")
        Next

        Return work.Replace(" ", "_")

    End Function

    ''' <summary>
    ''' Each resize reruns UpdateView1, which recomputes the width-based column layout along with
    ''' the data.
    ''' </summary>
    Private Sub FormMain_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        UpdateView1()
    End Sub

    ''' <summary>
    ''' Enter, Up and Down are swallowed, so the keyboard cannot move the session selection; unlike
    ''' DataGridView1 the refresh timer keeps running.
    ''' </summary>
    Private Sub DataGridView2_KeyDown(sender As Object, e As KeyEventArgs) Handles DataGridView2.KeyDown
        If e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Enter, Up and Down are swallowed here too, so the lap selection changes only by mouse.
    ''' </summary>
    Private Sub DataGridView3_KeyDown(sender As Object, e As KeyEventArgs) Handles DataGridView3.KeyDown
        If e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' A plain full collection on its own timer, apart from the one in TimerUpdateView1.
    ''' </summary>
    Private Sub TimerGC_Tick(sender As Object, e As EventArgs) Handles TimerGC.Tick
        GC.Collect()
    End Sub

End Class
