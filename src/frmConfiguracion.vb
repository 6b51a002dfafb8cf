' Edits the analyzer's settings in a dialog. Load copies shared module variables into the
' controls, and the accept button copies them back, rescales channel 0, stops the machine and
' closes the form. Some changes take effect at once: picking a port reopens it, changing the
' thermocouple offset sends it to the device, and colour choices are written to the application
' settings as hex. While the controls are being filled, the cargando flag stops port validation
' from reopening the port. Two test buttons start and stop the motor, and the timer shows live
' speed and, during calibration, the pot positions.
Option Strict Off
Option Explicit On
Imports System.IO.Ports

Friend Class frmConfiguracion
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' True while code fills controls; cmbCOM_Validated checks it so programmatic changes don't
	''' reopen the port.
	''' </summary>
	Dim cargando As Boolean
	
	Private Sub frmConfiguracion_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Dim ficheros As String
		Dim puertos() As String
		
		Dim n As Integer
		Dim puerto As Integer
		
		ChangeLanguage(Me)
		
		cargando = True
		
		txtDyno.Text = dyno_name
		pestaña.SelectedIndex = 0
		
		pestaña.TabPages.Item(0).Text = msg(5) 'Maquina
		pestaña.TabPages.Item(1).Text = msg(42) 'opciones
		pestaña.TabPages.Item(2).Text = msg(39) 'colores
		
		' Obtenemos lista de puertos disponibles en PC
		puertos = System.IO.Ports.SerialPort.GetPortNames
		
		' -1 is VB's True, so the next test always passes and TCP0 is always item 0 of cmbCOM.
		enable_simul = -1
		
		If enable_simul Then
			' Si está activado el modo simulador se puede seleccionar COM0 que
			' es el acceso a la simulacion por TCP
			cmbCOM.Items.Add("TCP0")
		End If
		' A stored port of 0 maps to the TCP0 entry at index 0.
		If modulo.puerto = 0 And cmbCOM.Items.Count > 0 Then
			cmbCOM.SelectedIndex = 0
		End If
		
		For n = 0 To UBound(puertos)
			cmbCOM.Items.Add(puertos(n))
			
			' As frmAuto reads them: "COM7" gives 7, "TCP0" gives 0 and "/dev/ttyS0" gives 1.
			puerto = frmAuto.PortNumber(puertos(n))
			If puerto = modulo.puerto Then
				' Offset by one because TCP0 sits at index 0, so port list entry n is combo item n
				' + 1.
				cmbCOM.SelectedIndex = n + 1
			End If
		Next 
		
		' Dir with a pattern starts the file listing, bare Dir returns the next match, and "" ends
		' the loop.
		ficheros = Dir(appdir & "\*.lan")
		Do While ficheros <> ""
			' Strips the four-character ".lan" extension, so "English.lan" is listed as "English".
			ficheros = Microsoft.VisualBasic.Left(ficheros, Len(ficheros) - 4)
			cmbIdioma.Items.Add(ficheros)
			ficheros = Dir
		Loop 
		
		Me.Frame1.Text = "ShockAnalyzer-1 V2.1.5"
		
		txtSensorLength.Text = Str(sensor_length)
		
		txtTCcold.Text = Str(tc_cold_level)
		txtTCwarning.Text = Str(tc_warning_level)
		txtTChazard.Text = Str(tc_hazard_level)
		txtTDC.Text = Format(state_machine.pot_pos_max, "0.0")
		txtMiddle.Text = Format(state_machine.pot_pos_mid, "0.0")
		txtBDC.Text = Format(state_machine.pot_pos_min, "0.0")
		
		txtMaxRPM.Text = Str(vfd_maxspeed_ms)
		txtMinPWM.Text = Str(min_PWM)
		txtMaxLength.Text = Str(maxLengthTime)
		' Stored unit indexes are used only when the combo has that many entries; otherwise no
		' selection is made.
		If unitsForce < cmbForce.Items.Count Then cmbForce.SelectedIndex = unitsForce
		If unitsVel < cmbVel.Items.Count Then cmbVel.SelectedIndex = unitsVel
		If unitsTemp < cmbTemp.Items.Count Then cmbTemp.SelectedIndex = unitsTemp
		
		chkApaisado.CheckState = IIf(apaisado, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
		chkTemperature.CheckState = IIf(print_temperature, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
		chkprint_colors.CheckState = IIf(color_print, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
		chkAutoSave.CheckState = IIf(autosave, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
		
		optScreenshot.Checked = (report_type = 0)
		optDetailed.Checked = (report_type = 1)
		
		optMaximum.Checked = (peak_max = PEAK_MAX_TYPE.PM_MAXIMUM)
		optEvery.Checked = (peak_max = PEAK_MAX_TYPE.PM_TURN)
		
		txtThickness.Text = Str(thickness)
		
		' IndexOf returns -1 for a language not in the list, which leaves nothing selected. When
		' this changes the index, cmbIdioma_SelectedIndexChanged fires and reloads the language.
		cmbIdioma.SelectedIndex = cmbIdioma.Items.IndexOf(idioma)
		
		
		For n = -5 To 5
			cmbOffset.Items.Add(n)
		Next n
		' Items run from -5 to 5, so index = offset + 5 (offset -2 gives index 3). An offset
		' outside that range makes the assignment throw. Changing the index also fires
		' cmbOffset_SelectedIndexChanged, which sends the offset to the device during load.
		cmbOffset.SelectedIndex = thermocouple_offset + 5
		
		txtFilter.Text = Str(state_machine.filter_size)
		txtLoadCellDelay.Text = Str(state_machine.load_cell_delay)
		txtPeakThreshold.Text = Str(state_machine.loop_peak_threshold)
		
		chkShowZeroFPV.CheckState = view.show_zero_point_PFV
		chkShowCirclesPFV.CheckState = view.show_circles_PFV
		chkChangeDir.CheckState = enable_change_dir
		chkWaitStableSpeed.CheckState = wait_stable_speed
		
		cargando = False
		
		' Send errors are swallowed so the dialog still opens when no port is connected.
		Try
			COMM_Output("&")
		Catch ex As Exception
			
		End Try
		
	End Sub
	
	Private Sub cmdAceptar_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAceptar.Click
		
		' An empty name falls back to the default before it is stored.
		If txtDyno.Text = "" Then
			txtDyno.Text = "ShockAnalyzer-1"
		End If
		dyno_name = txtDyno.Text
		sensor_length = Val(txtSensorLength.Text)
		
		tc_cold_level = Val(txtTCcold.Text)
		tc_warning_level = Val(txtTCwarning.Text)
		tc_hazard_level = Val(txtTChazard.Text)
		' The per-count scale of channel 0 comes from the sensor length, so it is recomputed
		' whenever the settings are accepted.
		state_machine.ch_scale(0) = sensor_length / POT_ADC_RESOLUTION
		state_machine.filter_size = Val(txtFilter.Text)
		state_machine.load_cell_delay = Val(txtLoadCellDelay.Text)
		state_machine.loop_peak_threshold = Val(txtPeakThreshold.Text)
		
		view.show_zero_point_PFV = chkShowZeroFPV.CheckState
		view.show_circles_PFV = chkShowCirclesPFV.CheckState
		wait_stable_speed = chkWaitStableSpeed.CheckState
		enable_change_dir = chkChangeDir.CheckState
		
		idioma = cmbIdioma.Text
		unitsForce = cmbForce.SelectedIndex
		unitsVel = cmbVel.SelectedIndex
		unitsTemp = cmbTemp.SelectedIndex
		
		' If neither option is checked, peak_max keeps its previous value.
		If optMaximum.Checked Then peak_max = PEAK_MAX_TYPE.PM_MAXIMUM
		If optEvery.Checked Then peak_max = PEAK_MAX_TYPE.PM_TURN
		
		apaisado = chkApaisado.CheckState
		print_temperature = chkTemperature.CheckState
		tabla = 0
		color_print = chkprint_colors.CheckState
		maxLengthTime = Val(txtMaxLength.Text)
		' Val gives 0 for non-numeric text, so "abc" or "10" both become the 30 floor.
		If maxLengthTime < 30 Then
			maxLengthTime = 30
		End If
		autosave = chkAutoSave.CheckState
		
		thickness = Val(txtThickness.Text)
		vfd_maxspeed_ms = Val(txtMaxRPM.Text)
		min_PWM = Val(txtMinPWM.Text)
		
		report_type = IIf(optDetailed.Checked, 1, 0)
		
		' The machine is stopped before closing so that any test run started from this form does
		' not keep going.
		StopMachine()
		
		Me.Close()
		
	End Sub
	
	' Valida las teclas ESCAPE y RETURN del formulario
	Private Sub frmConfiguracion_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
		Dim KeyCode As Short = eventArgs.KeyCode
		
		' Escape closes without copying the fields back. Colours and port or offset changes have
		' already been applied by their own handlers.
		If KeyCode = System.Windows.Forms.Keys.Escape Then
			StopMachine()
			Me.Close()
		ElseIf KeyCode = System.Windows.Forms.Keys.Enter Then 
			' Enter is turned into Tab, which moves focus to the next control.
			System.Windows.Forms.SendKeys.Send(vbTab)
		End If
	End Sub
	
	
    Private Sub pestaña_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles pestaña.SelectedIndexChanged
        Static lastSelectedIndex As Short = pestaña.SelectedIndex
		
		' Ignores tab changes made before the form is shown. As a result, the colour grid is built
		' on the first visible tab change, not during Load.
		If Not Me.Visible Then Exit Sub
		
		CargarGridColores()
		lastSelectedIndex = pestaña.SelectedIndex
		
	End Sub
	
	Private Sub CargarGridColores()
		
		' The columns are built once. Their keys "n", "1" and "2" are the names IdiomaGrid
		' relabels.
		If grd.Columns.Count = 0 Then
			grd.Columns.Add("n", "Ensayo")
			grd.Columns.Add("1", "Fuerza")
			grd.Columns.Add("2", "Velocidad")
			
			IdiomaGrid()
			
			grd.EditMode = DataGridViewEditMode.EditProgrammatically
			grd.AllowUserToDeleteRows = False
			grd.AllowUserToAddRows = False
			grd.SelectionMode = DataGridViewSelectionMode.CellSelect
			grd.Rows.Add(8)
			Dim lin As Short
			For lin = 1 To 8
				With grd.Rows(lin - 1)
					.Cells(0).Value = Str(lin)
					' The mask keeps the low 24 bits of the stored value, e.g. &H12345678 becomes
					' &H345678, before it is turned into a Color.
					.Cells(1).Style.BackColor = ColorTranslator.FromOle(ColorCanal(lin - 1, 0) And &HFFFFFF)
					.Cells(2).Style.BackColor = ColorTranslator.FromOle(ColorCanal(lin - 1, 1) And &HFFFFFF)
				End With
			Next 
		End If
		' The three colour boxes are refreshed on every call, not only when the grid is first
		' built.
		txtBackground.BackColor = ColorTranslator.FromOle(CInt(background_color))
		txtDotLinesColour.BackColor = ColorTranslator.FromOle(CInt(dotlines_color))
		txtTempColor.BackColor = ColorTranslator.FromOle(CInt(temp_color))
		
	End Sub
	
	Private Sub txtMaxLength_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtMaxLength.KeyPress
		Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
		' Only character code 0 is discarded. Every other key reaches the text box.
		If KeyAscii = 0 Then
			eventArgs.Handled = True
		End If
	End Sub
	
	Private Sub GrabarColor()
		
		Dim n As Short
		' Row n of the grid supplies colores(n, *), so the grid needs at least UBound(colores, 1)
		' rows. With an upper bound of 8, rows 0 to 7 are read.
		For n = 0 To UBound(colores, 1) - 1
			colores(n, 0) = ColorTranslator.ToOle(grd.Rows(n).Cells(1).Style.BackColor)
			colores(n, 1) = ColorTranslator.ToOle(grd.Rows(n).Cells(2).Style.BackColor)
			
			' Keys are zero-padded: row 3 saves force as "color03" and speed as "1color03".
			Dim p As String = "color" & Format(n, "00")
			SaveSetting(app_name, "color", p, Hex(colores(n, 0)))
			SaveSetting(app_name, "color", "1" & p, Hex(colores(n, 1)))
		Next 
		
	End Sub
	
	Private Sub txtLoadCellDelay_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtLoadCellDelay.Validated
		' Clamps the delay to 0..100 when focus leaves; "150" becomes "100". Non-numeric text is
		' left as is and reads as 0 on accept.
		If Val(txtLoadCellDelay.Text) > 100 Then
			txtLoadCellDelay.Text = "100"
		ElseIf Val(txtLoadCellDelay.Text) < 0 Then 
			txtLoadCellDelay.Text = "0"
		End If
	End Sub
	
	Private Sub txtFilter_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFilter.Validated
		' Clamps the filter size to 0..50.
		If Val(txtFilter.Text) > 50 Then
			txtFilter.Text = "50"
		ElseIf Val(txtFilter.Text) < 0 Then 
			txtFilter.Text = "0"
		End If
	End Sub
	
	Private Sub txtPeakThreshold_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPeakThreshold.Validated
		' Clamps the threshold to 1..100, so 0 or a negative value becomes "1".
		If Val(txtPeakThreshold.Text) > 100 Then
			txtPeakThreshold.Text = "100"
		ElseIf Val(txtPeakThreshold.Text) < 1 Then 
			txtPeakThreshold.Text = "1"
		End If
	End Sub
	
	Private Sub cmbCOM_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbCOM.Validated
		If cargando = True Then Exit Sub
		
		' The combo text ("COM7", "TCP0", ...) is turned into a port number, and that port is
		' reopened at once, without waiting for accept.
		puerto = frmAuto.PortNumber(cmbCOM.SelectedItem)
		
		state_machine.OpenPort(puerto, False)
	End Sub
	Private Sub grd_CellDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grd.CellDoubleClick
		
		' Column 0 holds the test number, not a colour, and row -1 is the header.
		If e.ColumnIndex = 0 Or e.RowIndex < 0 Then Exit Sub
		
		Dim celda As DataGridViewCell = grd.Rows(e.RowIndex).Cells(e.ColumnIndex)
		Dim dialog1 As New ColorDialog
		dialog1.Color = celda.Style.BackColor
		
		
		' Cancelling leaves the cell colour unchanged and saves nothing.
		If dialog1.ShowDialog() <> DialogResult.OK Then Exit Sub
		
		celda.Style.BackColor = dialog1.Color
		celda.Selected = False
		dialog1 = Nothing
		
		' Every row is saved again, not only the edited cell.
		Call GrabarColor()
		
	End Sub
	
	' Actualiza los valores de los controles
	Public Sub Actualizar(ByVal key As String, ByVal dato As Long)
		' Called from outside the form to push a device value into the controls. Keys other than
		' "T" and "X" are ignored.
		cargando = True
		Select Case key
			Case "T"
				' The items are boxed Integers, so CInt is needed for SelectedItem to find a
				' match. The resulting index change re-sends the offset through
				' cmbOffset_SelectedIndexChanged.
				cmbOffset.SelectedItem = CInt(dato)
				cmbOffset.Enabled = True
			Case "X"
				txtSensorLength.Text = dato
		End Select
		cargando = False
	End Sub
	
	Private Sub txtThickness_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtThickness.Validated
		If Val(txtThickness.Text) < 1 Then
			txtThickness.Text = 1
		End If
	End Sub
	
	Private Sub cmdTestMax_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTestMax.Click
		' The caption holds the state: while it shows msg(146) the motor is idle and a click
		' starts it at MAX_PWM. Any other caption means a click stops it.
		If cmdTestMax.Text = msg(146) Then
			UpdateRPMbox(True)
			SendCommand(CMD_PWM, MAX_PWM)
			cmdTestMax.Text = msg(147)
			cmdTestMax.BackColor = Color.Red
		Else
			StopMachine()
			cmdTestMax.Text = msg(146)
			cmdTestMax.BackColor = Color.Green
			UpdateRPMbox(False)
		End If
	End Sub
	
	Private Sub cmdTestMin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTestMin.Click
		' Same toggle, but it runs at the typed minimum PWM and starts calibration, which Timer1
		' reflects into the TDC, middle and BDC boxes.
		If cmdTestMin.Text = msg(146) Then
			UpdateRPMbox(True)
			SendCommand(CMD_PWM, Val(txtMinPWM.Text))
			cmdTestMin.Text = msg(147)
			cmdTestMin.BackColor = Color.Red
			state_machine.StartCalibration()
		Else
			StopMachine()
			cmdTestMin.Text = msg(146)
			cmdTestMin.BackColor = Color.Green
			UpdateRPMbox(False)
			state_machine.StopCalibration()
		End If
	End Sub
	
	Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
		txtRPMConf.Text = myFormat(state_machine.speed_RPM, 2)
		txtSpeedConf.Text = myFormat(ToUserUnits(state_machine.max_peak_speed, UT.VEL), 2)
		' Resetting after each display means the box shows the peak speed since the previous tick.
		state_machine.max_peak_speed = 0
		If state_machine.calibrating_machine Then
			txtTDC.Text = Format(state_machine.pot_pos_max, "0.0")
			txtMiddle.Text = Format(state_machine.pot_pos_mid, "0.0")
			txtBDC.Text = Format(state_machine.pot_pos_min, "0.0")
		End If
	End Sub
	
	Private Sub UpdateRPMbox(ByVal estado As Boolean)
		lblSpeedConf.Visible = estado
		txtSpeedConf.Visible = estado
		lblRPMConf.Visible = estado
		txtRPMConf.Visible = estado
		
		' The value sent depends on the flag: showing the boxes sends CMD_RUN and hiding them
		' sends CMD_STOP. On the stop path this follows StopMachine.
		COMM_Output(IIf(estado, CMD_RUN, CMD_STOP))
	End Sub
	
	Private Sub cmbIdioma_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbIdioma.SelectedIndexChanged
		idioma = cmbIdioma.Text
		' Reloads the message table, relabels every control, then relabels the grid headers, which
		' ChangeLanguage does not cover.
		LoadLanguage()
		ChangeLanguage(Me)
		IdiomaGrid()
	End Sub
	
	Private Sub IdiomaGrid()
		' Returns early when the grid has not been built yet. CargarGridColores calls this again
		' once it creates the columns.
		If grd.Columns.Count = 0 Then Exit Sub
		grd.Columns("n").HeaderText = msg(31)
		grd.Columns("1").HeaderText = msg(57)
		grd.Columns("2").HeaderText = msg(16)
	End Sub
	
	Private Sub txtBackground_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtBackground.MouseClick
		Dim dialog1 As New ColorDialog
		dialog1.Color = txtBackground.BackColor
		
		If dialog1.ShowDialog() <> DialogResult.OK Then Exit Sub
		
		txtBackground.BackColor = dialog1.Color
		' The colour is stored as an OLE value and saved at once as hex under "background";
		' accepting the dialog is not needed.
		background_color = ColorTranslator.ToOle(dialog1.Color)
		dialog1 = Nothing
		SaveSetting(app_name, "color", "background", Hex(background_color))
	End Sub
	
	Private Sub txtDotLinesColour_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtDotLinesColour.MouseClick
		Dim dialog1 As New ColorDialog
		dialog1.Color = txtDotLinesColour.BackColor
		
		If dialog1.ShowDialog() <> DialogResult.OK Then Exit Sub
		
		txtDotLinesColour.BackColor = dialog1.Color
		' Saved at once under "dotline".
		dotlines_color = ColorTranslator.ToOle(dialog1.Color)
		dialog1 = Nothing
		SaveSetting(app_name, "color", "dotline", Hex(dotlines_color))
	End Sub
	
	Private Sub txtTempColor_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtTempColor.MouseClick
		Dim dialog1 As New ColorDialog
		dialog1.Color = txtTempColor.BackColor
		
		If dialog1.ShowDialog() <> DialogResult.OK Then Exit Sub
		
		txtTempColor.BackColor = dialog1.Color
		' Saved at once under "temperature".
		temp_color = ColorTranslator.ToOle(dialog1.Color)
		dialog1 = Nothing
		SaveSetting(app_name, "color", "temperature", Hex(temp_color))
	End Sub
	
	Private Sub cmbOffset_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbOffset.SelectedIndexChanged
		Dim offset As Integer
		thermocouple_offset = Val(cmbOffset.Text)
		offset = thermocouple_offset
		If offset < 0 Then
			' A negative offset is sent as its two's-complement byte, e.g. -3 becomes 253. Values
			' from 0 to 5 are sent unchanged.
			offset = 256 + offset
		End If
		SendCommand(CMD_T_OFFSET, offset)
	End Sub
End Class
