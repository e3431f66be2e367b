' Exercises the form's network-backed helpers: licence registration, the last-use clock check,
' status posting, advertising messages and lap mail. Each is run once with services reachable and
' once inside WithServicesStopped. Message boxes collect in Boxes, and Log reads pg_log back, with
' its last field showing whether each entry was posted.
Imports Practice2
Imports R = Practice2.My.Resources.Resources

Public Class ServiceTests
    Inherits TestBase

    ''' <summary>
    ''' Each pg_log row is returned as status, message and posted flag joined by spaces, in
    ''' insertion order.
    ''' </summary>
    Private Shared Function Log() As String()
        Return Table("select status || ' ' || message || ' ' || posted from pg_log order by rowid").Rows.Cast(Of DataRow).Select(Function(x) x(0).ToString).ToArray
    End Function

    <Fact>
    Sub LicenceRegistrationTellsTheRefusal()
        OnUi(Sub()
                 Dim regist = Sub(code As String)
                                  Forms.DialogAbout.TextBoxPassCode.Text = code
                                  CallOn(Forms.DialogAbout, "ButtonRegist_Click")
                              End Sub
                 ' A blank code shows AboutString4 and logs nothing. A refused code shows
                 ' AboutString1 and logs a row with posted 1, and with services stopped the box is
                 ' AboutString3 and the row stays unposted.
                 regist(" ")
                 regist("abc")
                 WithServicesStopped(Sub() regist("abc"))
                 Assert.Equal({R.AboutString4, R.AboutString1, R.AboutString3}, Boxes)
                 Assert.Equal({"Error License Regist Pass Code False abc 1", "Error License Regist Network not Connected abc 0"}, Log())
                 ' No attempt registered a licence, so the expiry check still fails.
                 Assert.False(CType(FieldOf(Form, "mLicense"), CLicense).ChkExpireDate)
             End Sub)
    End Sub

    <Fact>
    Sub PCDateCheckFollowsTheLastUse()
        OnUi(Sub()
                 Dim license As CLicense = FieldOf(Form, "mLicense")
                 ' A last use dated tomorrow puts the PC clock behind it, so the check fails until
                 ' SetLastUse makes the current time the latest use.
                 Sql("insert into last_use(use_time) values(@p0)", Now.AddDays(1).ToString("yyyy-MM-dd HH:mm:ss"))
                 Assert.False(license.ChkPCDate)
                 license.SetLastUse()
                 Assert.True(license.ChkPCDate)
                 Assert.InRange(Date.Parse(Scalar("select max(use_time) from last_use")), Now.AddSeconds(-5), Now)
             End Sub)
    End Sub

    <Fact>
    Sub StatusPostSetsTheNetColour()
        OnUi(Sub()
                 ' A successful post turns the status box green and logs PG RUN with posted 1. A
                 ' failed post turns it red, and the exception log is stored with posted 0.
                 [Call]("TimerPostStatus_Tick")
                 Assert.Equal(Color.Green, Form.TextBoxNetStatus.BackColor)
                 WithServicesStopped(Sub()
                                         [Call]("TimerPostStatus_Tick")
                                         CType(FieldOf(Form, "mLogger"), CLogger).PostExceptionLog("X", "boom")
                                     End Sub)
                 Assert.Equal(Color.Red, Form.TextBoxNetStatus.BackColor)
                 Assert.Equal({"PG RUN 1", "PG RUN 0", "X boom 0"}, Log())
             End Sub)
    End Sub

    <Fact>
    Sub StartupMessageThenAdsUntilNoneLeft()
        OnUi(Sub()
                 Dim msgs As CAddMsg = FieldOf(Form, "mAddMsg")
                 Assert.Equal("Welcome", msgs.GetStartupMessage())
                 Form.TimerADMessage.Start()
                 ' Each tick shows the next ad and keeps the timer running; a tick with no ad left
                 ' stops the timer and leaves the last ad showing.
                 For Each ad In {"Ad one", "Ad two"}
                     [Call]("TimerADMessage_Tick")
                     Assert.Equal(ad, Form.TextBoxMarquee.Text)
                     Assert.True(Form.TimerADMessage.Enabled)
                 Next
                 [Call]("TimerADMessage_Tick")
                 Assert.False(Form.TimerADMessage.Enabled)
                 Assert.Equal("Ad two", Form.TextBoxMarquee.Text)
                 WithServicesStopped(Sub() Assert.Equal("", msgs.GetStartupMessage()))
             End Sub)
    End Sub

    <Fact>
    Sub LapMailSendsTheSelectedSession()
        OnUi(Sub()
                 Directory.CreateDirectory(MailDir)
                 ' MailDir is emptied so that the single file read below is the one mail that was
                 ' sent.
                 For Each f In Directory.GetFiles(MailDir)
                     File.Delete(f)
                 Next
                 ' The 3.1 s lap is stored as NG, so the mail marks it NG, while Laps counts all
                 ' three laps.
                 Laps(1118533, 0, 15.2, 3.1, 14.8)
                 Decoder.ChkTimeOutForce()
                 [Call]("TimerUpdateView1_Tick")
                 Form.DataGridView1.Rows(0).Selected = True
                 [Call]("DataGridView1_CellMouseClick", Nothing, Nothing)
                 Answer(Reply(DialogResult.OK))
                 [Call]("ToolStripMenuMailSend_Click")
                 WithServicesStopped(Sub() [Call]("ToolStripMenuMailSend_Click"))
                 Settings.lapMail = False
                 [Call]("ToolStripMenuMailSend_Click")
                 ' Only the first send writes a file. With services stopped the box joins
                 ' MainString14 and MainString15 with a CR, and with lapMail off it shows
                 ' MainString16.
                 Assert.Equal({R.MainString13, R.MainString14 + vbCr + R.MainString15, R.MainString16}, Boxes)
                 Dim mail As String = File.ReadAllText(Directory.GetFiles(MailDir).Single())
                 Assert.Contains("Track: " + Settings.trackName, mail)
                 Assert.Contains("Laps: 3", mail)
                 Assert.Contains("   2  " + 3.1.ToString("0.000") + "  NG", mail)
             End Sub)
    End Sub

End Class
