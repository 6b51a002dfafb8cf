''' <summary>
''' Runs a spring test: loading points the shared test record at at test_spring, sizes its channel
''' array, marks the recording status as a spring test, sends the minimum PWM command and starts a
''' display timer. addSample widens the graph range for each sample and counts NewLap events. The
''' first lap resets the sample counter, and the second calls EndSpringTest. EndSpringTest fits a
''' line to the recorded position/force rows, saves the slope and offset to shared variables and
''' settings, draws the fit and arms an automatic close. Closing stops the machine, returns the
''' status to idle and clears at.
''' </summary>
Public Class frmSpringTest

    Dim spring_counter As Integer
    ''' <summary>
    ''' Sixteen seconds of samples: 1000 * 16 = 16000. It sizes the channel array and is also the
    ''' overflow limit checked in addSample.
    ''' </summary>
    Dim SPRING_TEST_MAX_LENGTH As Integer = SAMPLES_PER_SECOND * 16
    ''' <summary>
    ''' Number of NewLap events seen. While it is 0 the timer keeps zeroing at.counter, so samples
    ''' taken before the first lap are discarded.
    ''' </summary>
    Dim loop_spring_test As Short
    Dim graph As New CustomFP


    Private Sub frmSpringTest_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        tmrSpringTest.Interval = 100

        loop_spring_test = 0

        at = test_spring
        at.counter = 0
        at.max_test_length = SPRING_TEST_MAX_LENGTH

        ' VB bounds are inclusive, so this gives max_test_length+1 rows and CH_COUNT_ARRAY+1
        ' columns.
        ReDim at.channels(at.max_test_length, CH_COUNT_ARRAY)
        ' Remains ST_SPRING_TEST until EndSpringTest or FormClosed sets it back to ST_DATA_IDLE.
        status_record = ST_REC.ST_SPRING_TEST
        Me.lblForceUnits.Text = str_force
        Me.lblUnitsSlope.Text = str_force & "/" & str_pos

        graph.Init(Me.springImage, Color.Black)
        graph.show_X_axis = True


        SendCommand(CMD_PWM, min_PWM)

        Me.tmrSpringTest.Enabled = True
    End Sub

    Private Sub frmSpringTest_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        StopMachine()
        status_record = ST_REC.ST_DATA_IDLE
        at = Nothing
    End Sub

    Private Sub frmSpringTest_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim KeyCode As Short = e.KeyCode

        If KeyCode = Keys.Escape Then
            Close()
        End If

    End Sub

    Private Sub tmrSpringTest_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrSpringTest.Tick
        Me.txtcontador.Text = state_machine.test_spring.counter
        txtcontador.Refresh()


        graph.DrawGraph(Me.springImage)
        springImage.Refresh()
        If loop_spring_test = 0 Then
            ' The Nothing check covers a tick after FormClosed has cleared at.
            If Not at Is Nothing Then at.counter = 0
        End If
    End Sub

    Private Sub EndSpringTest()
        tmrSpringTest.Enabled = False
        StopMachine()
        status_record = ST_REC.ST_DATA_IDLE
        ' Regresion stops one row before its final argument, so rows 0 to at.counter-2 are fitted.
        Regresion(0, at.counter - 1, at.spring_slope, at.spring_offset)
        ' The unshifted intercept is kept for drawing in graph coordinates. The saved offset is
        ' shifted instead, e.g. slope 2, View.offsetx 5, intercept 3 gives 3 + 2*5 = 13.
        Dim actual_offset As Single = at.spring_offset
        at.spring_offset += at.spring_slope * View.offsetx

        latest_spring_offset = at.spring_offset
        latest_spring_slope = at.spring_slope

        UpdateResults()

        graph.DrawLine(graph.min_pos - graph.offsetX, latest_spring_slope * graph.min_pos + actual_offset - View.offsety, graph.MaxPosT - graph.offsetX, latest_spring_slope * View.MaxPosT + actual_offset - View.offsety, Pens.Blue)

        cmdClose.Enabled = True
        tmrClose.Enabled = True

        spring_test_date = Date.Now
        ' Str puts a leading space before non-negative numbers; every value goes under the "main"
        ' section.
        SaveSetting(app_name, "main", "spring_offset", Str(latest_spring_offset))
        SaveSetting(app_name, "main", "spring_slope", Str(latest_spring_slope))
        SaveSetting(app_name, "main", "spring_test_date", spring_test_date.ToString())
        Me.Refresh()
    End Sub

    Private Sub UpdateResults()
        txtOffset.Text = Format(ToUserUnits(latest_spring_offset, UT.FORCE), "0.000")
        txtSlope.Text = Format(ToUserUnits(latest_spring_slope, UT.SLOPE), "0.000")
    End Sub
    Public Sub addSample(ByRef cont As Long)

        ' A Static local in an instance method lives per form instance, so the overflow message
        ' appears at most once per form.
        Static OverflowWarning As Boolean = False

        If cont >= SPRING_TEST_MAX_LENGTH Then 'Stop recording if exceed a limit
            If Not OverflowWarning Then
                OverflowWarning = True
                MessageBox.Show("Error: the machine is moving too slowly. Check Minimum PWM in the Options panel.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

            End If
        Else
            Dim posf As Single = ch_value(CHPOS_F)
            Dim force As Single = ch_value(CHCELL_F)
         
            ' Widens the graph range with every sample below the limit, including those taken
            ' before the first lap.
            graph.CheckMaxs(posf, force)
        
            If NewLap Then
                loop_spring_test += 1
                ' Laps after the second match no case and have no effect.
                Select Case loop_spring_test
                    Case 1 'Start of the lap: samples before it are dropped
                        at.counter = 0
                    Case 2 'One lap
                        EndSpringTest()
                End Select
            End If
         
        End If
    End Sub
    ''' <summary>
    ''' Least-squares fit of column 4 on column 3 over rows inicio to final-1, giving a = slope and
    ''' b = intercept. When n &lt;= 0, a and b are left unchanged.
    ''' </summary>
    Private Sub Regresion(ByVal inicio As Integer, ByVal final As Integer, ByRef a As Single, ByRef b As Single)
        Dim i As Integer

        Dim den As Double
        Dim n As Integer
        Dim minx As Single
        Dim maxx As Single
        Dim sumx As Double
        Dim sumy As Double
        Dim sumxy As Double
        Dim sumx2 As Double
        Dim sumy2 As Double
        Dim vx As Single
        Dim vy As Single

        n = final - inicio

        If n <= 0 Then Exit Sub

        minx = at.channels(inicio, CHPOS_F)

        For i = inicio To final - 1

            vx = at.channels(i, CHPOS_F)
            vy = at.channels(i, CHCELL_F)

            If vx < minx Then minx = vx
            If vx > maxx Then maxx = vx

            sumx += vx
            sumy += vy

            sumx2 += vx * vx
            sumy2 += vy * vy

            sumxy += vx * vy
        Next


        ' Example: x = 1,2,3 and y = 2,4,6 give den = 3*14-36 = 6, a = (84-72)/6 = 2 and b = 0.
        den = n * sumx2 - sumx * sumx
        If den <> 0 Then

            a = (n * sumxy - sumx * sumy) / den
        Else
            ' When every x is equal, den is 0, so the slope is set to 10000 instead of dividing.
            a = 10000
        End If


        ' Intercept from the means, b = mean(y) - a*mean(x); in the example above, (12 - 2*6)/3 =
        ' 0.
        b = (sumy - (a * sumx)) / n

    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Close()
    End Sub

    Private Sub tmrClose_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrClose.Tick
        ' Static per form instance: the first tick only sets the flag, so the form closes on the
        ' second tick after EndSpringTest enables this timer.
        Static primera As Boolean = False
        If primera Then
            Me.Close()
        End If
        primera = True


    End Sub
End Class
