' Checks FormMain's start-up and shutdown paths on the fresh form that TestBase builds. Covered
' are the licence checks on empty licence tables, the driver list after the first view tick, the
' password-guarded export, the first save of default settings, and shutdown. The FormClosing
' handler is called directly with its own event arguments so the test can read the Cancel flag it
' sets.
Imports Practice2

Public Class StartTests
    Inherits TestBase

    <Fact>
    Sub LicenceChecksRefuseAFreshPC()
        OnUi(Sub()
                 Dim license As CLicense = FieldOf(Form, "mLicense")
                 ' SetUp empties the license and last_use tables, so only the PC date check
                 ' passes.
                 Assert.True(license.ChkPCDate)
                 Assert.False(license.ChkExpireDate)
                 Assert.False(license.ChkSID)
                 Assert.Equal(Practice2.My.Resources.LicenseString1, license.LicenseText)
             End Sub)
    End Sub

    <Fact>
    Sub StepsAfterTheCheckShowTheDriverList()
        OnUi(Sub()
                 ' Starts at a non-zero decoder time of 25514325 ms. The list still shows one
                 ' driver with a best lap of 14.8, and the tick clears the DirtyFlg that SetUp
                 ' set.
                 Laps(1118533, 25514325, 15.2, 14.8)
                 [Call]("TimerUpdateView1_Tick")
                 Assert.Equal(CDecoder.RaceModeType.Practice, Decoder.RaceMode)
                 Assert.Equal(1, Form.DataGridView1.Rows.Count)
                 Assert.Equal(14.8, Form.DataGridView1.Rows(0).Cells("BestLap").Value)
                 Assert.Equal("1", Form.LabelDriverCount.Text)
                 Assert.False(Decoder.DirtyFlg)
             End Sub)
    End Sub

    <Fact>
    Sub ExportWritesTheDriverListAfterThePassword()
        OnUi(Sub()
                 Laps(1118533, 0, 15.2, 14.8)
                 Sql("insert into m_tp(tp_no, class, driver_name, team) values(1118533, 'GT', 'Ann', 'Red')")
                 [Call]("TimerUpdateView1_Tick")
                 Dim desktop As String = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
                 Directory.CreateDirectory(desktop)
                 ' The export file name comes from the class selection, passed through
                 ' ValidFileName. The file is deleted first, so its existence afterwards proves
                 ' this export wrote it.
                 Dim file As String = Path.Combine(desktop, FormMain.ValidFileName("list_< ALL >.txt"))
                 IO.File.Delete(file)

                 Answer(Password("wrong"), Reply(DialogResult.OK))
                 [Call]("LabelDriverCount_Click")
                 Assert.False(IO.File.Exists(file))
                 Assert.Equal(Practice2.My.Resources.MainString1, Boxes(0))

                 Answer(Password("0000"), Reply(DialogResult.OK))
                 [Call]("LabelDriverCount_Click")
                 ' One tab-separated line: number, name, an empty field, team, two lap figures in
                 ' n3 format, and class.
                 Assert.Equal("1118533" + vbTab + "Ann" + vbTab + vbTab + "Red" + vbTab + 14.8.ToString("n3") + vbTab + 343.333.ToString("n3") + vbTab + "GT" + vbCrLf, IO.File.ReadAllText(file))
                 ' Boxes(0) is the wrong-password box, so the finish box comes second.
                 Assert.Equal("Export Finish", Boxes(1))
             End Sub)
    End Sub

    <Fact>
    Sub FirstBootSaveKeepsTheDefaultSettings()
        OnUi(Sub()
                 ' The user.config of this user: Mono's settings provider keeps its own path.
                 Dim mono As Type = Type.GetType("System.Configuration.CustomizableFileSettingsProvider, System")
                 ' Deleting the user.config leaves Reload and Upgrade nothing to load, as on a
                 ' first boot. Saving and reloading must then give back the default values.
                 File.Delete(If(mono Is Nothing, Configuration.ConfigurationManager.OpenExeConfiguration(Configuration.ConfigurationUserLevel.PerUserRoamingAndLocal).FilePath,
                                mono.GetProperty("UserLocalFullPath", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing)))
                 Settings.Reload()
                 Settings.Upgrade()
                 Settings.firstBoot = False
                 Settings.Save()
                 Settings.Reload()
                 Assert.Equal("0000", Settings.configPasswd)
                 Assert.Equal(Settings.Properties("mailAddress").DefaultValue, Settings.mailAddress)
                 Assert.Equal(Settings.Properties("trackName").DefaultValue, Settings.trackName)
             End Sub)
    End Sub

    <Fact>
    Sub ShutdownSavesClosesPortEndsSessionsAndClosesDBs()
        OnUi(Sub()
                 Laps(1118533, 0, 15.2)
                 ' The unchecked Today box must be saved as showNewDataOnly = False, which is read
                 ' back after Settings.Reload.
                 Form.CheckBoxToday.Checked = False
                 Answer(Reply(DialogResult.Yes))
                 Dim e As New FormClosingEventArgs(CloseReason.UserClosing, False)
                 [Call]("FormMain_FormClosing", Nothing, e)
                 Assert.False(e.Cancel)
                 Assert.Equal(Practice2.My.Resources.MainString2, Boxes(0))
                 Assert.Equal(ConnectionState.Closed, Decoder.DBConnectionLap.State)
                 Assert.Equal(ConnectionState.Closed, Decoder.DBConnectionNoise.State)
                 ' The handler closed both databases, so they are reopened to inspect what
                 ' shutdown wrote: no running session, one last_use row and a posted END log
                 ' entry.
                 Decoder.DBOpen()
                 Settings.Reload()
                 Assert.False(Settings.showNewDataOnly)
                 Assert.Equal(0L, Scalar("select sum(run_flg) from session_h"))
                 Assert.Equal(1L, Scalar("select count(*) from last_use"))
                 Assert.Equal(1L, Scalar("select count(*) from pg_log where message = 'END' and posted = 1"))
             End Sub)
    End Sub

    <Fact>
    Sub ShutdownRefusedByPasswordOrNo()
        OnUi(Sub()
                 Settings.shutdownPasswd = True
                 ' First close: wrong password, then OK on the error box. Second close: right
                 ' password, then No at the confirmation. Both closes leave e.Cancel set and the
                 ' lap database open.
                 Answer(Password("wrong"), Reply(DialogResult.OK), Password("0000"), Reply(DialogResult.No))
                 For Each expected As String In {Practice2.My.Resources.MainString1, Practice2.My.Resources.MainString2}
                     Dim e As New FormClosingEventArgs(CloseReason.UserClosing, False)
                     [Call]("FormMain_FormClosing", Nothing, e)
                     Assert.True(e.Cancel)
                     Assert.Equal(expected, Boxes.Last)
                 Next
                 Assert.Equal(1L, Scalar("select count(*) from pg_log where message = 'Shutdown Password'"))
                 Assert.Equal(ConnectionState.Open, Decoder.DBConnectionLap.State)
             End Sub)
    End Sub

End Class
