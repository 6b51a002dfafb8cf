''' <summary>
''' Starts the program on the shared UI thread through Ui.Run, then checks its captions and device
''' connection, and that recorded samples follow the motor speed and the FIFO empties after
''' stopping; the xUnit collection keeps these tests from running in parallel.
''' </summary>
<Collection("program")>
Public Class StartTests

    <Fact>
    Public Sub StartsWithEnglishCaptionsAndTheDeviceAnswering()
        Ui.Run(Sub()
                   Assert.Equal("Name", Main.grd.Columns("name").HeaderText)
                   Assert.Equal("Compression", msg(144))
                   ' WaitFor pumps messages for up to 3 s until the connection state is reached.
                   Assert.True(WaitFor(Function() conectado = 1 And version = 2.1F, 3))
                   Assert.Equal(Color.LimeGreen, Main.picConnection.BackColor)
                   Assert.True(Main.tmrReadCommData.Enabled)
               End Sub)
    End Sub

    <Fact>
    Public Sub SamplesAreReadWhileRecordingAndFollowTheMotorSpeed()
        Ui.Run(Sub()
                   StartDataTransfer()
                   SendCommand(CMD_PWM, 600)
                   Assert.True(WaitFor(Function() speed_RPM > 30, 10))
                   Assert.InRange(ch_value(CHPOS), 300, 720)
                   StopMachine()
                   StopDataTransfer()
                   ' Lets timers and events run 0.3 s before the FIFO must be empty.
                   Pump(0.3)
                   Assert.Equal(0, CInt(COMM_Get_FIFO_Size()))
               End Sub)
    End Sub
End Class
