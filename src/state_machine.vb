' Turns the machine's sampled channels into test data and drives a test through a sequence of
' speed steps. ReadFifo takes one sample per channel and hands it to ProcessSample. ProcessSample
' filters the sample, tracks peaks, checks the stop and temperature limits, then runs
' IsPositionMax, which calls NewLapDetected at each position maximum. NewLapDetected moves
' status_record from ST_WAIT to ST_RECORD and on through the steps that SetStep loads from
' test_seq, and it stores laps and subtests into at. status_record, ch_value and at are module
' state shared by all these routines. BotonPulsado starts and stops a test from the user side, and
' EndOfTest finalizes it.
Imports System.Text

Module state_machine
    Public Const MAX_SUBTESTS As Integer = 25
    Public Const MAX_HW_CHANNELS As Integer = 3

    ''' <summary>
    ''' Sentinel used to reset the running extremes in IsPositionMax, so the next real sample always
    ''' replaces them.
    ''' </summary>
    Private Const MAX_VALUE As Single = 10000.0F
    ''' <summary>
    ''' Window length of the temperature moving average in PutTempFifo; only slots 0 to MAX_FIFO-1
    ''' of the FIFO are cycled.
    ''' </summary>
    Private Const MAX_FIFO As Integer = 1000
    Public rpm_value As Single
    Public speed_value As Single
    Public eco As Boolean
    ''' <summary>
    ''' Timer value in seconds of the last accepted button press, used to debounce BotonPulsado.
    ''' </summary>
    Public ultimo_ensayo As Single
    Public conectado As Short
    Public tiempo As Double
    Public test_seq_str As String
    Public curr_step As TEST_STEP
    Public test_temp As Boolean
    Public temp_cycles As Integer
    Public NewLap As Boolean
    ''' <summary>
    ''' Running maximum and minimum of the centered position since the last direction change
    ''' detected by IsPositionMax.
    ''' </summary>
    Private max_pos_local As Single
    Private min_pos_local As Single
    ''' <summary>
    ''' Samples since StartDataTransfer reset it, capped at MIN_SAMPLES; it gates the velocity
    ''' output, the temperature filter weight and the FIFO seeding.
    ''' </summary>
    Private cont_samples As Long
    Public cold_TC As Boolean

    ''' <summary>
    ''' Order matters: code compares these values with &lt;, &gt; and &gt;=, so from ST_WAIT upward
    ''' (including ST_SPRING_TEST) samples are stored and above ST_DATA_IDLE subtests advance.
    ''' </summary>
    Public Enum ST_REC
        ST_NODATA       '0
        ST_DATA_IDLE    '1
        ST_WARMUP       '2
        ST_WAIT         '3
        ST_RECORD       '4
        ST_SPRING_TEST  '5
        ST_TEST_START = ST_RECORD 'Samples are stored from the first recorded lap on
    End Enum

    Public status_record As ST_REC

    ''' <summary>
    ''' Indexes into ch_value: 0 to 2 are filled from hardware by ReadFifo, 3 to 5 are derived by
    ''' ApplyFilters.
    ''' </summary>
    Public Const CHPOS As Integer = 0       '/* Position */
    Public Const CHCELL As Integer = 1      '/* Load cell value */
    Public Const CHTMP As Integer = 2       '/* Temperature */
    Public Const CHPOS_F As Integer = 3     '/* Filtered Position */
    Public Const CHCELL_F As Integer = 4    '/* Filtered Load Cell */
    Public Const CHVEL As Integer = 5      '/* Relative Speed */
    Public Const CH_COUNT_FILE As Short = 3
    Public Const CH_COUNT_ARRAY As Short = 6

    Public ch_value(CH_COUNT_ARRAY) As Single 'Must be equal to CH_COUNT_ARRAY above
    Public ch_max(MAX_HW_CHANNELS) As Single
    Public ch_raw(MAX_HW_CHANNELS) As Long
    Public ch_scale(MAX_HW_CHANNELS) As Single
    Public ch_decs(MAX_HW_CHANNELS) As Integer

    ''' <summary>
    ''' Warm-up length in samples: velocity is forced to 0, the temperature filter uses a fixed
    ''' weight of 10, and the temperature FIFO is seeded at sample MIN_SAMPLES-1.
    ''' </summary>
    Private Const MIN_SAMPLES As Integer = 300
    ''' <summary>
    ''' Samples without a detected lap after which speed_RPM drops to 0.
    ''' </summary>
    Private Const RPM_TIMEOUT As Integer = 10000
    Public Const MAX_TC_VAL As Integer = 1000
    Public loops_to_wait As Integer
    Public time_to_wait As Single
    Public max_peak_rpm As Single
    Public prev_max_peak_speed As Single
    Public max_peak_speed As Single
    Public max_peak_force As Single
    Public min_peak_force As Single
    Public peak_detected As Boolean
    Public estable_speed As Boolean
    ''' <summary>
    ''' A lap counts as stable when its peak speed divided by the previous lap's is in [0.97, 1.03);
    ''' for example 102/100 qualifies and 104/100 does not.
    ''' </summary>
    Private Const MIN_ESTABLE As Double = 0.97
    Private Const MAX_ESTABLE As Double = 1.03
    ''' <summary>
    ''' Milliseconds left before the link is declared lost; each sample and each handshake reload it
    ''' to TIMEOUT_VALUE.
    ''' </summary>
    Private connection_timeout = 2000
    Private increasing As Boolean = False
    ''' <summary>
    ''' Hysteresis in position units: the position must reverse by more than this before a peak
    ''' counts.
    ''' </summary>
    Public loop_peak_threshold As Single = 6.0F
    Public load_cell_raw_filtered(10) As Single
    Public calibrating_machine As Boolean
    Public pot_pos_max As Single
    Public pot_pos_min As Single
    Public pot_pos_mid As Single
    Public filter_size As Integer
    Public load_cell_delay As Integer
    Public speed_counter As Single
    Public speed_RPM As Single
    Private input_test_center As Single
    Public moving_up As Short
    Private max_pos_sample As Integer
    Private Const TIMEOUT_VALUE As Short = 5000
    Public enable_detect_estable_speed As Short = 1

    ''' <summary>
    ''' Holds at most MAX_SUBTESTS steps; a step with negative speed marks the end, and SetStep ends
    ''' the test when it reaches one.
    ''' </summary>
    Public test_seq(MAX_SUBTESTS) As state_machine.TEST_STEP

    Public Structure SAMPLE
        Public time As Double
        Public posf As Single
        Public speed As Single
        Public force As Single
        Public temp As Single
    End Structure

    Public Structure TEST_STEP
        Public speed As Single 'RPM
        Public wait_cycles As Integer 'How many position cycles before start recording
        Public record_cycles As Integer 'How many position cycles to record
    End Structure

    Public test_spring As New CTest("")

    ''' <summary>
    ''' Start/stop toggle for a test. If no data is flowing, it shows the data dialog, creates the
    ''' test, starts the transfer and blocks in frmRunning; EndOfTest runs when that form closes.
    ''' Otherwise it stops the running test.
    ''' </summary>
    Public Sub BotonPulsado()

        ' Timer restarts at 0 at midnight, so a stored value more than 100 s ahead is pulled back;
        ' with stored 86399.5 and now 0.2 it becomes 0.2, and the next line then drops this press.
        If (DateAndTime.Timer < ultimo_ensayo - 100) Then ultimo_ensayo = DateAndTime.Timer 'Midnight
        If (DateAndTime.Timer < ultimo_ensayo + 0.4) Then Exit Sub 'Too fast consecutive calls

        ultimo_ensayo = DateAndTime.Timer
        ' Static, so the not-connected question is asked only once; answering No cancels just that
        ' press.
        Static ya_pregunto As Boolean

        If (conectado = 0) And ya_pregunto = False Then
            ya_pregunto = True
            If MsgBox(msg(43), MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.YesNo) = MsgBoxResult.No Then Exit Sub
        End If

        If status_record = ST_REC.ST_NODATA Then

            With frmData.DefInstance
                If .Visible Then
                    .Empezar()
                    Exit Sub
                Else
                    .ShowDialog()
                    ' Start and cancel both end the dialog by Hide, which under Mono leaves the main
                    ' window disabled.
                    frmMain.Enabled = True
                    If .abortar Then Exit Sub  'Cancel
                End If
            End With

            If single_test Then RemoveAll()
            status_record = ST_REC.ST_DATA_IDLE
            doc_AddTest(test_Name)
            test_sensor_length = sensor_length
            NextFileName()

            ' Restarts the debounce from the moment recording begins, because the dialog may have
            ' been open for a long time.
            ultimo_ensayo = DateAndTime.Timer

            frmMain.estado.Panels(2).Text = msg(96)

            StartDataTransfer()
            frmRunning_ = New frmRunning()
            frmRunning_.ShowDialog()

            EndOfTest()
            Exit Sub
        End If

        ' state machine -> stop test
        EndOfTest()
        at = Nothing
    End Sub

    ''' <summary>
    ''' Handles a handshake reply beginning with "SHK": marks the link connected and reads the
    ''' version from characters 6 to 8 with Val.
    ''' </summary>
    Private Sub ProcessStrings(ByRef texto As String)
        If Left(texto, 3) = "SHK" Then
            eco = True
            conectado = 1
            frmMain.UpdateConnectionImg(1)
            version = Val(Mid(texto, 6, 3))
        End If
    End Sub

    ''' <summary>
    ''' Opens the port and loads channel scales. A missing comms DLL is swallowed and conectado
    ''' stays unchanged. The read timer is enabled either way, serie mirrors conectado = 1, and the
    ''' result is always True.
    ''' </summary>
    Public Function OpenPort(ByRef p As Short, Optional ByVal nomsg As Boolean = False) As Boolean
        puerto = p : serie = False

        Try
            conectado = COMM_Open_Connection(puerto)
            SetDataScales()
        Catch ex As DllNotFoundException
        End Try

        frmMain.tmrReadCommData.Enabled = True
        puerto = p

        If conectado = 1 Then
            serie = True
        Else
            serie = False
        End If
        Return True
    End Function


    ''' <summary>
    ''' Closes the running form, then halts the machine and the transfer, which sets status_record
    ''' to ST_NODATA. If a test is selected, it finalizes the last test: its length, pot offset,
    ''' grid row, analysis, redraw and optional autosave.
    ''' </summary>
    Public Sub EndOfTest()

        If frmRunning_ IsNot Nothing Then
            frmRunning_.Close()
        End If

        StopMachine()
        StopDataTransfer()
        ' With no test selected, only the stop steps run.
        If current_test < 0 Then Exit Sub

        frmMain.estado.Panels(2).Text = msg(51)

        GetTest()

        at.test_length = at.counter
        at.CorrectPotOffset()
        at.UpdateGrid()

        frmMain.LoadSpeedCombo()
        at.nombre_antiguo = ""

        ' The row updated is the last test, the one doc_AddTest appended when recording began.
        current_test = total_tests - 1

        With frmMain.grd.Rows(current_test)
            .Cells("Tmax").Value = myFormat(at.max_time, 2)
            .Cells("length").Value = at.counter
            .Cells("changed").Value = "*"
            .Cells("spring_offset").Value = Str(ToUserUnits(at.spring_offset, modulo.UT.FORCE))
            .Cells("spring_slope").Value = Str(ToUserUnits(at.spring_slope, modulo.UT.SLOPE))
            .Cells("Lmax").Value = Str(at.MaxPosT)
            .Cells("Lmin").Value = Str(at.min_pos)
        End With

        at.test_processed = 1
        at.AnalizarMaxMinTest()
        at.UpdateGrid()
        view.Reset_Zoom()
        view.ReDrawAll()

        If autosave Then at.SaveTestFile()
        StopMachine()

        ' Clearing at makes the guarded at paths in the sample routines skip until a new test is
        ' selected.
        at = Nothing
    End Sub

    ''' <summary>
    ''' Hysteresis peak detector on the centered position, alternating between tracking a maximum
    ''' and a minimum. Example with threshold 6: a max of 40 at sample 120 followed by a fall to
    ''' 33.9 gives v = 6.1, so the lap ends and 120 is returned. Otherwise it returns 0.
    ''' speed_counter counts samples between laps.
    ''' </summary>
    Public Function IsPositionMax(ByVal pos_f As Single) As Integer
        Static pos_th_offset As Single = 0
        Static increasing_pos_th As Single = 0
        Static min_pos_th As Single = 0
        speed_counter = speed_counter + 1

        If speed_counter > RPM_TIMEOUT Then
            speed_counter = 0
            speed_RPM = 0
        End If

        Dim rv As Integer = 0
        Dim v As Single

        If increasing Then
            v = max_pos_local - pos_f
            If (v < 0) Then
                max_pos_local = pos_f
                If at IsNot Nothing Then
                    max_pos_sample = at.counter
                End If
            ElseIf v > loop_peak_threshold + pos_th_offset Then 'We have a new peak
                NewLap = True
                increasing = False
                ' Midpoint of the previous maximum and the last minimum; for example 40 and -38
                ' give 1. The old maximum is read before increasing_pos_th is overwritten.
                input_test_center = (increasing_pos_th + min_pos_th) / 2
                increasing_pos_th = max_pos_local
                rv = max_pos_sample
                NewLapDetected(max_pos_sample)
            End If
        Else
            v = pos_f - min_pos_local
            If v < 0 Then
                min_pos_local = pos_f
            ElseIf v > loop_peak_threshold + pos_th_offset Then 'We have a new peak
                increasing = True
                min_pos_th = min_pos_local
                ' Reset so the first sample of the next falling phase becomes the new minimum.
                min_pos_local = MAX_VALUE
            End If
        End If

        Return rv
    End Function

    ''' <summary>
    ''' Runs once per lap. It judges speed stability, counts down loops_to_wait and advances the
    ''' step state, then derives speed_RPM from the number of samples in the lap.
    ''' </summary>
    Private Sub NewLapDetected(ByVal max_pos_sample As Long)
        Static time_counter As Long
        ' When prev_max_peak_speed is 0, as on the first lap after SetStep, Single division yields
        ' Infinity or NaN, neither of which is in the range, so the lap is unstable.
        Dim v As Single = max_peak_speed / prev_max_peak_speed
        estable_speed = ((v >= MIN_ESTABLE) And (v < MAX_ESTABLE))

        If enable_detect_estable_speed = 0 Then
            estable_speed = True
        ElseIf DateAndTime.Timer > time_to_wait + 5 Then
            estable_speed = True
        End If

        prev_max_peak_speed = max_peak_speed

        If loops_to_wait > 0 Then
            loops_to_wait = loops_to_wait - 1
        End If

        ' The decrement comes first. With wait_cycles 3, the third lap reaches 0 and switches to
        ' ST_RECORD if the 2 s have passed and the speed allows it; otherwise the check repeats on
        ' each later lap. With record_cycles 5, the next five laps are stored and the fifth closes
        ' the subtest.
        Select Case status_record
            Case ST_REC.ST_WAIT
                If (loops_to_wait = 0 And DateAndTime.Timer > time_to_wait) And (estable_speed Or Not wait_stable_speed) Then
                    loops_to_wait = curr_step.record_cycles
                    status_record = ST_REC.ST_RECORD
                End If

                If frmRunning_visible Then frmRunning_.UpdateListPosition(at.curr_subtest)

            Case ST_REC.ST_RECORD
                at.StoreLap(max_pos_sample)

                If frmRunning_visible Then frmRunning_.UpdateListPosition(at.curr_subtest)

                If loops_to_wait = 0 Then
                    If at IsNot Nothing Then
                        at.StoreSubtest()
                    End If
                    NextStep()
                End If

                time_counter = max_pos_sample

        End Select

        max_pos_local = -MAX_VALUE

        ' Lap period is speed_counter*DT seconds; for example, if DT were 0.001, 500 samples would
        ' give 0.5 s and 120 RPM.
        If speed_counter > 1.0F Then
            speed_RPM = 60 / (speed_counter * DT)
        Else
            speed_RPM = 0
        End If

        speed_counter = 0

        ' Counts laps at or above the cold level during temperature tests; a cold level of 0 or
        ' less disables the count.
        If test_temp And ((tc_cold_level > 0.0F) And (ch_value(CHTMP) >= tc_cold_level)) Then temp_cycles = temp_cycles + 1
    End Sub

    ''' <summary>
    ''' The subtest index advances only once the test has passed ST_DATA_IDLE.
    ''' </summary>
    Private Sub NextStep()
        If status_record > ST_REC.ST_DATA_IDLE Then at.curr_subtest = at.curr_subtest + 1
        SetStep()
    End Sub

    ''' <summary>
    ''' Loads the step for at.curr_subtest. A negative speed ends the test; otherwise it sets the
    ''' speed and waits at least one lap and 2 s in ST_WAIT. prev_max_peak_speed = 0 keeps the first
    ''' lap from counting as stable.
    ''' </summary>
    Public Sub SetStep()
        curr_step = test_seq(at.curr_subtest)
        at.curr_lap = 0

        If curr_step.speed < 0.0F Then
            EndOfTest()
        Else
            UpdateSpeed(curr_step.speed)
            estable_speed = False
            loops_to_wait = curr_step.wait_cycles
            time_to_wait = DateAndTime.Timer + 2
            prev_max_peak_speed = 0
            If loops_to_wait < 1 Then loops_to_wait = 1

            status_record = ST_REC.ST_WAIT
        End If

    End Sub

    ''' <summary>
    ''' Running mean of the last MAX_FIFO temperatures kept as a sum: subtract the oldest value, add
    ''' the newest. It is seeded on the sample where cont_samples is 299; for example, seeding with
    ''' 25 gives a sum of 25000, and a new 26 makes the mean 25.001.
    ''' </summary>
    Private Function PutTempFifo(ByVal newValue As Single) As Single
        Static fifo(MAX_FIFO) As Single
        Static temp_sum As Double, temp_ptr As Integer

        If cont_samples = MIN_SAMPLES - 1 Then
            For temp_ptr = 0 To MAX_FIFO 'Initialize FIFO to the first TC sample
                fifo(temp_ptr) = newValue
            Next
            temp_sum = newValue * MAX_FIFO 'Initialize the accumulated value 
            temp_ptr = 0
        End If

        Dim first As Single = fifo(temp_ptr)
        fifo(temp_ptr) = newValue
        temp_ptr = temp_ptr + 1
        If temp_ptr >= MAX_FIFO Then temp_ptr = 0
        temp_sum = temp_sum - first + newValue
        Return temp_sum / MAX_FIFO
    End Function

    ''' <summary>
    ''' Order matters: the filters refresh the derived channels before the peak, stop, temperature
    ''' and lap checks read them. The thermocouple and lap checks can change status_record, so the
    ''' storage test comes after them. Each sample also reloads the connection timeout.
    ''' </summary>
    Private Sub ProcessSample()
        Static counter3 As Integer = 0

        NewLap = False
        ApplyFilters()
        DetectPeaks()
        CheckStopConditions()
        CheckThermocouple()

        IsPositionMax(ch_value(CHPOS_F))

        If status_record = ST_REC.ST_SPRING_TEST Then
            frmData.DefInstance.addSample(at.counter)
        End If

        If status_record >= ST_REC.ST_WAIT Then
            at.AddSample()

            If frmRunning_visible Then
                frmRunning_.AddSample(ch_value(CHPOS_F))
            End If
        End If

        If speed_RPM > max_peak_rpm Then
            ' Peaks of 10 RPM or less are recorded as 0.
            max_peak_rpm = IIf(speed_RPM > 10, speed_RPM, 0)
        End If

        connection_timeout = TIMEOUT_VALUE
    End Sub

    ''' <summary>
    ''' Seeds max at 0 and min at sensor_length so filtered positions inside that range widen them;
    ''' ApplyFilters updates both while calibrating_machine is set.
    ''' </summary>
    Public Sub StartCalibration()
        calibrating_machine = True
        pot_pos_max = 0.0F
        pot_pos_min = sensor_length

        pot_pos_mid = sensor_length / 2
    End Sub

    Public Sub StopCalibration()
        calibrating_machine = False
        SaveSetting(app_name, "dyno", "pos_pos_max", Str(pot_pos_max))
        SaveSetting(app_name, "dyno", "pos_pos_min", Str(pot_pos_min))
        SaveSetting(app_name, "dyno", "pos_pos_mid", Str(pot_pos_mid))
    End Sub

    ''' <summary>
    ''' Accumulates the largest positive force, the largest negative force as a magnitude, and the
    ''' largest absolute speed. When an accumulator exceeds its published peak, the peak takes its
    ''' value (or 0 below the MIN_*_PK floor), and the accumulator restarts at 0.
    ''' </summary>
    Private Sub DetectPeaks()
        Static max_force, min_force, max_speed As Single

        Dim vel As Single = ch_value(CHVEL)

        If ch_value(CHCELL) > max_force Then max_force = ch_value(CHCELL)
        If Math.Abs(vel) > max_speed Then max_speed = Math.Abs(vel)

        If -ch_value(CHCELL) > min_force Then min_force = -ch_value(CHCELL)

        If max_peak_force < max_force Then
            peak_detected = True
            max_peak_force = IIf(max_force > MIN_FORCE_PK, max_force, 0)
            max_force = 0
        End If

        If min_peak_force < min_force Then
            peak_detected = True
            min_peak_force = IIf(min_force > MIN_FORCE_PK, min_force, 0)
            min_force = 0
        End If

        If max_speed > max_peak_speed Then
            peak_detected = True
            max_peak_speed = IIf(max_speed > MIN_SPEED_PK, max_speed, 0)
            max_speed = 0
        End If

        If Not (at Is Nothing) Then
            If ch_value(CHPOS_F) > at.MaxPosT Then at.MaxPosT = ch_value(CHPOS_F)
            If ch_value(CHPOS_F) < at.min_pos Then at.min_pos = ch_value(CHPOS_F)
        End If

    End Sub

    ''' <summary>
    ''' Two-phase move started by MoveToPos. It waits until the centered position reaches 90% of the
    ''' lower half-range, then 90% of the upper half-range, and then stops. With min 0, max 100 and
    ''' mid 50, the limits are -45 and +45.
    ''' </summary>
    Private Sub CheckStopConditions()
        If moving_up > 0 Then
            If (moving_up = 1) And (ch_value(CHPOS_F) <= (pot_pos_min - pot_pos_mid) * 0.9) Then
                moving_up = 2
            End If

            If (moving_up = 2) And (ch_value(CHPOS_F) >= (pot_pos_max - pot_pos_mid) * 0.9) Then
                StopMachine()
                StopDataTransfer()
                moving_up = 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' Cascade of filter_size averaging stages: each stage averages its last output with the fresh
    ''' output of the stage before it. The load cell uses filter_size - load_cell_delay stages, so
    ''' it lags less. This needs 0 &lt;= load_cell_delay &lt;= filter_size &lt;= 50 for the indexes
    ''' to stay inside the arrays.
    ''' </summary>
    Public Sub ApplyFilters()
        Static f(50) As Double
        Static c(50) As Double
        Static pos_prev As Double
        Static filter As Single
        Dim tmp
        Dim temp_f, pos_f As Single
        Dim cell_idx, i, j As Integer

        f(0) = ch_value(CHPOS)
        For i = 1 To filter_size
            f(i) = (f(i) + f(i - 1)) * 0.5
        Next

        c(0) = ch_value(CHCELL)
        cell_idx = filter_size - load_cell_delay
        For j = 1 To cell_idx
            c(j) = (c(j) + c(j - 1)) * 0.5
        Next

        pos_f = f(filter_size)

        If calibrating_machine Then
            If pos_f > pot_pos_max Then pot_pos_max = pos_f
            If pos_f < pot_pos_min Then pot_pos_min = pos_f
            pot_pos_mid = (pot_pos_max + pot_pos_min) / 2
        End If

        tmp = pos_f - pot_pos_mid

        If cont_samples < MIN_SAMPLES Then
            ch_value(CHVEL) = 0
            cont_samples = cont_samples + 1
        Else
            ' Finite difference of the centered position, negated; it stays 0 during warm-up,
            ' because pos_prev is meaningless before then.
            ch_value(CHVEL) = -(tmp - pos_prev) / DT
        End If

        ch_value(CHPOS_F) = tmp
        ch_value(CHCELL_F) = c(cell_idx)
        pos_prev = tmp

        temp_f = ch_value(CHTMP)

        If cont_samples < MIN_SAMPLES Then
            ' Exponential smoothing; for example, a previous value of 20 and a reading of 31 give
            ' (31+200)/11 = 21. After warm-up, the weight comes from view.tc_filter.
            filter = (temp_f + filter * 10) / 11
        Else
            filter = (temp_f + filter * view.tc_filter) / (view.tc_filter + 1)
        End If

        ' Overwrites the raw temperature, so every later reader of CHTMP sees the filtered value.
        ch_value(CHTMP) = filter
    End Sub

    ''' <summary>
    ''' Polls for a handshake message. Without one, the timeout shrinks by the read timer's
    ''' interval, and at 0 the link is marked lost. The port warning is shown only while ya_aviso is
    ''' still True, and any handshake clears it.
    ''' </summary>
    Public Sub CheckConnection()
        Static ya_aviso As Boolean = True

        Dim str_buff As New StringBuilder(50)

        If COMM_Get_Text_Msg(str_buff) Then

            If Left(str_buff.ToString, 3) = "SHK" Then
                eco = True
                conectado = 1
                Call frmMain.UpdateConnectionImg(1)
                version = Val(Mid(str_buff.ToString, 6, 3))
                connection_timeout = TIMEOUT_VALUE
                ya_aviso = False
            End If

        Else
            connection_timeout = Math.Max(connection_timeout - frmMain.tmrReadCommData.Interval, 0)

            If connection_timeout = 0 Then
                If ya_aviso And commsDLL.port > 0 Then
                    ya_aviso = False

                    MsgBox("COM" & puerto & " is not available." & vbNewLine & "Unable to find Device.",
MsgBoxStyle.Critical, "Port not found")

                End If

                conectado = 0
                Call frmMain.UpdateConnectionImg(0)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Removes tests from the front one at a time, asking CheckChanges for each; a False answer
    ''' stops and keeps the remaining tests.
    ''' </summary>
    Public Sub RemoveAll()
        frmMain.cargando = True

        While cTests.Count > 0
            GetTest()

            If at.CheckChanges(-1) = False Then frmMain.cargando = False : Exit Sub

            cTests.Remove(1)
            total_tests = total_tests - 1
            frmMain.grd.Rows.RemoveAt(0)
        End While

        total_tests = 0 'In case there are no tests :)
        frmMain.grd.Rows.Clear()

        ' Clears at so nothing keeps using a removed test.
        at = Nothing 'This must be otherwise at link could be pointing to a removed element
        frmMain.cargando = False
        frmMain.cmbViewSpeed.Items.Clear()

        view.Reset_Zoom()
        view.ReDrawAll()
    End Sub


    ''' <summary>
    ''' Starts the data flow and drives at min_PWM; CheckStopConditions then stops the machine after
    ''' the two-phase move.
    ''' </summary>
    Public Sub MoveToPos()
        StartDataTransfer()
        SendCommand(CMD_PWM, min_PWM)
        moving_up = 1
    End Sub

    Public Sub StartDataTransfer()
        COMM_Output(CMD_RUN)
        COMM_Start_Record()
        ' Warm-up restarts only when coming from ST_NODATA, so restarting a running transfer keeps
        ' the filters settled.
        If status_record < ST_REC.ST_DATA_IDLE Then
            cont_samples = 0
            status_record = ST_REC.ST_DATA_IDLE
        End If
    End Sub

    Public Sub StopDataTransfer()
        COMM_Output(CMD_STOP)
        COMM_Stop_Record()
        status_record = ST_REC.ST_NODATA
    End Sub

    Public Sub StartSequence()
        status_record = ST_REC.ST_WAIT
        at.curr_subtest = 0
        at.curr_lap = 0
        SetStep()
    End Sub

    ''' <summary>
    ''' Parses test_seq_str as "speed,wait,record;..." items, with missing or non-numeric fields
    ''' giving 0 through Val. For example, "300,5,10;600,5,10" fills two steps and sets
    ''' test_seq(2).speed to -1. At most MAX_SUBTESTS items fit with the terminator.
    ''' </summary>
    Public Sub LoadTestSeqToArray()
        Dim t As String = test_seq_str
        Dim tmp As String
        Dim i As Integer

        While t <> ""
            tmp = parse(t, ";")
            test_seq(i).speed = Val(parse(tmp, ","))
            test_seq(i).wait_cycles = Val(parse(tmp, ","))
            test_seq(i).record_cycles = Val(tmp)
            i = i + 1
        End While

        test_seq(i).speed = -1
    End Sub

    ''' <summary>
    ''' Reads channels 2, 1 and 0 in that order, passing 1 as the second argument only for position.
    ''' Temperature comes from the external IR source when IR_com(0) &gt; 0, otherwise through
    ''' PutTempFifo.
    ''' </summary>
    Public Sub ReadFifo()

        For i As Short = 2 To 0 Step -1 'DAQ channels
            Dim x As Long = 0
            Dim val As Single

            If i = 0 Then x = 1 'POSICION
            val = commsDLL.COMM_Get_CH_Value(i, x)

            If i = 2 Then
                If IR_com(0) > 0 Then
                    val = ExtComms.COMM_Get_CH_Value(COMMS_ENUM.COMM_IR0, 0)
                Else
                    val = PutTempFifo(val)
                End If
            End If

            ch_value(i) = val
        Next

        ProcessSample()
    End Sub

    ''' <summary>
    ''' Readings above MAX_TC_VAL skip every check. A level of 0 or less disables its check. In
    ''' ST_WARMUP, the state moves to ST_WAIT and the machine stops once the temperature reaches the
    ''' cold level. Above the warning level, temperature test series stop. Above the hazard level, a
    ''' machine running at a positive speed is stopped and the test is ended.
    ''' </summary>
    Public Sub CheckThermocouple()
        Dim actual_TC As Single = ch_value(CHTMP)
        If actual_TC > MAX_TC_VAL Then
            cold_TC = False
            Exit Sub
        End If

        If status_record = ST_REC.ST_WARMUP Then
            cold_TC = (tc_cold_level > 0.0F) And (actual_TC < tc_cold_level)
            If cold_TC = False Then status_record = ST_REC.ST_WAIT : StopMachine()
        End If

        If (tc_warning_level > 0.0F) And (actual_TC > tc_warning_level) Then
            If test_temp Then frmData.DefInstance.StopTests()
        End If

        If (tc_hazard_level > 0.0F) And (actual_TC > tc_hazard_level) Then
            If last_speed_UU > 0.0F Then
                StopMachine()
                If frmData.DefInstance IsNot Nothing Then frmData.DefInstance.StopTests()
                If frmRunning_visible Then EndOfTest()
                MsgBox("Hazard temperature reached!" + vbNewLine +
                       "Machine has been stopped", MsgBoxStyle.Critical)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Uses the same thresholds in priority order: gray above MAX_TC_VAL, then red, yellow, blue,
    ''' and light green otherwise.
    ''' </summary>
    Public Function GetTempColor() As Color
        Dim actual_TC As Single = ch_value(CHTMP)
        If actual_TC > MAX_TC_VAL Then
            Return Color.Gray
        End If

        If (tc_hazard_level > 0.0F) And (actual_TC > tc_hazard_level) Then
            Return Color.Red
        End If

        If (tc_warning_level > 0.0F) And (actual_TC > tc_warning_level) Then
            Return Color.Yellow
        End If

        If (tc_cold_level > 0.0F) And (actual_TC < tc_cold_level) Then
            Return Color.Blue
        End If

        Return Color.LightGreen
    End Function

End Module
