''' <summary>
''' Runs the machine through frmData the way an operator would. Machine resets the machine, the
''' folder and the calibration globals; Profile writes one stored step sequence; and WithData opens
''' the data window from the Start menu and runs a job in it. Depending on the job's result,
''' WithData then presses Start or closes the window. Assertions read status_record, the grid, the
''' stored settings and the live channel values, and WaitFor waits for machine state up to a
''' timeout. Callbacks for windows and message boxes are queued with Later before the click that
''' shows them. The last three tests call the sequence parser and the lap detector directly.
''' </summary>
<Collection("program")>
Public Class RunTests

    ''' <summary>
    ''' One stored profile with the given sequence, "speed,wait laps,record laps;...".
    ''' </summary>
    Private Shared Sub Profile(ByVal seq As String)
        ' All three keys are overwritten, so profiles left by an earlier test are no longer
        ' counted. The text before "|" is the profile's name and the text after it is the
        ' sequence.
        SaveSetting(app_name, "profiles", "number", "1")
        SaveSetting(app_name, "profiles", "selected", "0")
        SaveSetting(app_name, "profiles", "profile_0", "RUN|" & seq)
    End Sub

    ''' <summary>
    ''' Opens frmData as the start button does and runs job in it once it shows; job's result
    ''' says whether to press Start.
    ''' </summary>
    Private Shared Sub WithData(ByVal job As Func(Of frmData, Boolean))
        ' The callback returns False while frmData is not yet visible and True once the job has
        ' run, so the job always sees a shown window.
        Later(Function()
                  Dim data As frmData = frmData.DefInstance
                  If Not data.Visible Then Return False
                  Dim start As Boolean
                  Try
                      start = job(data)
                  Finally
                      ' start keeps its default False if the job throws, so a failed assertion
                      ' still closes the window and lets the Start click finish.
                      If start Then data.cmdEmpezar.PerformClick() Else data.Close()
                  End Try
                  Return True
              End Function)
        ' The Later callback is queued before the click, because the click is what opens frmData.
        Main.mnStart.PerformClick()
    End Sub

    Private Shared Sub Machine()
        StopMachine()
        StopDataTransfer()
        ' The read timer is enabled after both stops, so channel values keep updating for the
        ' tests that read them.
        Main.tmrReadCommData.Enabled = True
        ' Each test starts with the machine at rest.
        Pump(2)
        Clear()
        Directory.CreateDirectory(TestData.Folder)
        ChangeDir(TestData.Folder)
        min_PWM = 80
        vfd_maxspeed_ms = 400
        ' Tests that check a temperature stop set one of these levels to 1 themselves.
        tc_cold_level = 0 : tc_warning_level = 0 : tc_hazard_level = 0
        ' The pot in counts and the load cell in kg, as a new configuration has them.
        ch_scale(0) = 1 : ch_scale(1) = 0.01F
        ' The zero is the raw channel-1 reading at rest, so the load cell reads about 0 kg from
        ' here on. SetDataScales is called after both the scales and the zero are set.
        loadcell_zero = COMM_Get_CH_Raw(1)
        SetDataScales()
        ultimo_ensayo = 0
        ' frmData reads its profiles once, when it is first shown.
        frmData.DefInstance.Dispose()
    End Sub

    <Fact>
    Public Sub TwoStepSequenceRecordsAndEndsByItself()
        Ui.Run(Sub()
                   Machine()
                   ' Two steps, at 60 and then at 150, each with 1 wait lap and 2 recorded laps.
                   Profile("60,1,2;150,1,2;")
                   WithData(Function(data)
                                data.chkGenerateFilename.Checked = False
                                data.txtTestName.Text = "RUN_001"
                                Return True
                            End Function)
                   ' These assertions follow WithData directly, so the sequence must have run to
                   ' its end with no stop from the test and left nothing recording.
                   Assert.Equal(ST_REC.ST_NODATA, status_record)
                   Assert.Equal(1, total_tests)
                   Assert.Equal("RUN_001", Cell(0, "name"))
                   GetTest()
                   Assert.Equal(2, at.number_of_subtests)
                   ' Vmax and Ften hold one value per subtest, separated by ";". The step at 150
                   ' must reach more than 1.5 times the speed of the step at 60, and more force.
                   Dim vmax = Cell(0, "Vmax").Split(";"c).Select(Function(v) Val(v)).ToArray()
                   Dim ften = Cell(0, "Ften").Split(";"c).Select(Function(v) Val(v)).ToArray()
                   Assert.True(vmax(1) > vmax(0) * 1.5, Cell(0, "Vmax"))
                   Assert.True(ften(1) > ften(0), Cell(0, "Ften"))
                   ' Each subtest records 2 laps, the record count of its step.
                   Assert.Equal({2, 2}, {at.st_turns(0), at.st_turns(1)})
                   Assert.True(File.Exists(Path.Combine(TestData.Folder, "RUN_001.shkx")))
                   ' The next proposed name steps the number: RUN_001 becomes RUN_002.
                   Assert.Equal("RUN_002", test_Name)
                   ' The main window answers its menus once the test has ended.
                   Assert.True(Main.Enabled)
                   Main.mnRemoveAll.PerformClick()
                   Assert.Equal(0, total_tests)
               End Sub)
    End Sub

    <Fact>
    Public Sub EscapeStopsARunningTest()
        Ui.Run(Sub()
                   Machine()
                   Profile("60,1,20;")
                   ' The callback waits until the running window shows, recording is under way and
                   ' at.counter has reached 500, so the stop comes mid-test.
                   Later(Function()
                             If Not frmRunning_visible OrElse status_record <> ST_REC.ST_RECORD OrElse at.counter < 500 Then Return False
                             ' A position past the listed steps selects none.
                             frmRunning_.UpdateListPosition(frmRunning_.lst.Items.Count)
                             Raise(frmRunning_, "OnKeyDown", New KeyEventArgs(Keys.Escape))
                             Return True
                         End Function)
                   WithData(Function(data)
                                data.chkGenerateFilename.Checked = False
                                data.txtTestName.Text = "ESC_001"
                                Return True
                            End Function)
                   Assert.False(frmRunning_visible)
                   Assert.Equal(ST_REC.ST_NODATA, status_record)
                   Assert.Equal("ESC_001", Cell(0, "name"))
                   ' The stopped test keeps what it had recorded, with a positive length, and a
                   ' last_speed_UU of 0 shows that the machine was told to stop.
                   Assert.True(Val(Cell(0, "length")) > 0)
                   Assert.Equal(0.0F, last_speed_UU)
               End Sub)
    End Sub

    <Fact>
    Public Sub ProfilesAndFeaturesAreKeptAndNameTheTest()
        Ui.Run(Sub()
                   Machine()
                   Profile("60,1,2;")
                   SaveSetting(app_name, "profiles", "number", "2")
                   ' The second profile is stored directly, after Profile, which set the count to
                   ' 1.
                   SaveSetting(app_name, "profiles", "profile_1", "FAST|150,1,3;")
                   WithData(Function(data)
                                ' Choosing profile 1 loads its sequence into the grid and stores
                                ' it as the selected profile.
                                data.cmbProfiles.SelectedIndex = 1
                                Assert.Equal("150", CStr(data.grd.Rows(0).Cells(0).Value).Trim())
                                Assert.Equal("1", GetSetting(app_name, "profiles", "selected"))
                                ' Adding a profile makes the count 3 and leaves a grid with one
                                ' empty row. The new profile is named after the count, "PROFILE
                                ' 3".
                                data.cmdAddProfile.PerformClick()
                                Assert.Equal("3", GetSetting(app_name, "profiles", "number"))
                                Assert.Equal(1, data.grd.RowCount)
                                data.grd.Rows.Add(90, 1, 4)
                                ' As the grid does when the user leaves the edited cell.
                                Raise(data.grd, "OnCellValidated", New DataGridViewCellEventArgs(2, 0))
                                ' The validated row is stored with a space after each separator.
                                Assert.Equal("PROFILE 3| 90, 1, 4;", GetSetting(app_name, "profiles", "profile_2"))
                                ' The Yes is queued before the remove click, so it answers that
                                ' confirmation. Removal drops the count to 2 and empties
                                ' profile_2.
                                Later(Function() Press("Yes"))
                                data.cmdRemoveProfile.PerformClick()
                                Assert.Equal("2", GetSetting(app_name, "profiles", "number"))
                                Assert.Equal("", GetSetting(app_name, "profiles", "profile_2"))
                                data.grdFeatures.Rows(0).Cells(1).Value = "Acme"
                                data.grdFeatures.Rows(1).Cells(1).Value = "X1"
                                ' Moving the current cell across the rows commits the typed
                                ' values, as leaving each cell would.
                                data.grdFeatures.CurrentCell = data.grdFeatures.Rows(0).Cells(1)
                                data.grdFeatures.CurrentCell = data.grdFeatures.Rows(1).Cells(1)
                                data.grdFeatures.CurrentCell = data.grdFeatures.Rows(2).Cells(1)
                                data.chkGenerateFilename.Checked = False
                                ' Turning name generation off and on again rebuilds the name from
                                ' the features: the brand and the model upper-cased and joined by
                                ' underscores. The brand also goes into test_comment.
                                data.chkGenerateFilename.Checked = True
                                Assert.StartsWith("ACME_X1_", data.txtTestName.Text)
                                Assert.Contains("Brand: Acme", test_comment)
                                ' A feature whose name is cleared leaves no gap before the next.
                                data.grdFeatures.Rows(0).Cells(0).Value = ""
                                data.chkGenerateFilename.Checked = False
                                Assert.StartsWith("Year|", GetSetting(app_name, "features", "feature1"))
                                ' False closes frmData without starting, so nothing is recorded.
                                Return False
                            End Function)
                   Assert.Equal(ST_REC.ST_NODATA, status_record)
               End Sub)
    End Sub

    <Fact>
    Public Sub ChoosingAProfileBringsBackItsSequence()
        Ui.Run(Sub()
                   Machine()
                   Profile("100,1,3;")
                   WithData(Function(data)
                                data.cmdAddProfile.PerformClick()
                                ' Typed into the new profile's empty grid, Return after the last cell.
                                Dim typed() As String = {"250", "2", "4"}
                                ' Each value goes through the grid's editing control, as if typed
                                ' into that cell.
                                For c As Integer = 0 To 2
                                    data.grd.CurrentCell = data.grd.Rows(0).Cells(c)
                                    data.grd.BeginEdit(True)
                                    data.grd.EditingControl.Text = typed(c)
                                Next
                                ' Moving to the next row commits the last cell's edit before the
                                ' profile is switched.
                                data.grd.CurrentCell = data.grd.Rows(1).Cells(2)
                                ' Going back to profile 0 restores its grid and test_seq_str,
                                ' while the typed sequence has been stored under profile_1.
                                data.cmbProfiles.SelectedIndex = 0
                                Assert.Equal("100", CStr(data.grd.Rows(0).Cells(0).Value).Trim())
                                Assert.Equal("100,1,3;", test_seq_str)
                                Assert.Equal("PROFILE 2| 250, 2, 4;", GetSetting(app_name, "profiles", "profile_1"))
                                Return False
                            End Function)
               End Sub)
    End Sub

    <Fact>
    Public Sub SpeedTestRunsTheMachineUntilStopped()
        Ui.Run(Sub()
                   Machine()
                   ' ch_max(0) is set before the window opens, because the gauge takes its maximum
                   ' from it only then.
                   ch_max(0) = 300
                   WithData(Function(data)
                                ' The gauge keeps the scale the window gave it.
                                Assert.Equal(300.0F, data.relRPM.Max)
                                ch_max(0) = 500
                                ' Each new reading's dial replaces the last, which is let go.
                                Dim shown As Image = data.relRPM.BackgroundImage
                                data.relRPM.Value = "10"
                                ' Setting a value replaces the dial image and disposes the old
                                ' one. Reading Width from a disposed GDI+ image throws
                                ' ArgumentException.
                                Assert.Throws(Of ArgumentException)(Function() shown.Width)
                                data.txtSpeed.Text = "150"
                                ' The first click starts the machine at the typed 150, and the
                                ' button turns red while it runs. The second click stops it,
                                ' restoring the caption and a speed of 0.
                                data.cmdSpeedTest.PerformClick()
                                Assert.True(last_speed_UU = 150)
                                ' Up to 10 for the crank to pass 30 RPM.
                                Assert.True(WaitFor(Function() speed_RPM > 30, 10))
                                Assert.Equal(Color.Red, data.cmdSpeedTest.BackColor)
                                data.cmdSpeedTest.PerformClick()
                                Assert.Equal("Test", data.cmdSpeedTest.Text)
                                Assert.Equal(0.0F, last_speed_UU)
                                Return False
                            End Function)
               End Sub)
    End Sub

    <Fact>
    Public Sub LoadCellZeroIsTheReadingAtRest()
        Ui.Run(Sub()
                   Machine()
                   ' A zero of 1 puts the reading far from 0, so the drop after btnZero shows that
                   ' the new zero took effect.
                   loadcell_zero = 1
                   SetDataScales()
                   WithData(Function(data)
                                ' The zero is taken with the machine at rest.
                                Pump(3)
                                Assert.True(Math.Abs(ch_value(CHCELL)) > 100)
                                data.btnZero.PerformClick()
                                Assert.Equal(CStr(loadcell_zero), GetSetting(app_name, "channels", "ch01_zero").Trim())
                                ' btnZero stores the current raw reading as the zero, and the
                                ' reading must then fall below 2 within 3.
                                Assert.True(WaitFor(Function() Math.Abs(ch_value(CHCELL)) < 2, 3))
                                Return False
                            End Function)
               End Sub)
    End Sub

    <Fact>
    Public Sub SpringTestFitsTheSpringOfOneLap()
        Ui.Run(Sub()
                   Machine()
                   latest_spring_slope = 0
                   WithData(Function(data)
                                data.cmdSpringTest.PerformClick()
                                ' The spring test returns with data recorded and idle, not
                                ' recording.
                                Assert.Equal(ST_REC.ST_DATA_IDLE, status_record)
                                ' The stand-in's spring: 0.5 kg/mm, 0.1 mm per count of the pot.
                                Assert.InRange(latest_spring_slope, -0.06F, -0.04F)
                                ' The slope is stored with Str and shown in user units with three
                                ' decimals.
                                Assert.Equal(Str(latest_spring_slope), GetSetting(app_name, "main", "spring_slope"))
                                Assert.Equal(Format(ToUserUnits(latest_spring_slope, UT.SLOPE), "0.000"), data.txtSpringSlope.Text)
                                Return False
                            End Function)
               End Sub)
    End Sub

    <Fact>
    Public Sub MoveToPositionStopsPastTheUpperThreshold()
        Ui.Run(Sub()
                   Machine()
                   ' The pot limits are set in raw counts for this move.
                   pot_pos_min = 312 : pot_pos_max = 712 : pot_pos_mid = 512
                   Main.mnMoveToPos.PerformClick()
                   ' moving_up is a Short flag. It is 1 once the move starts, and the move must
                   ' clear it by itself within 15, leaving nothing recorded.
                   Assert.Equal(1S, moving_up)
                   Assert.True(WaitFor(Function() moving_up = 0, 15))
                   Assert.Equal(ST_REC.ST_NODATA, status_record)
                   Assert.True(ch_value(CHPOS_F) >= 180)
               End Sub)
    End Sub

    <Fact>
    Public Sub WarningLevelStopsATemperatureTest()
        Ui.Run(Sub()
                   Machine()
                   WithData(Function(data)
                                data.btnTempTest.PerformClick()
                                Assert.True(test_temp)
                                ' Leaving the name box keeps the machine running.
                                Raise(data.txtTestName, "OnValidating", New ComponentModel.CancelEventArgs())
                                ' The machine must be running fast, with velocity above 500,
                                ' before the warning level is raised.
                                Assert.True(WaitFor(Function() Math.Abs(ch_value(CHVEL)) > 500, 10))
                                tc_warning_level = 1
                                ' With the warning level at 1, the temperature test must end
                                ' within 3 and restore the button caption.
                                Assert.True(WaitFor(Function() Not test_temp, 3))
                                Assert.Equal("Temp Test", data.btnTempTest.Text)
                                Return False
                            End Function)
               End Sub)
    End Sub

    <Fact>
    Public Sub HazardLevelStopsTheMachineAndSaysSo()
        Ui.Run(Sub()
                   Machine()
                   StartDataTransfer()
                   UpdateSpeed(100)
                   ' OK is queued first, because the hazard stop shows a message box that has to
                   ' be answered.
                   Later(Function() Press("OK"))
                   tc_hazard_level = 1
                   Assert.True(WaitFor(Function() last_speed_UU = 0, 3))
                   Assert.Contains("Hazard temperature reached!", LastMessage)
                   StopDataTransfer()
               End Sub)
    End Sub

    <Fact>
    Public Sub VfdCalibrationMeasuresTheTopSpeed()
        Ui.Run(Sub()
                   Machine()
                   vfd_maxspeed_ms = 400
                   ' Both answers are queued in order and matched by text, one for each message
                   ' box the calibration shows.
                   Later(Function() Press("OK", "50% of MAX SPEED"))
                   Later(Function() Press("OK", "Detected VFD Max Speed"))
                   WithData(Function(data)
                                data.cmdCalibrateMax.PerformClick()
                                ' Up to 40 for the calibration to replace the 400 set above.
                                Assert.True(WaitFor(Function() vfd_maxspeed_ms <> 400, 40))
                                Return False
                            End Function)
                   ' Half the PWM range turns the stand-in's crank at 150 RPM: 3140 counts/s.
                   Assert.InRange(vfd_maxspeed_ms, 5600, 6800)
               End Sub)
    End Sub

    <Fact>
    Public Sub StepSequenceParsesUpToItsTerminator()
        Ui.Run(Sub()
                   test_seq_str = " 100, 1, 3; 200, 2, 4;"
                   ' Spaces around the numbers are ignored, and a speed of -1 ends the parsed
                   ' steps after the last one.
                   LoadTestSeqToArray()
                   Assert.Equal({100.0F, 200.0F, -1.0F}, {test_seq(0).speed, test_seq(1).speed, test_seq(2).speed})
                   Assert.Equal({1, 2}, {test_seq(0).wait_cycles, test_seq(1).wait_cycles})
                   Assert.Equal({3, 4}, {test_seq(0).record_cycles, test_seq(1).record_cycles})
               End Sub)
    End Sub

    <Fact>
    Public Sub LapIsTheTopOnceThePositionFallsPastTheThreshold()
        Ui.Run(Sub()
                   ' The detector's threshold is kept and restored afterwards, so later tests see
                   ' the value it had before.
                   Dim threshold As Single = loop_peak_threshold
                   loop_peak_threshold = 5
                   status_record = ST_REC.ST_NODATA
                   Dim laps As New List(Of Integer)
                   For i As Integer = 0 To 3999
                       ' Position 20·cos(2πi/1000) peaks at i = 0, 1000, 2000 and 3000.
                       IsPositionMax(CSng(20 * Math.Cos(2 * Math.PI * i / 1000)))
                       ' The first lap settles the detector from whatever it held.
                       If NewLap And i >= 1000 Then laps.Add(i)
                       ' NewLap is cleared after each sample, so each lap is seen once.
                       NewLap = False
                   Next
                   loop_peak_threshold = threshold
                   ' A top at 0, 1000, 2000, ... counts once the position is 5 below it.
                   Assert.Equal(3, laps.Count)
                   Assert.True(laps.Zip(laps.Skip(1), Function(a, b) b - a).All(Function(d) d = 1000))
                   Assert.InRange(laps(0) Mod 1000, 100, 200)
                   ' About 60 RPM means that one 1000-sample lap counts as one second.
                   Assert.InRange(speed_RPM, 59, 61)
               End Sub)
    End Sub
    <Fact>
    Public Sub SpeedIsStableWithinThreePercentOfTheLastLap()
        Ui.Run(Sub()
                   status_record = ST_REC.ST_NODATA
                   ' The wait time is set 100 past the current Timer before the laps are fed in.
                   time_to_wait = CSng(DateAndTime.Timer + 100)
                   Dim lap = Sub(peak As Single)
                                 max_peak_speed = peak
                                 For i As Integer = 0 To 999
                                     IsPositionMax(CSng(20 * Math.Cos(2 * Math.PI * i / 1000)))
                                 Next
                             End Sub
                   ' Two laps at 100 give a previous lap to compare against. 102 is 2% above 100,
                   ' so the speed is stable.
                   lap(100) : lap(100)
                   lap(102)
                   Assert.True(estable_speed)
                   ' 110 is about 7.8% above 102, and 96 is about 12.7% below 110, so neither is
                   ' stable.
                   lap(110)
                   Assert.False(estable_speed)
                   lap(96)
                   Assert.False(estable_speed)
               End Sub)
    End Sub

End Class
