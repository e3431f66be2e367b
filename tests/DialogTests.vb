' Drives the main form's configuration, transponder and lap-edit dialogs on the UI thread. The
' replies to password prompts and dialogs are queued beforehand with Answer and are used up in the
' order the dialogs open, so the order of the Answer arguments must match the order in which the
' clicks open the dialogs. Message boxes collect in Boxes, and Logged counts pg_log rows to check
' what each path records. Grid state is read only after a TimerUpdateView1_Tick call has refreshed
' the view.
Imports Practice2

Public Class DialogTests
    Inherits TestBase

    ''' <summary>
    ''' Counts pg_log rows with exactly this status and message; both values are spliced into the
    ''' SQL text, so they must contain no single quote.
    ''' </summary>
    Private Function Logged(pStatus As String, pMessage As String) As Long
        Return Scalar("select count(*) from pg_log where status = '" + pStatus + "' and message = '" + pMessage + "'")
    End Function

    <Fact>
    Sub ConfigAsksThePasswordAndOKAppliesTheSettings()
        OnUi(Sub()
                 Decoder.ComPortName = FormConfig.GetComportName()
                 ' Transponder 1 gets lap 0 plus two laps, so the view has a row once the tick
                 ' below refreshes it.
                 Laps(1, 0, 15.0, 16.0)
                 Form.WindowState = FormWindowState.Normal
                 Form.Size = New Size(1600, 900)
                 ' At 1600 by 900 the main grid is wider than 650 px and, with the default
                 ' AddInfo, shows the Cont3 column.
                 [Call]("TimerUpdateView1_Tick")
                 Assert.True(Form.DataGridView1.Width > 650)
                 Assert.True(Form.DataGridView1.Columns("Cont3").Visible)
                 ' A wrong password shows MainString1 and logs one Config Password error, and the
                 ' config form never opens, so no CONFIG CLOSE is logged.
                 Answer(Password("wrong"), Reply(DialogResult.OK))
                 [Call]("ButtonConfig_Click")
                 Assert.Equal(Practice2.My.Resources.MainString1, Boxes.Single())
                 Assert.Equal(1, Logged("Error", "Config Password"))
                 Assert.Equal(0, Logged("PG", "CONFIG CLOSE"))

                 Dim shown As Integer = -1
                 ' Builds a FormConfig handler that records the AddInfo index the form opened
                 ' with, switches it to 1, and then closes the form with OK or Cancel as pOK
                 ' chooses.
                 Dim config As Func(Of Boolean, Action(Of Form)) = Function(pOK) Sub(f)
                                                                                 Dim c As FormConfig = f
                                                                                 shown = c.ComboBoxAddInfo.SelectedIndex
                                                                                 c.ComboBoxAddInfo.SelectedIndex = 1
                                                                                 Call If(pOK, c.ButtonOK, c.ButtonCancel).PerformClick()
                                                                             End Sub
                 ' These are two config openings, each with its own password reply; the first
                 ' closes with Cancel and the second with OK.
                 Answer(Password("0000"), config(False), Password("0000"), config(True))
                 [Call]("ButtonConfig_Click")
                 Assert.Equal(0, Settings.AddInfo)
                 [Call]("ButtonConfig_Click")
                 ' The second opening still showed index 0, so the cancelled change was never
                 ' kept; OK then stores 1.
                 Assert.Equal(0, shown)
                 Assert.Equal(1, Settings.AddInfo)
                 ' Cancel and OK both log CONFIG CLOSE, which gives two rows.
                 Assert.Equal(2, Logged("PG", "CONFIG CLOSE"))
                 ' With AddInfo set to 1, the extra grid column changes from Cont3 to AveLap.
                 [Call]("TimerUpdateView1_Tick")
                 Assert.True(Form.DataGridView1.Columns("AveLap").Visible)
                 Assert.False(Form.DataGridView1.Columns("Cont3").Visible)
                 Settings.Reset() ' ButtonOK saved the settings to the shared user.config
             End Sub)
    End Sub

    <Fact>
    Sub GetComportNameIndexesTheSortedPortNames()
        OnUi(Sub()
                 Dim names() As String = IO.Ports.SerialPort.GetPortNames()
                 Array.Sort(names)
                 ' An index equal to the port count is one past the end and yields an empty name.
                 ' The last index yields the last name in sorted order, which is checked only when
                 ' the machine has ports.
                 Settings.comPortID = names.Length
                 Assert.Equal("", FormConfig.GetComportName())
                 If names.Length > 0 Then
                     Settings.comPortID = names.Length - 1
                     Assert.Equal(names.Last(), FormConfig.GetComportName())
                 End If
             End Sub)
    End Sub

    <Fact>
    Sub DeleteAllDataFromConfigBacksUpAndKeepsNames()
        OnUi(Sub()
                 Decoder.ComPortName = FormConfig.GetComportName()
                 ' Lap 0 and one lap make the two session_d rows counted below.
                 Laps(1, 0, 15.0)
                 Sql("insert into m_tp(tp_no, driver_name) values(1, 'Ann')")
                 ' Earlier backups are removed first, so the Single checks below see only the
                 ' copies this test makes.
                 For Each f As String In Directory.GetFiles(".", "*Data_*.db")
                     File.Delete(f)
                 Next
                 ' Delete All is pressed inside the config form, and the Reply queued after this
                 ' handler answers its confirmation; Cancel then closes the form.
                 Dim deleteAll As Action(Of Form) = Sub(f)
                                                        CType(f, FormConfig).ButtonDeleteAll.PerformClick()
                                                        CType(f, FormConfig).ButtonCancel.PerformClick()
                                                    End Sub
                 Answer(Password("0000"), deleteAll, Reply(DialogResult.No))
                 [Call]("ButtonConfig_Click")
                 ' Answering No shows ConfigString1 and leaves both the laps and the backup files
                 ' untouched.
                 Assert.Equal(Practice2.My.Resources.ConfigString1, Boxes.Single())
                 Assert.Equal(2L, Scalar("select count(*) from session_d"))
                 Assert.Empty(Directory.GetFiles(".", "LapData_*.db"))

                 Answer(Password("0000"), deleteAll, Reply(DialogResult.Yes))
                 [Call]("ButtonConfig_Click")
                 ' Yes clears sessions and laps but keeps the transponder names. It also leaves
                 ' one time-stamped LapData_ copy and one NoiseData_ copy, and logs Delete All
                 ' Data.
                 Assert.Equal(0L, Scalar("select count(*) from session_d") + Scalar("select count(*) from session_h"))
                 Assert.Equal(1L, Scalar("select count(*) from m_tp"))
                 Assert.Single(Directory.GetFiles(".", "LapData_*.db"))
                 Assert.Single(Directory.GetFiles(".", "NoiseData_*.db"))
                 Assert.Equal(1, Logged("PG", "Delete All Data"))
             End Sub)
    End Sub

    <Fact>
    Sub RegisterNameNamesTheSelectedDriver()
        OnUi(Sub()
                 ' The row for this transponder is selected before the menu command runs, and the
                 ' command takes the transponder number from that row.
                 Laps(1118533, 0, 15.0)
                 [Call]("TimerUpdateView1_Tick")
                 Form.DataGridView1.Rows(0).Selected = True
                 ' With registNamePasswd on, a wrong password shows MainString1, logs a
                 ' ShowTPMaster Password error and adds no m_tp row.
                 Settings.registNamePasswd = True
                 Answer(Password("wrong"), Reply(DialogResult.OK))
                 [Call]("RegisterNameToolStripMenuItem_Click")
                 Assert.Equal(Practice2.My.Resources.MainString1, Boxes.Single())
                 Assert.Equal(1, Logged("Error", "ShowTPMaster Password"))
                 Assert.Equal(0L, Scalar("select count(*) from m_tp"))

                 ' Opened from the main grid, FormTP shows the selected row's transponder number
                 ' with its Hide box disabled; opened from the config list in the next test, Hide
                 ' is enabled.
                 Dim tpNum As String = "", hideEnabled As Boolean = True
                 Answer(Password("0000"), Sub(f)
                                              Dim tp As FormTP = f
                                              tpNum = tp.TextBoxTPNum.Text
                                              hideEnabled = tp.CheckBoxHide.Enabled
                                              tp.TextBoxClass.Text = "GT"
                                              tp.TextBoxDriverName.Text = "Ann"
                                              tp.TextBoxTeam.Text = "Red"
                                              tp.ButtonSave.PerformClick()
                                          End Sub)
                 [Call]("RegisterNameToolStripMenuItem_Click")
                 Assert.Equal("1118533", tpNum)
                 Assert.False(hideEnabled)
                 ' After a refresh, the saved class, driver name and team appear in the
                 ' transponder's row.
                 [Call]("TimerUpdateView1_Tick")
                 With Form.DataGridView1.Rows(0)
                     Assert.Equal({"GT", "Ann", "Red"}, {.Cells("Class").Value, .Cells("Driver").Value, .Cells("Team").Value})
                 End With
             End Sub)
    End Sub

    <Fact>
    Sub ConfigTransponderListHidesADriverInSecretMode()
        OnUi(Sub()
                 Decoder.ComPortName = FormConfig.GetComportName()
                 Laps(1118533, 0, 15.0)
                 Sql("insert into m_tp(tp_no, driver_name) values(1118533, 'Ann')")
                 [Call]("TimerUpdateView1_Tick")
                 Assert.Equal(1, Form.DataGridView1.Rows.Count)
                 ' listed is read after FormTP has saved, so it holds the data_hide value just
                 ' written, 1.
                 Dim hideEnabled As Boolean, listed As Object = Nothing
                 Answer(Password("0000"), Sub(f)
                                              Dim c As FormConfig = f
                                              ' The double-click opens FormTP modally, and the
                                              ' second handler below answers it before this call
                                              ' returns.
                                              CallOn(c, "DataGridViewTP_CellDoubleClick", Nothing, New DataGridViewCellEventArgs(0, 0))
                                              listed = c.DataGridViewTP.Rows(0).Cells("Hide").Value
                                              ' Secret mode confirmed with OK drops drivers
                                              ' flagged as hidden from the main grid, which leaves
                                              ' 0 rows.
                                              c.CheckBoxSecretMode.Checked = True
                                              c.ButtonOK.PerformClick()
                                          End Sub,
                        Sub(f)
                            Dim tp As FormTP = f
                            hideEnabled = tp.CheckBoxHide.Enabled
                            tp.CheckBoxHide.Checked = True
                            tp.ButtonSave.PerformClick()
                        End Sub)
                 [Call]("ButtonConfig_Click")
                 Assert.True(hideEnabled)
                 Assert.Equal(1L, listed)
                 Assert.Equal(1L, Scalar("select data_hide from m_tp"))
                 [Call]("TimerUpdateView1_Tick")
                 Assert.Equal(0, Form.DataGridView1.Rows.Count)
                 Settings.Reset()
             End Sub)
    End Sub

    <Fact>
    Sub EditLapMarksALapNGAndRecomputesTheSession()
        OnUi(Sub()
                 ' After lap 0 come laps 1 to 4 of 15, 18, 16 and 15.5 s; rows 0 to 4 of
                 ' DataGridView3 are laps 0 to 4.
                 Laps(1118533, 0, 15.0, 18.0, 16.0, 15.5)
                 [Call]("TimerUpdateView1_Tick")
                 Form.DataGridView1.Rows(0).Selected = True
                 Dim drill = Sub(pRow As Integer)
                                 [Call]("DataGridView1_CellMouseClick", Nothing, Nothing)
                                 Form.DataGridView3.Rows(pRow).Selected = True
                                 [Call]("ToolStripMenuItemEdit_Click")
                             End Sub
                 ' Editing lap 2 while the session still runs shows MainString11; after the forced
                 ' timeout, trying lap 0 shows MainString12.
                 drill(2)
                 Decoder.ChkTimeOutForce()
                 drill(0)
                 Assert.Equal({Practice2.My.Resources.MainString11, Practice2.My.Resources.MainString12}, Boxes)

                 Dim wasOK As Boolean
                 ' Lap 2 opens marked OK, and marking it NG and saving recomputes the session
                 ' summary.
                 Answer(Sub(f)
                            Dim l As FormLap = f
                            wasOK = l.RadioButtonOK.Checked
                            l.RadioButtonNG.Checked = True
                            l.ButtonSave.PerformClick()
                        End Sub)
                 drill(2)
                 Assert.True(wasOK)
                 ' The best lap stays lap 1 at 15000 ms. For cont_best_lap the NG 18 s lap counts
                 ' as 1017.999 s, so the windows give 671.666, 677.666, (15+1017.999+16)/3 =
                 ' 349.666 and 349.833; the least rounds to 349666 ms.
                 Dim h As DataRow = Table("select best_lap, best_lap_at, cont_best_lap from session_h").Rows(0)
                 Assert.Equal({15000L, 1L, 349666L}, {h(0), h(1), h(2)})
                 Dim g As DataGridView = Form.DataGridView3
                 Assert.Equal("349.666", g.Rows(4).Cells("Cont3").Value)
                 ' The best lap's LapTime cell is yellow, while the NG lap loses that colour and
                 ' is struck through in all three cells.
                 Assert.Equal(Color.Yellow, g.Rows(1).Cells("LapTime").Style.BackColor)
                 Assert.NotEqual(Color.Yellow, g.Rows(2).Cells("LapTime").Style.BackColor)
                 For Each c As String In {"Lap", "Time", "LapTime"}
                     Assert.True(g.Rows(2).Cells(c).Style.Font.Strikeout)
                 Next
                 ' The NG lap is more than 10% over the average: red in its LapTime cell alone.
                 Assert.Equal(Color.Red, g.Rows(2).Cells("LapTime").Style.BackColor)
                 ' ave_lap is 64500 ms over 4 laps, which is 16125 ms with the NG lap counted;
                 ' 18000 ms exceeds 110% of it, 17737.5 ms.
                 Assert.NotEqual(Color.Red, g.Rows(2).Cells("Lap").Style.BackColor)
             End Sub)
    End Sub

End Class
