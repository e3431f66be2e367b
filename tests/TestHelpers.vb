Imports System.Data.SQLite
Imports System.Reflection
Imports System.Runtime.ExceptionServices
Imports System.Threading
Imports Practice2

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Every test body runs on one UI thread (My.Forms default instances are per thread). The base
''' class gives each test a fresh FormMain past the licence check, as FormMain_Load leaves it, with
''' empty tables and default settings, and answers the modal dialogs that a handler opens.
''' </summary>
Public MustInherit Class TestBase
    Implements IDisposable

    Shared mWorkDir As String
    Shared mOpened As Boolean
    Public Shared Services As ServiceStandIn.Services
    Public Shared MailDir As String

    Protected Form As FormMain
    ''' <summary>The texts of the message boxes shown, in order.</summary>
    Protected Boxes As New List(Of String)
    Dim mAnswers As New Queue(Of Action(Of Form))
    Dim mAnswered As New List(Of Form)
    Dim WithEvents mAnswerTimer As System.Windows.Forms.Timer

    Shared Sub New()
        mWorkDir = Path.Combine(Path.GetTempPath(), "practice2-tests-" + Process.GetCurrentProcess.Id.ToString)
        MailDir = Path.Combine(mWorkDir, "mails")
        Directory.CreateDirectory(mWorkDir)
        Directory.SetCurrentDirectory(mWorkDir)
        File.WriteAllLines("messages.txt", {"Welcome", "Ad one", "Ad two"})
        Services = ServiceStandIn.Services.Start(18080, 18025, Path.Combine(mWorkDir, "messages.txt"), MailDir)
    End Sub

    ''' <summary>Runs pAction with the service stand-in stopped (unreachable services).</summary>
    Public Shared Sub WithServicesStopped(pAction As Action)
        Services.Stop()
        Try
            pAction()
        Finally
            Services = ServiceStandIn.Services.Start(18080, 18025, Path.Combine(mWorkDir, "messages.txt"), MailDir)
        End Try
    End Sub

    Public Shared Sub OnUi(pAction As Action)
        UiThread.Run(pAction)
    End Sub

    Public Shared ReadOnly Property Decoder As CDecoder
        Get
            Return GetType(FormMain).GetField("mDecoder", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        End Get
    End Property

    Friend Shared ReadOnly Property Settings As Practice2.My.MySettings
        Get
            Return Practice2.My.MySettings.Default
        End Get
    End Property

    Friend Shared ReadOnly Property Forms As Practice2.My.MyProject.MyForms
        Get
            Return Practice2.My.MyProject.Forms
        End Get
    End Property

    Sub New()
        OnUi(AddressOf SetUp)
    End Sub

    Private Sub SetUp()
        If Not mOpened Then Decoder.DBOpen()
        mOpened = True
        Settings.Reset()
        Settings.firstBoot = False
        Sql("delete from session_d; delete from session_h; delete from m_tp; delete from license; delete from last_use; delete from pg_log")
        CDecoder.Execute(Decoder.DBConnectionNoise, "delete from noise_data")
        Decoder.PassListQ.Clear()
        Decoder.MarqueeQ.Clear()
        Forms.FormMain = Nothing
        Form = Forms.FormMain
        ' What FormMain_Load does once the licence checks pass.
        Detach(Form, "Load", "FormMain_Load")
        Detach(Form, "FormClosing", "FormMain_FormClosing")
        Form.Show()
        Decoder.RaceStart(Nothing)
        [Call]("InitItems")
        Decoder.DirtyFlg = True
        mAnswerTimer = New System.Windows.Forms.Timer With {.Interval = 50}
        mAnswerTimer.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        OnUi(Sub()
                 mAnswerTimer.Stop()
                 Forms.FormMain = Nothing
             End Sub)
    End Sub

    Private Shared Sub Detach(pTarget As Object, pEvent As String, pHandler As String)
        Dim ev As EventInfo = pTarget.GetType().GetEvent(pEvent)
        ev.RemoveEventHandler(pTarget, [Delegate].CreateDelegate(ev.EventHandlerType, pTarget, pHandler))
    End Sub

    ''' <summary>Calls a private member of FormMain (a handler takes Nothing, EventArgs.Empty).</summary>
    Protected Function [Call](pName As String, ParamArray pArgs() As Object) As Object
        Return CallOn(Form, pName, pArgs)
    End Function

    Protected Shared Function CallOn(pTarget As Object, pName As String, ParamArray pArgs() As Object) As Object
        Dim m As MethodInfo = pTarget.GetType().GetMethod(pName, BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic)
        If pArgs.Length = 0 And m.GetParameters().Length = 2 Then pArgs = {Nothing, EventArgs.Empty}
        Return m.Invoke(pTarget, pArgs)
    End Function

    Protected Shared Function FieldOf(pTarget As Object, pName As String) As Object
        Return pTarget.GetType().GetField(pName, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(pTarget)
    End Function

    '******** data ********

    Public Shared Function Sql(pSql As String, ParamArray pParams() As Object) As Integer
        Return CDecoder.Execute(FormMain.con, pSql, pParams.SelectMany(Function(v, i) {"@p" + i.ToString, v}).ToArray)
    End Function

    Public Shared Function Table(pSql As String, Optional pCon As SQLiteConnection = Nothing) As DataTable
        Return CDecoder.Query(If(pCon, FormMain.con), pSql)
    End Function

    Public Shared Function Scalar(pSql As String) As Object
        Return Table(pSql).Rows(0)(0)
    End Function

    ''' <summary>Feeds a passing record to the routine the port reader calls.</summary>
    Public Shared Sub Pass(pTP As Integer, pMs As Long, Optional pHit As Integer = 32, Optional pStrength As Integer = 128)
        Decoder.ReceiveText("$6900" + pTP.ToString("X6") + pMs.ToString("X8") + pHit.ToString("X2") + pStrength.ToString("X2") + "00" + vbCr)
    End Sub

    ''' <summary>Feeds passings of one transponder from decoder time pStart with these lap times (s).</summary>
    Public Shared Sub Laps(pTP As Integer, pStart As Long, ParamArray pLapTimes() As Double)
        Dim t As Long = pStart
        Pass(pTP, t)
        For Each lap As Double In pLapTimes
            t += CLng(lap * 1000)
            Pass(pTP, t)
        Next
    End Sub

    '******** dialogs ********

    ''' <summary>
    ''' Queues answers for the next modal dialogs, in order. A modal dialog with no answer queued is
    ''' cancelled, so a test never hangs.
    ''' </summary>
    Protected Sub Answer(ParamArray pAnswers() As Action(Of Form))
        For Each a In pAnswers
            mAnswers.Enqueue(a)
        Next
    End Sub

    Private Sub mAnswerTimer_Tick(sender As Object, e As EventArgs) Handles mAnswerTimer.Tick
        ' A dialog answered stays answered while it shows; an answer may open a nested dialog.
        mAnswered.RemoveAll(Function(f) Not f.Visible)
        Dim top As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f.Visible And f.Modal And Not mAnswered.Contains(f))
        If top Is Nothing Then Return
        mAnswered.Add(top)
        If top.GetType().Name = "MessageBoxForm" Then
            Boxes.Add(top.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(top))
        End If
        If mAnswers.Count > 0 Then
            ' Run after this tick returns: Mono does not fire a busy timer again, and an answer may
            ' open a nested dialog that the next tick answers.
            Dim answer As Action(Of Form) = mAnswers.Dequeue()
            top.BeginInvoke(New Action(Sub() answer(top)))
        Else
            top.DialogResult = DialogResult.Cancel
        End If
    End Sub

    Protected Shared Function Reply(pResult As DialogResult) As Action(Of Form)
        Return Sub(f) f.DialogResult = pResult
    End Function

    Protected Shared Function Password(pText As String) As Action(Of Form)
        Return Sub(f)
                   Dim d As DialogConfigPasswd = f
                   d.TextBoxPassword.Text = pText
                   d.OK_Button.PerformClick()
               End Sub
    End Function

    Protected Shared Function Res() As Type
        Return GetType(Practice2.My.Resources.Resources)
    End Function

End Class

''' <summary>
''' The one UI thread, apart from TestBase so that its start does not wait on TestBase's.
''' </summary>
Public Class UiThread

    Shared mQueue As New Concurrent.BlockingCollection(Of Action)

    Shared Sub New()
        Dim ui As New Thread(Sub()
                                 For Each a As Action In mQueue.GetConsumingEnumerable()
                                     a()
                                 Next
                             End Sub)
        ui.IsBackground = True
        ui.SetApartmentState(ApartmentState.STA)
        ui.Start()
    End Sub

    ''' <summary>Runs pAction on the UI thread and rethrows what it throws.</summary>
    Public Shared Sub Run(pAction As Action)
        Dim failure As ExceptionDispatchInfo = Nothing
        Dim done As New ManualResetEventSlim
        mQueue.Add(Sub()
                       Try
                           pAction()
                       Catch ex As Exception
                           failure = ExceptionDispatchInfo.Capture(ex)
                       Finally
                           done.Set()
                       End Try
                   End Sub)
        If Not done.Wait(120000) Then Throw New TimeoutException("UI thread did not finish")
        If failure IsNot Nothing Then failure.Throw()
    End Sub

End Class
