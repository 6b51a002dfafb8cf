''' <summary>
''' Form that runs a live test session. On load it starts data transfer and recording, and fills the
''' test sequence grid, the feature grid and the profile combo from stored settings. A timer then
''' refreshes the speed, force, temperature and peak readouts, and advances the max-speed
''' calibration through CheckSpeedTest. Edits to grd go through UpdateTestSequence into
''' test_seq_str, which is stored and copied into the current slot of the profiles collection before
''' SaveProfiles writes every profile. The cargando flag is raised while code fills the grids or
''' combo, so that the save handlers return early. Closing hides the form instead of ending it, and
''' abortar decides whether a close also stops the data transfer.
''' </summary>
Friend Class frmData
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Set True on load and False by Empezar. frmData_Closing calls StopDataTransfer only while it
    ''' is True.
    ''' </summary>
    Public abortar As Boolean
    ''' <summary>
    ''' True while the max-speed calibration runs. ActualizaVelocidad then leaves the machine
    ''' running, and CheckSpeedTest acts only while it is set.
    ''' </summary>
    Private max_speed_test_ongoing As Boolean
    ''' <summary>
    ''' Counts the peak checks skipped at the start of calibration. CheckSpeedTest ignores the first
    ''' 10 before it tracks speed.
    ''' </summary>
    Private min_loops As Integer
    ''' <summary>
    ''' Highest state_machine.max_peak_speed seen during calibration. StopMaxSpeedtest offers it,
    ''' divided by 0.5, as the new VFD maximum.
    ''' </summary>
    Private max_speed_detected_ms As Single
    ''' <summary>
    ''' Consecutive peak checks without a new maximum. Calibration ends once this exceeds MAX_LOOPS,
    ''' that is on the fourth such check.
    ''' </summary>
    Private max_speed_loops As Integer
    ''' <summary>
    ''' True while the speed test started by cmdRun_Click is active. ActualizaVelocidad clears it
    ''' when last_speed_UU is 0, and StopTests clears it too.
    ''' </summary>
    Dim vel_test As Boolean
    ''' <summary>
    ''' Timer ticks left before peak_detected is raised again. It is set to 30 each time the peaks
    ''' are cleared.
    ''' </summary>
    Dim counter_clear As Integer
    ''' <summary>
    ''' Zero-based index of the current profile in cmbProfiles, or -1 for none. The matching item in
    ''' the one-based profiles collection is selected + 1.
    ''' </summary>
    Private selected As Integer = -1
    ''' <summary>
    ''' Test sequence strings kept parallel to cmbProfiles.Items and indexed from 1, so combo entry
    ''' i is collection item i + 1.
    ''' </summary>
    Private profiles As New Collection
    ''' <summary>
    ''' Refers to a dialog only while cmdSpringTest_Click has one open; it is Nothing again
    ''' afterwards, which addSample relies on.
    ''' </summary>
    Private frmSpringTest_ As frmSpringTest
    Const MAX_LOOPS As Integer = 3
    ''' <summary>
    ''' Raised while the grids or the combo are filled by code. The handlers that save settings
    ''' return early while it is set.
    ''' </summary>
    Public cargando As Boolean

    Private Sub frmData_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim spring_test_icon As System.Drawing.Icon

        ' True by default, so closing without Empezar stops the transfer started by
        ' StartDataTransfer below.
        abortar = True
        temp_cycles = 0

        ChangeLanguage(Me)

        relRPM.Text = "Speed"
        relRPM.Texto0 = "RPM"
        relRPM.Texto1 = " " & msg(57) & " (" & str_force & ")"
        relRPM.Max = ch_max(0)
        speed_RPM = 0
        lblSpeedUnit.Text = str_speed
        lblForceUnit1.Text = str_force
        lblForceUnit2.Text = str_force
        Me.lblSpeedUnit2.Text = str_speed
        lblTempUnits.Text = str_temp

        lblForceUnits.Text = str_force
        lblUnitsSlope.Text = str_force & "/" & str_pos

        ' Spring offset and slope are kept in system units and shown in user units. Str puts a
        ' leading space before positive values.
        txtSpringOffset.Text = Str((ToUserUnits(latest_spring_offset, UT.FORCE)))
        txtSpringSlope.Text = Str((ToUserUnits(latest_spring_slope, UT.SLOPE)))
        spring_test_icon = New System.Drawing.Icon(System.Drawing.SystemIcons.Information, 32, 32)
        iconSpringInfo.Image = spring_test_icon.ToBitmap
        ' The tooltip shows the message text, then the spring test date on a new line (CR LF).
        ToolTip1.SetToolTip(Me.iconSpringInfo, msg(204) & Chr(13) & Chr(10) & spring_test_date.ToString)
        ' ToBitmap makes a separate Bitmap, so the icon can be disposed once the image is set.
        spring_test_icon.Dispose()

        If version < 1.5 Then closed_loop = False
        peak_detected = False
        StartDataTransfer()
        test = True
        Me.Left = 0
        Me.tmrRPM.Enabled = True
        ' The sequence is stored as "speed,wait,record;" entries written by UpdateTestSequence; it
        ' is empty on first run.
        test_seq_str = GetSetting(app_name, "profiles", "test_seq", "")
        LoadTestSeqToGrid()
        With Me
            ' Centres the form horizontally, overriding the Left = 0 set above.
            .Left = (Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2
        End With

        ' With cargando set, the CheckedChanged handler only updates the name box, and its
        ' SaveFeatures call returns before the feature grid is loaded.
        cargando = True
        chkGenerateFilename.Checked = GetSetting(app_name, "features", "generate_filename", 1)
        cargando = False
        ' If LoadProfiles selects a profile, SelectedIndexChanged reloads grd from that profile,
        ' replacing the sequence loaded from test_seq.
        LoadProfiles()
        LoadFeaturesGrid()

        'Inicio de la recogida de datos.
        COMM_Start_Record()

    End Sub

    ''' <summary>
    ''' Reads keys feature0, feature1, and so on, until the first missing one; each holds
    ''' "name|description|flag". When even feature0 is missing, five default rows are added, the
    ''' last with no check value.
    ''' </summary>
    Private Sub LoadFeaturesGrid()

        'Esta funcion carga el grid de las features con los datos almacenados en el Registry
        Dim k As Integer
        Dim feature_name As String
        Dim feature_str, check As String
        Dim isChecked As Integer

        cargando = True

        grdFeatures.Rows.Clear()

        Do

            feature_str = GetSetting(app_name, "features", "feature" & k)
            If feature_str <> "" Then
                ' Three successive parse calls on the same string supply the name, the description
                ' and the flag.
                feature_name = parse(feature_str, "|")
                check = parse(feature_str, "|")
                isChecked = Val(parse(feature_str, "|"))
                grdFeatures.Rows.Add(feature_name, check, isChecked)
                ' Made non-empty so the loop condition holds whatever parse leaves in the string;
                ' a later missing key ends the loop.
                feature_str = "1"
                k = k + 1
            ElseIf k = 0 Then

                grdFeatures.Rows.Add(New Object() {"Brand", "...", 1})
                grdFeatures.Rows.Add(New Object() {"Model", "...", 1})
                grdFeatures.Rows.Add(New Object() {"Year", "...", 1})
                grdFeatures.Rows.Add(New Object() {"Type", "...", 1})
                grdFeatures.Rows.Add(New Object() {"Customer", "..."})

                cargando = False

                Exit Sub
            End If

        Loop While feature_str <> ""

        cargando = False

    End Sub

    Private Sub chkFilenameChanged()
        SaveFeatures()
    End Sub

    ''' <summary>
    ''' Fills grd from the test_seq array that LoadTestSeqToArray builds from test_seq_str. It stops
    ''' at the first entry with a negative speed, or after MAX_SUBTESTS + 1 rows.
    ''' </summary>
    Private Sub LoadTestSeqToGrid()
        Dim i As Int16

        cargando = True

        LoadTestSeqToArray()
        With grd
            .Columns(0).HeaderText = msg(16) & " (" & str_speed & ")"
            .Columns(1).HeaderText = msg(115)
            .Columns(2).HeaderText = msg(116)
            .Rows.Clear()
            For i = 0 To MAX_SUBTESTS
                If test_seq(i).speed < 0 Then Exit For
                .Rows.Add()
                ' Rows were cleared above, so row i is the row just added.
                .Rows(i).Cells(0).Value = test_seq(i).speed
                .Rows(i).Cells(1).Value = test_seq(i).wait_cycles
                .Rows(i).Cells(2).Value = test_seq(i).record_cycles
            Next i
        End With

        cargando = False
    End Sub

    Private Sub tmrRPM_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tmrRPM.Tick
        Static cont As Integer

        ' A hidden form skips the whole tick, including the periodic CMD_RUN.
        If Not Me.Visible Then Exit Sub
        relRPM.Value = myFormat(speed_RPM, 0)
        relRPM.Value1 = myFormat(ToUserUnits(ch_value(CHCELL_F), UT.FORCE), dec_force)
        txtTemp.Text = GetTempStr()
        txtTemp.BackColor = state_machine.GetTempColor()
        ' Text is red unless the background is red, in which case it is black.
        txtTemp.ForeColor = IIf(txtTemp.BackColor = Color.Red, Color.Black, Color.Red)

        If counter_clear > 0 Then 'Esto se usa para esperar a que los datos se estabilicen tras un cambio de velocidad
            counter_clear = counter_clear - 1
            If counter_clear = 0 Then
                peak_detected = True
            End If
        End If

        ' On each detected peak the readouts are updated and the calibration check advances; peak
        ' values are then zeroed and counter_clear starts a 30-tick wait.
        If state_machine.peak_detected Then
            txtPeakRPM.Text = myFormat(state_machine.max_peak_rpm, 0)
            txtPeakSpeed.Text = myFormat(ToUserUnits(state_machine.max_peak_speed, UT.VEL), dec_speed)
            txtPeakSpeed.BackColor = IIf(state_machine.estable_speed, Color.Green, Color.Yellow)
            txtPeakCompresion.Text = myFormat(ToUserUnits(state_machine.min_peak_force, UT.FORCE), dec_force)
            txtPeakRecoil.Text = myFormat(ToUserUnits(state_machine.max_peak_force, UT.FORCE), dec_force)
            txtCycles.Text = state_machine.temp_cycles

            CheckSpeedTest()

            peak_detected = False

            ' Peaks are cleared only when no wait is running, so a new 30-tick wait never restarts
            ' one already in progress.
            If counter_clear = 0 Then
                max_peak_rpm = 0
                max_peak_speed = 0
                max_peak_force = 0
                min_peak_force = 0
                counter_clear = 30
            End If

        End If

        ' cont runs from 1 to 11, so CMD_RUN is sent on every 11th visible tick.
        cont += 1
        If cont > 10 Then
            COMM_Output(CMD_RUN)
            ' Nueva version - Envia los valores de los canales que no van por DMA
            cont = 0
        End If
    End Sub

    ''' <summary>
    ''' Reloads the name, the button text and the single-test state from globals. UpdateVariables
    ''' also applies the speed, so activation stops the machine unless a test is running.
    ''' </summary>
    Private Sub frmData_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        Me.lblFreq.Visible = True
        Me.txtSpeed.Visible = True
        lblSpeedUnit2.Visible = True
        txtTestName.Text = test_Name
        Me.cmdEmpezar.Text = (msg(64))
        Me.chkBorrar.CheckState = single_test
        UpdateVariables()
    End Sub

    Private Sub chkBorrar_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkBorrar.CheckStateChanged
        single_test = chkBorrar.CheckState
    End Sub

    Private Sub txtTestName_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtTestName.Validating
        ' Cancel is passed back unchanged; validation never blocks focus.
        Dim Cancel As Boolean = eventArgs.Cancel
        UpdateVariables()
        eventArgs.Cancel = Cancel
    End Sub

    Private Sub txtComment_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs)
        Dim Cancel As Boolean = eventArgs.Cancel
        eventArgs.Cancel = Cancel
    End Sub
    Private Sub cmbPosition_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
    End Sub
    Private Sub frmData_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode

        ' Escape goes through frmData_Closing, which hides the form. F5 does the same as the start
        ' button.
        If KeyCode = System.Windows.Forms.Keys.Escape Then Me.Close()
        If KeyCode = System.Windows.Forms.Keys.F5 Then Call cmdEmpezar_Click(cmdEmpezar, New System.EventArgs())

    End Sub

    ''' <summary>
    ''' Clears the test flags. A close request while visible is cancelled and the form is hidden, so
    ''' the instance stays for reuse; when already hidden the close proceeds.
    ''' </summary>
    Private Sub frmData_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

        test = False
        test_temp = False
        If abortar Then StopDataTransfer()
        If Not Me.Visible Then Exit Sub
        Me.Hide()
        e.Cancel = True

    End Sub

    ''' <summary>
    ''' Copies the form state into globals before applying the speed and rebuilding the sequence.
    ''' </summary>
    Private Sub UpdateVariables()

        test_Name = txtTestName.Text
        test_offset = 0
        test_sensor_length = sensor_length
        ' Divides a full turn (2π) by the sensor length; for example, a length of 360 gives about
        ' 0.01745 per unit.
        inc_ang = 6.28318530717958 / test_sensor_length

        ActualizaVelocidad()
        UpdateTestSequence()

    End Sub

    ''' <summary>
    ''' Rebuilds test_seq_str, new_multi_test and new_target_speeds from grd. The last row is the
    ''' grid's new-row placeholder, hence RowCount - 2.
    ''' </summary>
    Private Sub UpdateTestSequence()
        Dim line As Integer

        test_seq_str = ""
        new_multi_test = ""
        new_target_speeds = ""
        For line = 0 To grd.RowCount - 2
            ' Val reads only a dot as the decimal mark, so a speed of "1,5" would otherwise read
            ' as 1. With wait 1 and record 3, this row adds " 1.5, 1, 3;".
            grd.Item(0, line).Value = Replace(grd.Item(0, line).Value, ",", ".")
            ' The sequence ends at the first row with zero speed or zero record cycles; rows after
            ' it are not stored.
            If Val(grd.Item(0, line).Value) = 0 Or Val(grd.Item(2, line).Value) = 0 Then Exit For
            test_seq_str = test_seq_str & Str(Val(grd.Item(0, line).Value)) & ","
            test_seq_str = test_seq_str & Str(Val(grd.Item(1, line).Value)) & ","
            test_seq_str = test_seq_str & Str(Val(grd.Item(2, line).Value)) & ";"
            ' Record cycles are taken as typed, while speeds go through Val and Str; both lists
            ' end each entry with ";".
            new_multi_test = new_multi_test & grd.Item(2, line).Value & ";"
            new_target_speeds = new_target_speeds & Str(Val(grd.Item(0, line).Value)) & ";"
        Next line
        ' Stored first, then the test_seq array is rebuilt from the new string.
        SaveSetting(app_name, "profiles", "test_seq", test_seq_str)
        LoadTestSeqToArray()
    End Sub

    Private Sub cmdEmpezar_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEmpezar.Click
        Empezar()
    End Sub
    Public Sub Empezar()
        ' A RowCount below 2 means only the placeholder row exists.
        If grd.RowCount < 2 Then
            MsgBox("Please fill the Test Sequence List", MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        ' Cleared before hiding, so a later close does not stop the data transfer.
        abortar = False
        UpdateVariables()
        Me.Hide()
    End Sub

    Private Sub btnZero_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnZero.Click
        ' The present raw reading of channel 1 becomes the load-cell zero. It is stored as
        ' ch01_zero and sent to the device before the scales are recomputed.
        loadcell_zero = COMM_Get_CH_Raw(1)
        SaveSetting(app_name, "channels", "ch01_zero", Str(loadcell_zero))
        SendCommand(CMD_LC_ZERO, loadcell_zero)
        SetDataScales()
    End Sub

    Private Sub btnRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        UpdateVariables()
    End Sub

    Private Sub grd_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles grd.CurrentCellChanged
    End Sub

    ''' <summary>
    ''' These defaults let a row given only a speed pass the zero check in UpdateTestSequence.
    ''' </summary>
    Private Sub grd_UserAddedRow(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowEventArgs) Handles grd.UserAddedRow
        e.Row.Cells("wait").Value = 1
        e.Row.Cells("record").Value = 3
    End Sub

    Private Sub ActualizaVelocidad()

        ' A zero speed turns the speed test off. Every UpdateVariables call therefore stops the
        ' machine unless a speed, temperature or max speed test is running.
        If last_speed_UU = 0 Then vel_test = False
        If vel_test Then
            ' The speed is read from the text box, not from last_speed_UU.
            UpdateSpeed(Val(txtSpeed.Text))
        ElseIf Not test_temp And Not max_speed_test_ongoing Then
            StopMachine()
        End If
    End Sub

    Private Sub txtSpeed_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSpeed.Validated
        ActualizaVelocidad()
    End Sub

    Private Sub txtStroke_Validated(ByVal sender As Object, ByVal e As System.EventArgs)
        ActualizaVelocidad()
    End Sub

    Private Sub optSpeed0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ActualizaVelocidad()
    End Sub

    Private Sub optSpeed1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ActualizaVelocidad()
    End Sub

    Private Sub cmdRun_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSpeedTest.Click

        If Not vel_test Then  'Activar velocidad
            vel_test = True
            ' If the box holds 0, ActualizaVelocidad clears vel_test and stops the machine, and
            ' the early exit leaves the button unchanged.
            last_speed_UU = Val(txtSpeed.Text)
            ActualizaVelocidad()
            If Not vel_test Then Exit Sub
            cmdSpeedTest.Text = "Stop"
            cmdSpeedTest.BackColor = Color.Red
        Else              'Apagar velocidad
            StopTests()
        End If

    End Sub

    Private Sub cmdSpringTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSpringTest.Click

        ' The form is hidden and disabled and the timer paused while the dialog is modal. The
        ' updated spring values are then shown with three decimals.
        frmSpringTest_ = New frmSpringTest

        Me.Visible = False
        Me.Enabled = False
        tmrRPM.Enabled = False
        frmSpringTest_.ShowDialog()

        txtSpringOffset.Text = Format(ToUserUnits(latest_spring_offset, UT.FORCE), "0.000")
        txtSpringSlope.Text = Format(ToUserUnits(latest_spring_slope, UT.SLOPE), "0.000")
        ToolTip1.SetToolTip(iconSpringInfo, msg(204) & Chr(13) & Chr(10) & spring_test_date.ToString)


        tmrRPM.Enabled = True
        Me.Enabled = True
        Me.Visible = True
        ' Dropped after the dialog closes, so addSample can only reach an open dialog.
        frmSpringTest_ = Nothing

    End Sub

    Private Sub cmdAddProfile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAddProfile.Click
        NewProfile()
    End Sub

    Private Sub cmdRemoveProfile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRemoveProfile.Click

        ' Asks for confirmation, then removes the profile from both lists and saves. It then
        ' selects the first remaining profile, or clears the selection and the sequence when none
        ' is left.
        If cmbProfiles.Items.Count > 0 And selected >= 0 Then
            If MsgBox("Are you sure to remove profile '" & cmbProfiles.Items(selected) & "'?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Profiles") = MsgBoxResult.Yes Then
                cmbProfiles.Items.RemoveAt(selected)
                ' Collection.Remove with an integer removes by one-based position, matching combo
                ' index selected.
                profiles.Remove(selected + 1)
                SaveProfiles()
                If cmbProfiles.Items.Count > 0 Then
                    cmbProfiles.SelectedIndex = 0
                    selected = 0
                    test_seq_str = profiles.Item(selected + 1)
                Else
                    cmbProfiles.SelectedIndex = -1
                    cmbProfiles.Text = ""
                    selected = -1
                    test_seq_str = ""
                End If
                LoadTestSeqToGrid()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Saves the profiles as they stand, then loads the chosen profile into grd. cargando keeps the
    ''' grid handlers from writing it straight back.
    ''' </summary>
    Private Sub cmbProfiles_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbProfiles.SelectedIndexChanged

        If cmbProfiles.Items.Count > 0 And cmbProfiles.SelectedIndex >= 0 Then
            selected = cmbProfiles.SelectedIndex
            SaveSetting(app_name, "profiles", "selected", selected)
            SaveProfiles()
            cargando = True
            test_seq_str = profiles.Item(selected + 1)
            LoadTestSeqToGrid()
            cargando = False
        End If
    End Sub

    ''' <summary>
    ''' Renames the current profile to the typed text and stores the grid's sequence as its value.
    ''' </summary>
    Private Sub cmbProfiles_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbProfiles.Validated
        If cargando Then Exit Sub
        If cmbProfiles.Items.Count > 0 And selected >= 0 Then
            cmbProfiles.Items.Item(selected) = sender.text
            UpdateTestSequence()
            ' The new string goes in before the old one, which moves to selected + 2 and is
            ' removed. With selected 0, the new string goes in at position 1 and the old one is
            ' removed from position 2.
            profiles.Add(test_seq_str, , selected + 1)
            profiles.Remove(selected + 2)
            SaveProfiles()
        End If
    End Sub
    ' Mono stores a typed value after CellValidated, so the edit is taken again at CellEndEdit.
    Private Sub grd_CellValidated(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grd.CellValidated, grd.CellEndEdit
        If cargando Then Exit Sub
        UpdateTestSequence()
        If cmbProfiles.Items.Count > 0 And selected >= 0 Then
            ' Same in-place replacement as in cmbProfiles_Validated, keeping profiles in step with
            ' the combo.
            profiles.Add(test_seq_str, , selected + 1)
            profiles.Remove(selected + 2)
            SaveProfiles()
        End If
    End Sub

    ''' <summary>
    ''' Each stored profile is "name|sequence"; the name goes to the combo and the string to the
    ''' collection.
    ''' </summary>
    Private Sub LoadProfiles()

        Dim profile As String
        Dim num_profiles As Integer
        Dim i As Integer

        num_profiles = GetSetting(app_name, "profiles", "number", 0)
        selected = GetSetting(app_name, "profiles", "selected", 0)
        cmbProfiles.Items.Clear()
        For i = 0 To num_profiles - 1
            profile = GetSetting(app_name, "profiles", "profile_" & i)
            cmbProfiles.Items.Add(parse(profile, "|"))
            profiles.Add(profile)
        Next i

        ' A stored index is applied only when in range. Setting it raises SelectedIndexChanged,
        ' which loads that profile into grd.
        If num_profiles > 0 And selected >= 0 And selected < num_profiles Then cmbProfiles.SelectedIndex = selected
        ' With no stored profiles, one empty profile is created at once.
        If num_profiles = 0 Then NewProfile()
    End Sub

    Private Sub NewProfile()

        ' The count before adding is the new index; with two profiles the new one is index 2,
        ' named "PROFILE 3". Selecting it loads its empty sequence through SelectedIndexChanged.
        selected = cmbProfiles.Items.Count
        profiles.Add("")
        cmbProfiles.Items.Add("PROFILE " & selected + 1)
        cmbProfiles.SelectedIndex = selected
        cmbProfiles.Focus()
        SaveProfiles()

    End Sub

    ''' <summary>
    ''' Rewrites the whole features key from grdFeatures and builds test_comment as "name:
    ''' description" lines. When filename generation is on, it also sets the test name from the
    ''' checked descriptions.
    ''' </summary>
    Private Sub SaveFeatures()
        Dim feature_name As String
        Dim k As Integer
        Dim cmd As Integer
        Dim feature_desc, feature_str As String
        Dim i As Integer
        Dim saved As Integer

        If cargando Then Exit Sub


        ' Deleting the key may fail when it does not exist yet; the error is ignored.
        On Error Resume Next
        DeleteSetting(app_name, "features")
        On Error GoTo 0
        test_comment = ""
        SaveSetting(app_name, "features", "generate_filename", chkGenerateFilename.Checked)
        For k = 0 To grdFeatures.Rows.Count - 1
            feature_name = grdFeatures.Rows(k).Cells(0).Value
            feature_desc = grdFeatures.Rows(k).Cells(1).Value
            ' An empty check cell counts as 0.
            cmd = IIf(grdFeatures.Rows(k).Cells(2).Value, 1, 0)
            If feature_name <> "" Then
                ' Keys stay consecutive, as LoadFeaturesGrid stops at the first missing one.
                SaveSetting(app_name, "features", "feature" & saved, feature_name & "|" & feature_desc & "|" & cmd)
                saved += 1
                test_comment = test_comment & feature_name & ": " & feature_desc & vbCrLf
                If cmd Then
                    feature_str = feature_str & feature_desc & "_"
                End If
            End If
        Next k
        ' For example, with test_Name "ABC_001" and checked descriptions "Acme" and "X1", the
        ' "_001" suffix is kept and the name becomes "ACME_X1_001". Only the text box changes;
        ' test_Name follows at the next UpdateVariables.
        If chkGenerateFilename.Checked Then
            i = Len(test_Name)
            If i > 4 Then
                If Mid(test_Name, i - 3, 1) = "_" Then feature_str = feature_str & Mid(test_Name, i - 2, 3)
            End If
            txtTestName.Text = UCase(feature_str)

        End If

    End Sub

    ''' <summary>
    ''' Writes the count and each profile as "name|sequence".
    ''' </summary>
    Private Sub SaveProfiles()

        Dim i As Integer

        SaveSetting(app_name, "profiles", "number", cmbProfiles.Items.Count)
        For i = 0 To cmbProfiles.Items.Count - 1
            SaveSetting(app_name, "profiles", "profile_" & i,
                        CStr(cmbProfiles.Items(i)) & "|" & profiles.Item(i + 1))
        Next i

        On Error Resume Next
        ' After the loop i equals the count, so this deletes the one key past the end. Going from
        ' 3 to 2 profiles removes profile_2.
        DeleteSetting(app_name, "profiles", "profile_" & i)
        On Error GoTo 0

    End Sub
    Public Sub addSample(ByRef cont As Long)
        frmSpringTest_.addSample(cont)
    End Sub

    Private Sub txtSpringOffset_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSpringOffset.Validated
        ' Typed values are in user units and stored in system units.
        latest_spring_offset = ToSystemUnits(Val(txtSpringOffset.Text), UT.FORCE)
    End Sub

    Private Sub txtSpringSlope_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSpringSlope.Validated
        latest_spring_slope = ToSystemUnits(Val(txtSpringSlope.Text), UT.SLOPE)
    End Sub

    Private Sub grdFeatures_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdFeatures.CellContentClick

    End Sub

    Private Sub grdFeatures_CellValidated(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdFeatures.CellValidated
        If cargando Then Exit Sub
        SaveFeatures()
    End Sub

    ''' <summary>
    ''' Sends PWM 0 with no check of e.Cancel, so even a close that frmData_Closing turns into a
    ''' hide sends it.
    ''' </summary>
    Private Sub frmData_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        SendCommand(CMD_PWM, 0)
    End Sub
    Private Sub grdFeatures_CurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles grdFeatures.CurrentCellDirtyStateChanged
        If cargando Then Exit Sub
        ' Only the fourth row commits and saves as soon as it is edited; other rows save on
        ' CellValidated.
        If grdFeatures.CurrentRow.Index = 3 Then
            grdFeatures.CommitEdit(DataGridViewDataErrorContexts.Commit)
            SaveFeatures()
        End If
    End Sub

    Private Sub cmdCalibrateMax_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCalibrateMax.Click

        If max_speed_test_ongoing = False Then
            If MsgBox("This Test will set the motor to 50% of MAX SPEED to calibrate the PWM output with respect the final speed." & vbCrLf & vbCrLf & "Do you want to continue?", MsgBoxStyle.OkCancel Or MsgBoxStyle.Question) = MsgBoxResult.Cancel Then
                Exit Sub
            End If

            ' Resets the calibration counters and sends PWM 512 directly; progress is then checked
            ' by CheckSpeedTest on each timer peak.
            max_speed_test_ongoing = True
            max_speed_detected_ms = 0
            max_speed_loops = 0
            min_loops = 0
            modulo.SendCommand(CMD_PWM, 512)
            cmdCalibrateMax.Text = msg(147)
        Else
            StopMaxSpeedtest()
        End If
    End Sub

    ''' <summary>
    ''' Ignores the first 10 peak checks, then tracks the rising maximum. Once the maximum is above
    ''' 100, four checks in a row without a rise end the test; for example, 250, 248, 250, 249, 250
    ''' raises max_speed_loops from 1 to 4.
    ''' </summary>
    Private Sub CheckSpeedTest()
        If max_speed_test_ongoing Then
            If min_loops < 10 Then
                min_loops += 1
                Exit Sub
            End If

            If state_machine.max_peak_speed > max_speed_detected_ms Then 'El movil se sigue moviendo

                max_speed_detected_ms = state_machine.max_peak_speed
                max_speed_loops = 0
            ElseIf max_speed_detected_ms > 100 Then
                max_speed_loops += 1
                If max_speed_loops > MAX_LOOPS Then 'El movil llevaba varias vueltas sin moverse

                    StopMaxSpeedtest()
                End If
            End If

        End If
    End Sub

    Private Sub StopMaxSpeedtest()

        max_speed_test_ongoing = False
        modulo.StopMachine()
        cmdCalibrateMax.Text = "Calibrate"
        ' Only a test ended by reaching the plateau offers the value; a manual stop leaves
        ' max_speed_loops at MAX_LOOPS or below.
        If max_speed_loops > MAX_LOOPS Then
            If MsgBox("Detected VFD Max Speed was: " & myFormat(max_speed_detected_ms, 1) & vbCrLf & "Do you want to use this value?", MsgBoxStyle.Question Or MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
                ' Dividing by 0.5 doubles the reading; 1.2 becomes 2.4.
                vfd_maxspeed_ms = max_speed_detected_ms / 0.5
            End If

        End If
    End Sub

    Private Sub chkGenerateFilename_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkGenerateFilename.CheckedChanged
        ' The name box can be edited only while generation is off, and is greyed while it is on.
        txtTestName.Enabled = chkGenerateFilename.Checked = False
        txtTestName.BackColor = IIf(chkGenerateFilename.Checked, SystemColors.ButtonFace, SystemColors.Window)

        SaveFeatures()
    End Sub

    Private Sub txtTestName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTestName.TextChanged

    End Sub

    Private Sub grd_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles grd.KeyDown
        Dim index As Integer
        If e.KeyCode = Windows.Forms.Keys.Insert Then
            index = grd.CurrentRow.Index
            ' Insert adds a blank row above the current one; a double-click does the same.
            grd.Rows.Insert(index, 1)

        End If

    End Sub

    Private Sub grd_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles grd.KeyPress


    End Sub

    Private Sub grd_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles grd.MouseDoubleClick
        Dim index As Integer
        index = grd.CurrentRow.Index
        grd.Rows.Insert(index, 1)

    End Sub

    Private Sub grd_UserDeletedRow(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowEventArgs) Handles grd.UserDeletedRow
        ' Mono's Rows.Clear in LoadTestSeqToGrid raises it too.
        If cargando Then Exit Sub
        UpdateTestSequence()
    End Sub

    Private Sub btnTempTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTempTest.Click

        ' Resets the cycle count and sends PWM 512 directly. While test_temp is set,
        ' ActualizaVelocidad does not stop the machine.
        If test_temp = False Then  'Activar velocidad
            test_temp = True
            temp_cycles = 0
            txtCycles.BackColor = Color.Gray
            txtCycles.Text = 0
            btnTempTest.BackColor = Color.Red
            btnTempTest.Text = "Stop"
            SendCommand(CMD_PWM, 512)

        Else  'Apagar velocidad
            StopTests()
        End If


    End Sub

    ''' <summary>
    ''' Stops whichever of the speed and temperature tests is active and restores its button,
    ''' calling StopMachine once for each. The max-speed calibration is not touched.
    ''' </summary>
    Public Sub StopTests()

        If vel_test = True Then
            vel_test = False
            modulo.StopMachine()
            cmdSpeedTest.Text = "Test"
            cmdSpeedTest.BackColor = Color.Green
        End If

        If test_temp Then
            test_temp = False
            modulo.StopMachine()
            btnTempTest.BackColor = Color.Green
            btnTempTest.Text = "Temp Test"
            txtCycles.BackColor = Color.Green
        End If

    End Sub

End Class
