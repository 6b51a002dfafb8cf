''' <summary>
''' Exercises the setup windows reached from the main menu: configuration, the load-cell wizard,
''' login and password management, port detection and file-type registration. Each test checks that
''' a change reaches the globals, the grid and the stored settings. WithConfiguration queues a job
''' for when frmConfiguracion shows and then opens it, accepting the window afterwards if it is
''' still open. Message boxes are answered by Press callbacks queued before the click that raises
''' them, matched by their text where several appear.
''' </summary>
<Collection("program")>
Public Class SetupTests

    ''' <summary>
    ''' Opens the configuration from the menu and runs job in it once it shows.
    ''' </summary>
    Private Shared Sub WithConfiguration(ByVal job As Action(Of frmConfiguracion))
        Later(Function()
                  ' The callback returns False until the window exists and is shown.
                  If frmConfiguracion_ Is Nothing OrElse Not frmConfiguracion_.Visible Then Return False
                  Dim f As frmConfiguracion = frmConfiguracion_
                  Try
                      job(f)
                  Finally
                      ' The window is accepted even when the job throws, so the menu click can
                      ' finish.
                      If f.Visible Then f.cmdAceptar.PerformClick()
                  End Try
                  Return True
              End Function)
        Main.mnConfig.PerformClick()
    End Sub

    <Fact>
    Public Sub NewForceUnitReachesTheGridAndIsStored()
        Ui.Run(Sub()
                   Clear()
                   Imported("UNITS_A")
                   ' Index 0 is newtons. The unit must reach the str_force global, the Ften
                   ' header, the grid values and the stored units_force.
                   WithConfiguration(Sub(f) f.cmbForce.SelectedIndex = 0)
                   Assert.Equal("N", str_force)
                   Assert.Equal(msg(143) & " (N)", Main.grd.Columns("Ften").HeaderText)
                   Assert.Equal("492; 984", Cell(0, "Ften"))
                   Assert.Equal("0", GetSetting(app_name, "main", "units_force").Trim())
                   ' Index 1 redisplays the same two forces in the other unit, each with one
                   ' decimal.
                   WithConfiguration(Sub(f) f.cmbForce.SelectedIndex = 1)
                   Assert.Equal("50.2; 100.4", Cell(0, "Ften"))
               End Sub)
    End Sub

    <Fact>
    Public Sub TestMinRunsTheMachineAndCalibratesThePot()
        Ui.Run(Sub()
                   StopMachine()
                   ' A pot scale of 0.1 per count.
                   ch_scale(0) = 0.1F
                   SetDataScales()
                   ' The position filter starts from the readings of a transfer.
                   StartDataTransfer()
                   Pump(1)
                   StopDataTransfer()
                   ' A sensor longer than twice the pot's travel.
                   sensor_length = 160
                   WithConfiguration(Sub(f)
                                         ' The calibration runs while the window is open: the
                                         ' first click starts it and changes the caption to Stop,
                                         ' six pumps run the machine, and the second click ends
                                         ' it.
                                         f.txtMinPWM.Text = "150"
                                         f.txtSensorLength.Text = "102.3"
                                         f.cmdTestMin.PerformClick()
                                         Assert.Equal("Stop", f.cmdTestMin.Text)
                                         Assert.True(calibrating_machine)
                                         Pump(6)
                                         f.cmdTestMin.PerformClick()
                                         Assert.False(calibrating_machine)
                                     End Sub)
                   ' The stand-in's pot turns between 312 and 712 counts, 0.1 each.
                   Assert.InRange(pot_pos_max, 70.5F, 72)
                   Assert.InRange(pot_pos_min, 30.5F, 32)
                   Assert.InRange(pot_pos_mid, 50.5F, 52)
                   ' The maximum is stored with Str under the key pos_pos_max.
                   Assert.Equal(Str(pot_pos_max), GetSetting(app_name, "dyno", "pos_pos_max"))
                   Assert.Equal(0.1F, ch_scale(0), 3)
               End Sub)
    End Sub

    <Fact>
    Public Sub LoadCellCalibrationReachesTheReadings()
        Ui.Run(Sub()
                   StopMachine()
                   Later(Function()
                             ' The wizard is found among the open forms. False means that it has
                             ' not opened yet.
                             Dim f = Application.OpenForms.OfType(Of frmLoadCell).FirstOrDefault()
                             If f Is Nothing Then Return False
                             ' The wizard's own filter settles on the reading at rest.
                             Pump(5)
                             f.btnZero.PerformClick()
                             ' A zero 1000 counts below the reading stands for a 10 kg weight.
                             loadcell_zero -= 1000
                             ' The label is updated to the shifted zero, so the wizard calibrates
                             ' against it.
                             f.lblZero.Text = CStr(loadcell_zero)
                             f.btnNext.PerformClick()
                             f.txtWeight.Text = "10"
                             ' 10 kg over 1000 counts gives a scale of 10 / 1000 = 0.01 kg per
                             ' count.
                             f.btnCalibrate.PerformClick()
                             f.btnOK.PerformClick()
                             Return True
                         End Function)
                   Main.mnLoadCell.PerformClick()
                   Assert.InRange(ch_scale(1), 0.0098F, 0.0102F)
                   Assert.Equal(Str(loadcell_zero), GetSetting(app_name, "channels", "ch01_zero"))
                   StartDataTransfer()
                   Pump(1)
                   StopDataTransfer()
                   ' A fresh transfer with the new scale and zero must read the 10 kg.
                   Assert.InRange(ch_value(CHCELL), 9.0F, 11.0F)
               End Sub)
    End Sub

    <Fact>
    Public Sub PasswordsAreEnabledCheckedChangedAndDisabled()
        Ui.Run(Sub()
                   user = 0
                   ' Picks a level, types the password and presses OK, answering the message box
                   ' whose text is answer. If a refused login leaves the form open, Cancel closes
                   ' it so the menu click can finish.
                   Dim login = Sub(level As Integer, password As String, answer As String)
                                   Later(Function()
                                             Dim f = Application.OpenForms.OfType(Of frmLogin).FirstOrDefault()
                                             If f Is Nothing Then Return False
                                             f.cmbUserLevel.SelectedIndex = level
                                             f.txtPassword.Text = password
                                             Later(Function() Press("OK", answer))
                                             f.OK.PerformClick()
                                             If f.Visible Then f.Cancel.PerformClick()
                                             Return True
                                         End Function)
                                   Main.mnUsers.PerformClick()
                               End Sub
                   ' Enabling sets the default passwords.
                   Later(Function()
                             Dim f = Application.OpenForms.OfType(Of frmLogin).FirstOrDefault()
                             If f Is Nothing Then Return False
                             Later(Function() Press("Yes", msg(185)))
                             Later(Function() Press("OK", "Passwords are now enabled"))
                             ' Enabling is a confirmation and then a notice, both answered by the
                             ' queued presses.
                             f.cmdAdmin.PerformClick()
                             f.Cancel.PerformClick()
                             Return True
                         End Function)
                   Main.mnUsers.PerformClick()
                   Assert.True(passEnabled)
                   Assert.True(Main.cmdUsers.Visible)
                   ' A wrong password leaves user at 0. engineer at level 1 makes user 1, named by
                   ' msg(177).
                   login(1, "wrong", msg(180))
                   Assert.Equal(0S, user)
                   login(1, "engineer", msg(182))
                   Assert.Equal(1S, user)
                   Assert.Equal(msg(177), user_s(user))
                   ' The engineer's own password changes.
                   Dim change As New frmManagePasswords
                   change.Show()
                   Assert.Contains(msg(177), change.lblUserLogged.Text)
                   change.txtOldPass.Text = "engineer"
                   change.txtNewPass.Text = "damper" : change.txtNewPass2.Text = "damper"
                   Later(Function() Press("OK", msg(195)))
                   change.cmdChangePass.PerformClick()
                   ' Stored hashed, it still lets the engineer in.
                   Assert.DoesNotContain("damper", GetSetting(app_name, "admin", "engineer"))
                   user = 0
                   login(1, "damper", msg(182))
                   Assert.Equal(1S, user)
                   ' The administrator's default password still works, at level 2.
                   login(2, "administrator", msg(183))
                   Assert.Equal(2S, user)
                   Dim admin As New frmManagePasswords
                   admin.Show()
                   Later(Function() Press("Yes", msg(192)))
                   Later(Function() Press("OK", "disabled"))
                   ' Disabling must clear passEnabled and store "0".
                   admin.cmdDisablePasswords.PerformClick()
                   Assert.False(passEnabled)
                   Assert.Equal("0", GetSetting(app_name, "admin", "password_enabled"))
               End Sub)
    End Sub

    <Fact>
    Public Sub ReportedThermocoupleOffsetIsShown()
        Ui.Run(Sub()
                   WithConfiguration(Sub(f)
                                         Dim offset As Object = f.cmbOffset.SelectedItem
                                         ' A reported offset of 2 must select item 2. The previous
                                         ' item is restored so that the accept stores the earlier
                                         ' offset.
                                         f.Actualizar("T", 2)
                                         Assert.Equal(2, f.cmbOffset.SelectedItem)
                                         f.cmbOffset.SelectedItem = offset
                                     End Sub)
               End Sub)
    End Sub

    <Fact>
    Public Sub PortDetectionFindsTheMachine()
        Ui.Run(Sub()
                   Dim found As String = ""
                   Later(Function()
                             If fauto Is Nothing OrElse Not fauto.Visible Then Return False
                             ' btnAgain becomes enabled once detection ends. The status text is
                             ' then captured and the window closed.
                             If fauto.btnAgain.Enabled Then
                                 found = fauto.lblStatus.Text
                                 fauto.Close()
                                 Return True
                             End If
                             Return False
                         End Function)
                   Main.mnAutoPort.PerformClick()
                   Assert.Equal("COMMUNICATION DONE IN COM1", found)
                   Assert.Equal(1S, puerto)
                   Assert.Equal(1S, conectado)
                   ' The configuration shows the found port (Mono's first name) and keeps it when left.
                   WithConfiguration(Sub(f)
                                         Assert.Equal(IO.Ports.SerialPort.GetPortNames()(0), CStr(f.cmbCOM.SelectedItem))
                                         ' ValidateChildren runs the checks that leaving the
                                         ' window runs, and the port must stay 1.
                                         f.ValidateChildren()
                                     End Sub)
                   Assert.Equal(1S, puerto)
               End Sub)
    End Sub

    <Fact>
    Public Sub FileTypeIsRegisteredAtStartAndUnregistered()
        Ui.Run(Sub()
                   ' Registry is a file of key=value lines, one for each stored key.
                   Dim keys = File.ReadAllLines(Registry)
                   Assert.Contains("80000000\.shkx=shkx", keys)
                   ' The folder the program started in.
                   Assert.Contains("80000000\shkx\shell\open\command=" & Path.GetTempPath().TrimEnd("/"c) & "\ShockAnalyzer.exe %1", keys)
                   Main.mnUnregister.PerformClick()
                   Assert.Empty(File.ReadAllLines(Registry))
                   ' The registration is restored for the tests that follow.
                   RegisterExtension()
               End Sub)
    End Sub
End Class
