''' <summary>
''' Shows a running test and its progress. On load it fills the step list from test_seq and resets
''' the lap counters in Doc.at. It then either starts a warm-up at speed_for_warmup or starts the
''' sequence directly, depending on the thermocouple check. A redraw timer repeatedly pulls test
''' data, draws the graph with a status box, and refreshes the peak and temperature boxes. AddSample
''' feeds samples to the graph, and UpdateListPosition moves the list highlight as steps advance.
''' </summary>
Public Class frmRunning

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

    Private gr As Graphics
    Private im As Image

    Private pb As New Pen(Color.Black)
    Private pr As New Pen(Color.Red)
    Private pw As New Pen(Color.White)


    Private paso As Integer
    Private vueltas_total As Integer
    Private yback As Integer
    Private pos As Integer
    Private max_pos_vuelta As Single = 0.0
    Private min_pos_vuelta As Single = 0.0
    Private pos_vuelta As Single
    Private velocidad As Single = 0.0
    Private vel_ant As Single
    Private ending_test As Boolean = False
    Private ending_samples As Integer
    Private primero As Boolean = True


    Private graph As New CustomFP
    Private waiting As Boolean

#Region "Code"

#Region "Form Code"

    Private Sub frmRunning_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ChangeLanguage(Me)

        frmRunning_visible = True
        paso = 0

        LoadTestList()

        status_record = ST_REC.ST_WARMUP

        ' Set before CheckThermocouple, so the branch below depends on whatever value that check
        ' leaves in it.
        cold_TC = True

        CheckThermocouple()

        If cold_TC Then
            'Warm up the component
            waiting = True
            UpdateSpeed(speed_for_warmup)
        Else
            StartSequence()
        End If

        Doc.at.StoreMarks(0)

        Doc.at.counter = 0
        Doc.at.pos_rel = 0
        Doc.at.prev_counter = 0
        Doc.at.last_pos = 0

        max_peak_rpm = 0

        ending_test = False
        ending_samples = 10

        If im Is Nothing Then

            pic.BackgroundImage = New Bitmap(pic.Width, pic.Height)
            im = pic.BackgroundImage

        End If

        ' A zero-sized picture box gives no drawable surface, so Graphics setup, the unit labels
        ' and graph initialization are all skipped.
        If im.Width = 0 Or im.Height = 0 Then
            Return

        End If

        gr = Graphics.FromImage(im)
        gr.Clear(Color.White)

        lblSpeedUnit.Text = str_speed
        lblForceUnit1.Text = str_force
        lblForceUnit2.Text = str_force
        lblTempUnit.Text = str_temp

        graph.Init(pic, Color.Black)

    End Sub

    Private Sub frmRunning_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed

        frmRunning_visible = False

    End Sub

    Public Sub UpdateListPosition(ByVal curr_position As Short)

        'Select current seq in the Test List Box
        If curr_position < lst.Items.Count Then
            ' For position 3, item 2 is deselected and item 3 selected; position 0 has no previous
            ' item, and positions at or past the item count leave the list unchanged while the
            ' status bar still updates.
            If curr_position > 0 Then lst.Items(curr_position - 1).Selected = False
            lst.Items(curr_position).Selected = True
        End If

        UpdateStatusBar()

    End Sub

    'Called whenever a new sample is received
    Public Sub AddSample(ByVal position As Single)

        ' Pairs the position with the current force channel reading.
        graph.CheckMaxs(position, state_machine.ch_value(CHCELL_F))

    End Sub

    Private Sub NextLap(ByVal position As Integer)

    End Sub

    Private Sub LoadTestList()

        lst.Columns.Item(0).Text = msg(16) '"Step"
        lst.Columns.Item(1).Text = msg(115) 'Wait
        lst.Columns.Item(2).Text = msg(116) 'Record

        For i As Short = 0 To MAX_SUBTESTS

            ' A negative speed ends the sequence, so later entries are not listed; otherwise
            ' entries 0 through MAX_SUBTESTS are all added.
            If test_seq(i).speed < 0 Then Exit For
            lst.Items.Add(test_seq(i).speed)
            lst.Items.Item(lst.Items.Count - 1).SubItems.Add(test_seq(i).wait_cycles)
            lst.Items.Item(lst.Items.Count - 1).SubItems.Add(test_seq(i).record_cycles)

        Next

    End Sub

    Private Sub tmrRedraw_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrRedraw.Tick

        GetTest()
        graph.DrawGraph(pic)

        Dim bck As Brush
        Dim f As Font
        Dim xt As Integer
        Dim yt As Integer
        Dim mss As String

        ' The box is yellow while waiting and light green otherwise; during warm-up it becomes a
        ' blue box showing the current temperature instead.
        bck = IIf(status_record = ST_REC.ST_WAIT, Brushes.Yellow, Brushes.LightGreen)
        mss = IIf(status_record = ST_REC.ST_WAIT, "Wait ", "Record ") & loops_to_wait

        If cold_TC Then

            mss = "Cold (" & Int(state_machine.ch_value(CHTMP)) & str_temp & ")"
            bck = Brushes.Blue

        End If

        ' Centre of the picture; the 100x40 box is centred here and the text is offset inside it.
        xt = pic.Width / 2
        yt = pic.Height / 2

        graph.gr.FillRectangle(bck, xt - 50, yt - 20, 100, 40)

        f = New Font("Arial", 12, FontStyle.Bold)
        graph.gr.DrawString(mss, f, Brushes.Black, xt - 40, yt - 10)
        f.Dispose()

        pic.Refresh()

        ' Keeps its value across ticks; after 100 ticks with no peak it zeroes the peak values and
        ' forces a display, so stale peaks are cleared, and each display resets it to 100.
        Static counter As Integer = 100

        If counter > 0 Then

            counter -= 1

            If counter = 0 Then

                max_peak_rpm = 0
                max_peak_speed = 0
                max_peak_force = 0
                min_peak_force = 0
                peak_detected = True

            End If

        End If

        'Get Peak values
        If peak_detected Then

            Me.txtPeakRPM.Text = myFormat(max_peak_rpm, 0)
            Me.txtPeakSpeed.Text = myFormat(ToUserUnits(max_peak_speed, UT.VEL), dec_speed)

            Me.txtPeakSpeed.BackColor = IIf(estable_speed, Color.LightGreen, Color.Yellow)

            Me.txtPeakCompresion.Text = myFormat(ToUserUnits(min_peak_force, UT.FORCE), dec_force)

            Me.txtPeakRecoil.Text = myFormat(ToUserUnits(max_peak_force, UT.FORCE), dec_force)

            'Temp
            Me.txtTemp.Text = GetTempStr()
            Me.txtTemp.BackColor = GetTempColor()


            peak_detected = False
            counter = 100

        End If

        pic.Refresh()

        ' Clearing waiting first makes this run once; the machine stops, the tick blocks for two
        ' seconds, then the sequence starts.
        If waiting And cold_TC = False Then

            waiting = False
            StopMachine()
            System.Threading.Thread.Sleep(2000)
            StartSequence()

        End If

    End Sub


    Private Sub frmRunning_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        If e.KeyCode = Keys.Escape Or e.KeyCode = Keys.Return Then Me.Close()

    End Sub

#End Region

#Region "Procedures and functions"


    Private Sub UpdateStatusBar()

        ' Shows Record, or Wait with the loops still to wait.
        estado.Panels(2).Text = msg(118) & ": " & IIf(status_record = ST_REC.ST_RECORD, msg(116), msg(115) & " (" & loops_to_wait & ")")
        estado.Panels(3).Text = msg(110) & ": " & Doc.at.curr_lap
        estado.Panels(4).Text = ""
        ' The zero-based pos is shown one-based.
        estado.Panels(5).Text = msg(8) & " " & (pos + 1)

    End Sub

#End Region


#End Region


End Class
