Imports System.Data.SQLite
Imports System.IO
Imports System.IO.Ports
Imports System.Net.Mail

''' <summary>
''' The decoder on the serial port and the lap and noise databases. Passings become sessions and
''' laps; status records become noise rows. Records are read by a Windows Forms timer, so they are
''' handled on the UI thread and the lap connection is never used from two threads.
''' </summary>
Public Class CDecoder

    Public Enum AppModeType
        amPractice
    End Enum

    Public Enum RaceModeType
        None
        Practice
        Endurance
        LAP
    End Enum

    Public Enum RaceStatusType
        rsSetup
        rsStart
        rsFinish
        rsStop
    End Enum

    Public Enum StartModeType
        smStagger
        smFlag
    End Enum

    Public DBConnectionLap As SQLiteConnection
    Public DBConnectionNoise As SQLiteConnection
    ''' <summary>
    ''' Set by every stored change; FormMain clears it after a refresh.
    ''' </summary>
    Public DirtyFlg As Boolean = False
    Public PassListQ As New Queue(Of PassingDataForDisplay)
    Public MarqueeQ As New Queue(Of MarqueeData)
    Public NoiseStatStr As String = ""
    Public ComPortName As String = ""

    Public RaceMode As RaceModeType = RaceModeType.None
    Public RaceStatus As RaceStatusType = RaceStatusType.rsSetup
    Public StartMode As StartModeType = StartModeType.smStagger
    Public StartTime As DateTime
    Public RaceTime As Integer
    Public RaceLaps As Integer
    Public NowLaps As Integer

    Const LapDBFile As String = "LapData.db"
    Const NoiseDBFile As String = "NoiseData.db"
    Const LapSchema As String = "create table if not exists m_tp(tp_no INTEGER PRIMARY KEY, class TEXT, driver_name TEXT, driver_name_sub TEXT, team TEXT, data_hide INTEGER DEFAULT 0);" +
        "create table if not exists session_h(session_id INTEGER PRIMARY KEY AUTOINCREMENT, tp_no INTEGER, session_start_time TEXT, laps INTEGER, session_time INTEGER, best_lap INTEGER, best_lap_at INTEGER, cont_best_lap INTEGER, ave_lap INTEGER, run_flg INTEGER);" +
        "create table if not exists session_d(session_id INTEGER, lap INTEGER, pass_time INTEGER, session_time INTEGER, lap_time INTEGER, hit INTEGER, strength INTEGER, error_flg INTEGER, rec_time TEXT);" +
        "create table if not exists license(sid TEXT, pass_code TEXT, expire_date TEXT, regist_time TEXT);" +
        "create table if not exists last_use(use_time TEXT);" +
        "create table if not exists pg_log(log_time TEXT, status TEXT, message TEXT, posted INTEGER);"
    Const NoiseSchema As String = "create table if not exists noise_data(log_time TEXT, max INTEGER, min INTEGER, ave REAL, cnt INTEGER);"

    Dim mAppMode As AppModeType
    Dim mPort As SerialPort
    ''' <summary>
    ''' Reads the port every 100 ms; every tenth tick checks the session timeouts.
    ''' </summary>
    Dim WithEvents mTimer As New Timer With {.Interval = 100}
    Dim mTickCount As Integer
    Dim mRecvBuf As String = ""
    Dim mLastRecv As DateTime
    Dim mNoiseMinute As String = ""
    Dim mNoiseLevels As New List(Of Integer)

    Public Sub New(pAppMode As AppModeType)
        mAppMode = pAppMode
        DBConnectionLap = New SQLiteConnection("Data Source=" + LapDBFile)
        DBConnectionNoise = New SQLiteConnection("Data Source=" + NoiseDBFile)
    End Sub

    '******************** DB **************************************************

    ''' <summary>
    ''' Opens both databases, creating the files and tables when missing.
    ''' </summary>
    Public Sub DBOpen()
        DBConnectionLap.Open()
        Execute(DBConnectionLap, LapSchema)
        DBConnectionNoise.Open()
        Execute(DBConnectionNoise, NoiseSchema)
    End Sub

    Public Sub DBClose()
        mTimer.Stop()
        DBConnectionLap.Close()
        DBConnectionNoise.Close()
    End Sub

    ''' <summary>
    ''' Deletes the sessions, and their laps, that started more than pMonths months ago. 0 keeps all.
    ''' </summary>
    Public Sub DeleteLapDataEarlier(pMonths As Integer)
        If pMonths <= 0 Then Return
        Execute(DBConnectionLap, "delete from session_d where session_id in (select session_id from session_h where session_start_time < @limit); delete from session_h where session_start_time < @limit",
                "@limit", Now.AddMonths(-pMonths).ToString("yyyy-MM-dd HH:mm:ss"))
        DirtyFlg = True
    End Sub

    Public Sub DBBackupLapData()
        BackupFile(LapDBFile)
    End Sub

    Public Sub DBBackupNoiseData()
        BackupFile(NoiseDBFile)
    End Sub

    ''' <summary>
    ''' Deletes every session and lap; the transponder names stay.
    ''' </summary>
    Public Sub DBDeleteAllLapData()
        Execute(DBConnectionLap, "delete from session_d; delete from session_h")
        DirtyFlg = True
    End Sub

    Public Sub DBDeleteAllNoiseData()
        Execute(DBConnectionNoise, "delete from noise_data")
    End Sub

    ''' <summary>
    ''' A time-stamped copy beside the file: LapData.db becomes LapData_20260801123000.db.
    ''' </summary>
    Private Sub BackupFile(pFile As String)
        File.Copy(pFile, Path.GetFileNameWithoutExtension(pFile) + "_" + Now.ToString("yyyyMMddHHmmss") + Path.GetExtension(pFile), True)
    End Sub

    ''' <summary>
    ''' Runs pSql with the name/value pairs in pParams as its parameters and returns the rows changed.
    ''' </summary>
    Friend Shared Function Execute(pCon As SQLiteConnection, pSql As String, ParamArray pParams() As Object) As Integer
        Using com As New SQLiteCommand(pSql, pCon)
            AddParams(com, pParams)
            Return com.ExecuteNonQuery()
        End Using
    End Function

    ''' <summary>
    ''' Reads the rows of pSql, with the name/value pairs in pParams as its parameters.
    ''' </summary>
    Friend Shared Function Query(pCon As SQLiteConnection, pSql As String, ParamArray pParams() As Object) As DataTable
        Dim table As New DataTable
        Using adapter As New SQLiteDataAdapter(pSql, pCon)
            AddParams(adapter.SelectCommand, pParams)
            adapter.Fill(table)
        End Using
        Return table
    End Function

    Private Shared Sub AddParams(pCom As SQLiteCommand, pParams() As Object)
        For i As Integer = 0 To pParams.Length - 2 Step 2
            pCom.Parameters.AddWithValue(pParams(i), pParams(i + 1))
        Next
    End Sub

    '******************** Port **************************************************

    ''' <summary>
    ''' Opens the decoder port at 9600 8N1. A port that cannot be opened leaves DecoderConnected
    ''' False and, with pShowError, puts a red message on the marquee.
    ''' </summary>
    Public Sub SerialConnect(pPortName As String, pShowError As Boolean)
        ComPortName = pPortName
        mTimer.Start()
        Try
            mPort = New SerialPort(pPortName, 9600, Parity.None, 8, StopBits.One)
            mPort.Open()
            ' Records that queued while the port was closed are not passings of this run.
            mPort.DiscardInBuffer()
            mLastRecv = Now
        Catch ex As Exception
            mPort = Nothing
            If pShowError Then
                MarqueeQ.Enqueue(New MarqueeData("Decoder Port Error " + pPortName, Color.Red))
            End If
        End Try
    End Sub

    Public Sub SerialClose()
        If mPort IsNot Nothing Then
            mPort.Close()
            mPort = Nothing
        End If
    End Sub

    ''' <summary>
    ''' True while the port is open and records keep arriving.
    ''' </summary>
    Public ReadOnly Property DecoderConnected As Boolean
        Get
            Return mPort IsNot Nothing AndAlso mPort.IsOpen AndAlso (Now - mLastRecv).TotalSeconds < 5
        End Get
    End Property

    Private Sub mTimer_Tick(sender As Object, e As EventArgs) Handles mTimer.Tick
        Try
            If mPort IsNot Nothing AndAlso mPort.IsOpen AndAlso mPort.BytesToRead > 0 Then
                ReceiveText(mPort.ReadExisting())
            End If
            mTickCount += 1
            If mTickCount >= 10 Then
                mTickCount = 0
                ChkTimeOut()
            End If
        Catch ex As Exception
            My.Computer.FileSystem.WriteAllText("Exception.log", Now.ToString + " CDecoder " + ex.Message + vbCrLf, True, Text.Encoding.ASCII)
        End Try
    End Sub

    ''' <summary>
    ''' Takes text as read from the port; each record ends with CR (LF tolerated).
    ''' </summary>
    Public Sub ReceiveText(pText As String)
        Dim records() As String = (mRecvBuf + pText).Split(vbCr(0), vbLf(0))
        mRecvBuf = records(records.Length - 1)
        For i As Integer = 0 To records.Length - 2
            ReceiveRecord(records(i))
        Next
    End Sub

    ''' <summary>
    ''' Passing: $ + 4 header + 6 TP + 8 decoder clock (ms) + 2 hits + 2 strength + 2 flags, in hex.
    ''' Status: # + 2 decoder + 2 noise level. Anything else is ignored.
    ''' </summary>
    Private Sub ReceiveRecord(pRecord As String)
        mLastRecv = Now
        If pRecord.StartsWith("$") And pRecord.Length >= 25 Then
            Passing(Convert.ToInt32(pRecord.Substring(5, 6), 16), Convert.ToInt64(pRecord.Substring(11, 8), 16),
                    Convert.ToInt32(pRecord.Substring(19, 2), 16), Convert.ToInt32(pRecord.Substring(21, 2), 16))
        ElseIf pRecord.StartsWith("#") And pRecord.Length >= 5 Then
            Noise(Convert.ToInt32(pRecord.Substring(3, 2), 16))
        End If
    End Sub

    '******************** Sessions **************************************************

    ''' <summary>
    ''' A passing with no running session, or more than lapMax seconds (decoder clock) after the
    ''' last one, starts a session with lap 0. Otherwise it is the next lap, NG under lapMin.
    ''' </summary>
    Private Sub Passing(pTP As Integer, pPassTime As Long, pHit As Integer, pStrength As Integer)
        Dim nowStr As String = Now.ToString("yyyy-MM-dd HH:mm:ss")
        Dim last As DataTable = Query(DBConnectionLap, "select d.session_id, d.lap, d.pass_time, d.session_time from session_d d join session_h h on d.session_id = h.session_id where h.tp_no = @tp and h.run_flg = 1 order by d.session_id desc, d.lap desc limit 1", "@tp", pTP)
        If last.Rows.Count > 0 AndAlso pPassTime - last.Rows(0)("pass_time") > My.Settings.lapMax * 1000 Then
            Execute(DBConnectionLap, "update session_h set run_flg = 0 where session_id = @id", "@id", last.Rows(0)("session_id"))
            last.Rows.Clear()
        End If

        Dim sessionId As Long
        If last.Rows.Count = 0 Then
            Execute(DBConnectionLap, "insert into session_h(tp_no, session_start_time, run_flg) values(@tp, @now, 1)", "@tp", pTP, "@now", nowStr)
            sessionId = DBConnectionLap.LastInsertRowId
            Execute(DBConnectionLap, "insert into session_d values(@id, 0, @pass, 0, 0, @hit, @strength, 0, @now)",
                    "@id", sessionId, "@pass", pPassTime, "@hit", pHit, "@strength", pStrength, "@now", nowStr)
        Else
            sessionId = last.Rows(0)("session_id")
            Dim lapTime As Long = pPassTime - last.Rows(0)("pass_time")
            Dim errorFlg As Integer = If(lapTime < My.Settings.lapMin * 1000, 1, 0)
            Execute(DBConnectionLap, "insert into session_d values(@id, @lap, @pass, @sessionTime, @lapTime, @hit, @strength, @error, @now)",
                    "@id", sessionId, "@lap", last.Rows(0)("lap") + 1, "@pass", pPassTime, "@sessionTime", last.Rows(0)("session_time") + lapTime,
                    "@lapTime", lapTime, "@hit", pHit, "@strength", pStrength, "@error", errorFlg, "@now", nowStr)
            ShowLap(pTP, lapTime, errorFlg)
        End If
        UpdateSessionSummary(DBConnectionLap, sessionId)
        DirtyFlg = True
    End Sub

    ''' <summary>
    ''' Queues the lap for the passing list, and an OK lap faster than the driver's best of the day
    ''' for the marquee. Runs before the session summary takes the lap in.
    ''' </summary>
    Private Sub ShowLap(pTP As Integer, pLapTime As Long, pErrorFlg As Integer)
        Dim tp As DataTable = Query(DBConnectionLap, "select class, driver_name from m_tp where tp_no = @tp", "@tp", pTP)
        Dim className As String = ""
        Dim driverName As String = pTP.ToString
        If tp.Rows.Count > 0 Then
            className = tp.Rows(0)("class").ToString
            If tp.Rows(0)("driver_name").ToString <> "" Then driverName = tp.Rows(0)("driver_name").ToString
        End If
        PassListQ.Enqueue(New PassingDataForDisplay(className, driverName, pLapTime / 1000))

        Dim dayBest As Object = Query(DBConnectionLap, "select min(best_lap) from session_h where tp_no = @tp and best_lap > 0 and session_start_time > date('now','localtime')", "@tp", pTP).Rows(0)(0)
        If pErrorFlg = 0 And (IsDBNull(dayBest) OrElse pLapTime < dayBest) Then
            MarqueeQ.Enqueue(New MarqueeData("Best Lap " + driverName + " " + (pLapTime / 1000).ToString("0.000"), Color.Yellow))
        End If
    End Sub

    ''' <summary>
    ''' Recomputes a session's summary from its laps: laps after lap 0, session time, the fastest OK
    ''' lap and its number (0 / 0 while there is none), ave_lap (NULL while no lap), and
    ''' cont_best_lap, the best mean of three consecutive laps as UpdateView3 computes Cont3 (slots
    ''' starting at 999.999 s, an NG lap carrying +999.999 s), in ms. Lap editing calls it too.
    ''' </summary>
    Public Shared Sub UpdateSessionSummary(pCon As SQLiteConnection, pSessionId As Long)
        Dim laps As Integer = 0
        Dim sessionTime As Long = 0
        Dim bestLap As Long = 0
        Dim bestLapAt As Integer = 0
        Dim l2, l3, l4 As Double
        Dim z As Double = 999.999
        l2 = 999.999
        l3 = 999.999
        l4 = 999.999
        For Each row As DataRow In Query(pCon, "select lap, session_time, lap_time, error_flg from session_d where session_id = @id and lap > 0 order by lap", "@id", pSessionId).Rows
            laps += 1
            sessionTime = row("session_time")
            l4 = l3
            l3 = l2
            If row("error_flg") = 0 Then
                l2 = CDbl(row("lap_time")) / 1000
                If bestLap = 0 Or row("lap_time") < bestLap Then
                    bestLap = row("lap_time")
                    bestLapAt = row("lap")
                End If
            Else
                l2 = CDbl(row("lap_time")) / 1000 + 999.999
            End If
            If z > (l2 + l3 + l4) / 3 Then
                z = (l2 + l3 + l4) / 3
            End If
        Next
        Dim aveLap As Object = DBNull.Value
        If laps > 0 Then
            aveLap = Math.Round(sessionTime / laps, MidpointRounding.AwayFromZero)
        End If
        Execute(pCon, "update session_h set laps = @laps, session_time = @sessionTime, best_lap = @bestLap, best_lap_at = @bestLapAt, cont_best_lap = @cont, ave_lap = @ave where session_id = @id",
                "@laps", laps, "@sessionTime", sessionTime, "@bestLap", bestLap, "@bestLapAt", bestLapAt,
                "@cont", Math.Round(z * 1000, MidpointRounding.AwayFromZero), "@ave", aveLap, "@id", pSessionId)
    End Sub

    ''' <summary>
    ''' Ends the running sessions with no passing for lapMax seconds (PC clock).
    ''' </summary>
    Private Sub ChkTimeOut()
        If Execute(DBConnectionLap, "update session_h set run_flg = 0 where run_flg = 1 and (select max(rec_time) from session_d where session_d.session_id = session_h.session_id) < @limit",
                   "@limit", Now.AddSeconds(-My.Settings.lapMax).ToString("yyyy-MM-dd HH:mm:ss")) > 0 Then
            DirtyFlg = True
        End If
    End Sub

    ''' <summary>
    ''' Ends every running session at once.
    ''' </summary>
    Public Sub ChkTimeOutForce()
        Execute(DBConnectionLap, "update session_h set run_flg = 0 where run_flg = 1")
        DirtyFlg = True
    End Sub

    '******************** Noise **************************************************

    ''' <summary>
    ''' Shows the latest level; a new minute stores the last minute's levels as one noise_data row.
    ''' </summary>
    Private Sub Noise(pLevel As Integer)
        NoiseStatStr = "Noise " + pLevel.ToString
        Dim minute As String = Now.ToString("yyyy-MM-dd HH:mm:00")
        If minute <> mNoiseMinute And mNoiseLevels.Count > 0 Then
            Execute(DBConnectionNoise, "insert into noise_data(log_time, max, min, ave, cnt) values(@time, @max, @min, @ave, @cnt)",
                    "@time", mNoiseMinute, "@max", mNoiseLevels.Max, "@min", mNoiseLevels.Min, "@ave", mNoiseLevels.Average, "@cnt", mNoiseLevels.Count)
            mNoiseLevels.Clear()
        End If
        mNoiseMinute = minute
        mNoiseLevels.Add(pLevel)
    End Sub

    '******************** Practice **************************************************

    ''' <summary>
    ''' Starts practice timing. Nothing in this program starts the Endurance or LAP modes.
    ''' </summary>
    Public Sub RaceStart(pRaceInfo As Object)
        RaceMode = RaceModeType.Practice
        RaceStatus = RaceStatusType.rsStart
        StartTime = Now
    End Sub

    '******************** Lap Mail **************************************************

    ''' <summary>
    ''' Sends the session as plain text to My.Settings.mailAddress by SMTP (App.config mailSettings).
    ''' True only when the server accepted it.
    ''' </summary>
    Public Function LapMailNow(pSessionId As Object) As Boolean
        Try
            Dim h As DataRow = Query(DBConnectionLap, "select h.tp_no, m.driver_name, m.class, h.session_start_time, h.laps, h.best_lap, h.ave_lap, h.cont_best_lap from session_h h left join m_tp m on h.tp_no = m.tp_no where h.session_id = @id", "@id", pSessionId).Rows(0)
            Dim body As New Text.StringBuilder
            body.AppendLine("Track: " + My.Settings.trackName)
            body.AppendLine("TP: " + h("tp_no").ToString + "  Driver: " + h("driver_name").ToString + "  Class: " + h("class").ToString)
            body.AppendLine("Start: " + h("session_start_time").ToString + "  Laps: " + h("laps").ToString)
            body.AppendLine("Best: " + Seconds(h("best_lap")) + "  Average: " + Seconds(h("ave_lap")) + "  Cont3: " + Seconds(h("cont_best_lap")))
            For Each row As DataRow In Query(DBConnectionLap, "select lap, lap_time, error_flg from session_d where session_id = @id and lap > 0 order by lap", "@id", pSessionId).Rows
                body.AppendLine(row("lap").ToString.PadLeft(4) + "  " + Seconds(row("lap_time")) + If(row("error_flg") = 0, "", "  NG"))
            Next
            Using client As New SmtpClient(), mail As New MailMessage()
                mail.To.Add(My.Settings.mailAddress)
                mail.Subject = "LAP " + My.Settings.trackName + " " + h("session_start_time").ToString
                mail.Body = body.ToString
                client.Send(mail)
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Shared Function Seconds(pMs As Object) As String
        If IsDBNull(pMs) Then Return "-"
        Return (CDbl(pMs) / 1000).ToString("0.000")
    End Function

End Class
