''' <summary>
''' The main window: the grid of open tests, their graphs, and the menus that start each job.
''' </summary>
Public Class frmMain
    ' True until the start has run, so that control events fired while loading do nothing.
    Public cargando As Boolean = True
    Public moviendo As Boolean
    Private mouse_x, mouse_y As Integer

    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        appdir = IO.Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().Location)
        LoadConfig()
        LoadLanguage()
        ChangeLanguage(Me)
        SetUnitConstants()
        InitUserLabels(New String() {msg(176), msg(177), msg(178)})
        AddColumns()
        LoadWindow(Me)
        ' With no folder stored, tests go to the folder the program starts in.
        If ruta = "" Then ruta = CurDir()
        ChangeDir(ruta)
        OpenPort(puerto)
        CargarINIspeed_data()
        cargando = False
        ReDrawAll()
    End Sub

    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If cTests.Count > 0 Then
            GetTest()
            If Not at.CheckChanges() Then e.Cancel = True : Exit Sub
        End If
        SaveConfig()
        SaveWindow(Me)
        StopMachine()
        COMM_Close_Connection()
    End Sub

    ''' <summary>
    ''' Headers follow the language; AddColumn only renames the columns that exist.
    ''' </summary>
    Public Sub AddColumns()
        If Not grd.Columns.Contains("view") Then
            grd.Columns.Add(New DataGridViewCheckBoxColumn With {.Name = "view", .Width = 24})
            Dim c As New DataGridViewComboBoxColumn With {.Name = "view_speed", .Width = 90}
            c.Items.Add("All")
            grd.Columns.Add(c)
        End If
        grd.Columns("view_speed").HeaderText = msg(16)
        AddColumn("name", msg(14), 120, True)
        AddColumn("changed", "*", 20, False, True)
        AddColumn("date", "Date", 120, True, True)
        AddColumn("Time", "Time (s)", 60, False, True)
        AddColumn("Vmax", "Vmax (" & str_speed & ")", 90, False, True)
        AddColumn("Vmin", "Vmin (" & str_speed & ")", 90, False, True)
        AddColumn("Ften", msg(143) & " (" & str_force & ")", 90, False, True)
        AddColumn("Fcom", msg(144) & " (" & str_force & ")", 90, False, True)
        AddColumn("Tmax", "Tmax (" & str_temp & ")", 80, False, True)
        AddColumn("length", "Samples", 60, False, True)
        AddColumn("Lmax", "Lmax", 50, False, True)
        AddColumn("Lmin", "Lmin", 50, False, True)
        AddColumn("spring_offset", "Spring offset", 70, False, True)
        AddColumn("spring_slope", "Spring slope", 70, False, True)
        AddColumn("comments", "Comments", 200, True)
        AddColumn("multi", "Laps", 60, True, True)
        AddColumn("target_speeds", "Target speeds", 90, True, True)
        AddColumn("sensor_length", msg(8), 0, False, True)
        AddColumn("type", "Type", 0, False, True)
        AddColumn("channels", "Channels", 0, False, True)
        AddColumn("maximos", "Maximums", 0, False, True)
        AddColumn("processed", "Processed", 0, False, True)
        AddColumn("center", "Center", 0, False, True)
    End Sub

    ''' <summary>
    ''' n is 1 when the device answers and 0 when it does not.
    ''' </summary>
    Public Sub UpdateConnectionImg(ByVal n As Integer)
        picConnection.BackColor = IIf(n > 0, Color.LimeGreen, Color.Red)
    End Sub

    ''' <summary>
    ''' "All" and one "n: laps" item per subtest of the current test, as ImportTest fills the
    ''' row's view_speed cell; the item of subtest_filter is selected.
    ''' </summary>
    Public Sub LoadSpeedCombo()
        Dim c As Boolean = cargando
        cargando = True
        cmbViewSpeed.Items.Clear()
        cmbViewSpeed.Items.Add("All")
        If current_test >= 0 And current_test < grd.RowCount Then
            Dim s As String = CStr(grd.Rows(current_test).Cells("multi").Value)
            While s <> ""
                cmbViewSpeed.Items.Add(CStr(cmbViewSpeed.Items.Count) & ": " & parse(s, ";"))
            End While
        End If
        If subtest_filter + 1 < cmbViewSpeed.Items.Count Then cmbViewSpeed.SelectedIndex = subtest_filter + 1
        cargando = c
    End Sub

    Private Sub tmrReadCommData_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrReadCommData.Tick
        While COMM_Get_FIFO_Size() > 0
            ReadFifo()
        End While
        CheckConnection()
    End Sub

End Class
