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
        ApplyLanguageAndUnits()
        LoadWindow(Me)
        RegisterExtension()
        ' With no folder stored, tests go to the folder the program starts in.
        If ruta = "" Then ruta = CurDir()
        ChangeDir(ruta)
        OpenPort(puerto)
        CargarINIspeed_data()
        cargando = False
        Dim fichero As String = Replace(Command(), Chr(34), "")
        If LCase(Strings.Right(fichero, 5)) = ".shkx" Then OpenTestFile(fichero)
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
    ''' The captions, user levels and grid headers in the current language and units, at start
    ''' and after the configuration.
    ''' </summary>
    Private Sub ApplyLanguageAndUnits()
        ChangeLanguage(Me)
        SetUnitConstants()
        InitUserLabels(New String() {msg(176), msg(177), msg(178)})
        AddColumns()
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
        ' Without the device library, as OpenPort allows, the link stays red.
        Try
            While COMM_Get_FIFO_Size() > 0
                ReadFifo()
            End While
            CheckConnection()
        Catch ex As DllNotFoundException
        End Try
    End Sub

    ''' <summary>
    ''' CTest splits paths at "\", so they are handed on in that form.
    ''' </summary>
    Public Sub OpenTestFile(ByVal fichero As String)
        fichero = Replace(fichero, "/", "\")
        doc_AddTest(fichero)
        at.LoadTest(fichero)
    End Sub

    ''' <summary>
    ''' ImportTest adds the grid row of the new test itself, as row total_tests; its results reach
    ''' the grid once the row is counted.
    ''' </summary>
    Public Sub ImportTestFile(ByVal fichero As String)
        at = New CTest("")
        cTests.Add(at)
        at.ImportTest(Replace(fichero, "/", "\"))
        total_tests = cTests.Count
        at.UpdateGrid()
    End Sub

    ''' <summary>
    ''' The row of the grid's current cell becomes the current test; False when there is none.
    ''' </summary>
    Private Function SelectRow() As Boolean
        If grd.CurrentRow Is Nothing Then Return False
        current_test = grd.CurrentRow.Index
        GetTest()
        Return True
    End Function

    Private Function AskFile(ByVal dlg As FileDialog, ByVal filtro As String) As Boolean
        dlg.Filter = filtro
        dlg.InitialDirectory = CurDir()
        Return dlg.ShowDialog() = DialogResult.OK
    End Function

    Private Sub mnOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnOpen.Click
        Dim dlg As New OpenFileDialog With {.Multiselect = True}
        If Not AskFile(dlg, "Test files (*.shkx)|*.shkx") Then Exit Sub
        For Each fichero As String In dlg.FileNames
            OpenTestFile(fichero)
        Next
        ReDrawAll()
    End Sub

    Private Sub mnImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnImport.Click
        Dim dlg As New OpenFileDialog
        If Not AskFile(dlg, "CSV (*.csv)|*.csv") Then Exit Sub
        ImportTestFile(dlg.FileName)
        ReDrawAll()
    End Sub

    Private Sub mnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnSave.Click
        If SelectRow() Then at.SaveTestFile()
    End Sub

    Private Sub mnSaveMulti_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnSaveMulti.Click
        If SelectRow() Then at.SaveTestFile_MULTI()
    End Sub

    Private Sub mnExportExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnExportExcel.Click
        Dim dlg As New SaveFileDialog
        If SelectRow() AndAlso AskFile(dlg, "CSV (*.csv)|*.csv") Then at.ExportExcel(dlg.FileName)
    End Sub

    Private Sub mnExportSpeed_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnExportSpeed.Click
        Dim dlg As New SaveFileDialog
        If SelectRow() AndAlso AskFile(dlg, "Text (*.txt)|*.txt") Then at.ExportSpeed(dlg.FileName)
    End Sub

    Private Sub mnRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnRemove.Click
        If SelectRow() AndAlso at.CheckChanges(current_test) Then at.Remove_Test()
        LoadSpeedCombo()
    End Sub

    Private Sub mnRemoveAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnRemoveAll.Click
        RemoveAll()
    End Sub

    Private Sub mnComments_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnComments.Click
        If Not SelectRow() Then Exit Sub
        Dim f As New frmComments
        ' The box uses vbLf for its line breaks; the header and LoadTest use vbCrLf.
        f.txtComments.Text = Replace(CStr(grd.Rows(current_test).Cells("comments").Value), vbCrLf, vbLf)
        If f.ShowDialog() <> DialogResult.OK Then Exit Sub
        grd.Rows(current_test).Cells("comments").Value = Replace(f.txtComments.Text, vbLf, vbCrLf)
        grd.Rows(current_test).Cells("changed").Value = "*"
    End Sub

    Private Sub mnStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnStart.Click, cmdStart.Click
        BotonPulsado()
    End Sub

    Private Sub mnMoveToPos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnMoveToPos.Click
        MoveToPos()
    End Sub

    ''' <summary>
    ''' What the configuration changed reaches the grid, the device link and the graph.
    ''' </summary>
    Private Sub mnConfig_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnConfig.Click
        frmConfiguracion_ = New frmConfiguracion
        frmConfiguracion_.ShowDialog()
        frmConfiguracion_ = Nothing
        ApplyLanguageAndUnits()
        For current_test = 0 To total_tests - 1
            GetTest()
            at.UpdateGrid()
        Next
        ' ChangeColours recolours every row.
        If total_tests > 0 Then at.ChangeColours()
        SetDataScales()
        SaveConfig()
        ReDrawAll()
    End Sub

    Private Sub mnLoadCell_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnLoadCell.Click
        Dim f As New frmLoadCell
        f.ShowDialog()
        SetDataScales()
    End Sub

    Private Sub mnUsers_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnUsers.Click, cmdUsers.Click
        Dim f As New frmLogin
        f.ShowDialog()
        cmdUsers.Visible = passEnabled
    End Sub

    Private Sub mnAutoPort_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnAutoPort.Click
        fauto = New frmAuto
        fauto.ShowDialog()
    End Sub

    Private Sub mnUnregister_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnUnregister.Click
        DesRegistraExtension()
    End Sub

    Private Sub mnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnExit.Click
        Close()
    End Sub

    ''' <summary>
    ''' A renamed test keeps its first name in nombre_antiguo, the file that SaveTestFile replaces.
    ''' </summary>
    Private Sub grd_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles grd.CellBeginEdit
        If grd.Columns(e.ColumnIndex).Name <> "name" Or Not SelectRow() Then Exit Sub
        If at.nombre_antiguo = "" Then at.nombre_antiguo = CStr(grd.CurrentCell.Value)
    End Sub

    Private Sub grd_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grd.CellEndEdit
        If grd.Columns(e.ColumnIndex).Name = "name" Or grd.Columns(e.ColumnIndex).Name = "comments" Then grd.Rows(e.RowIndex).Cells("changed").Value = "*"
    End Sub

    ''' <summary>
    ''' The graph mode follows the option buttons, in the order of the mode enum.
    ''' </summary>
    Private Sub optX_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optX_FP.CheckedChanged, optX_FVP.CheckedChanged, optX_FV.CheckedChanged, optX_FPT.CheckedChanged, optX_FVT.CheckedChanged, optX_PFV.CheckedChanged
        If Not sender.Checked Then Exit Sub
        modo = Array.IndexOf(New RadioButton() {optX_FP, optX_FVP, optX_FV, optX_FPT, optX_FVT, optX_PFV}, sender)
        Redraw()
    End Sub

    Private Sub chkAverage_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAverage.CheckedChanged
        Average = chkAverage.Checked
        Redraw()
    End Sub

    Private Sub chkWidth_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkWidth.CheckedChanged
        stretch = chkWidth.Checked
        Redraw()
    End Sub

    Private Sub chkCompensate_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkCompensate.CheckedChanged
        comp_spring = IIf(chkCompensate.Checked, 1, 0)
        Redraw()
    End Sub

    Private Sub chkInvert_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkInvert.CheckedChanged
        invert_cell = IIf(chkInvert.Checked, 1, 0)
        Redraw()
    End Sub

    Private Sub chkMulticolor_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkMulticolor.CheckedChanged
        MultiSpeedColour = IIf(chkMulticolor.Checked, 1, 0)
        mnMultiColor.Checked = chkMulticolor.Checked
        Redraw()
    End Sub

    Private Sub mnMultiColor_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnMultiColor.CheckedChanged
        chkMulticolor.Checked = mnMultiColor.Checked
    End Sub

    ' View reads these check boxes itself.
    Private Sub chkViewed_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAverageLoops.CheckedChanged, chkThermocouple.CheckedChanged, chkSpring.CheckedChanged
        Redraw()
    End Sub

    Private Sub Redraw()
        If Not cargando Then ReDrawAll()
    End Sub

    Private Sub cmbViewSpeed_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbViewSpeed.SelectedIndexChanged
        If cargando Then Exit Sub
        subtest_filter = cmbViewSpeed.SelectedIndex - 1
        ReDrawAll()
    End Sub

    ''' <summary>
    ''' A row's view box and its subtest ("n: laps", or "All" for -1) redraw at once. Mono raises
    ''' no CurrentCellDirtyStateChanged; a click on a box commits through CellContentClick.
    ''' </summary>
    Private Sub grd_CurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles grd.CurrentCellDirtyStateChanged, grd.CellContentClick
        If grd.CurrentCell.OwningColumn.Name = "view" Or grd.CurrentCell.OwningColumn.Name = "view_speed" Then grd.CommitEdit(DataGridViewDataErrorContexts.Commit)
    End Sub

    Private Sub grd_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grd.CellValueChanged
        If cargando Or e.RowIndex < 0 Then Exit Sub
        Select Case grd.Columns(e.ColumnIndex).Name
            Case "view_speed"
                subtest_filter = Val(grd.Rows(e.RowIndex).Cells("view_speed").Value) - 1
                ReDrawAll()
            Case "view"
                ReDrawAll()
        End Select
    End Sub

    Private Sub mnZoomIn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnZoomIn.Click
        zoom_mas()
    End Sub

    Private Sub mnZoomOut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnZoomOut.Click
        zoom_menos()
    End Sub

    Private Sub mnZoomReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnZoomReset.Click
        Reset_Zoom()
        ReDrawAll()
    End Sub

    Private Sub graph_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles graph.MouseDown
        moviendo = True
        mouse_x = e.X : mouse_y = e.Y
    End Sub

    ''' <summary>
    ''' In the time modes the cursor line lies under the pointer: a press on it drags the graph.
    ''' </summary>
    Private Sub picLineV_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picLineV.MouseDown
        graph.Capture = True
        graph_MouseDown(graph, New MouseEventArgs(e.Button, e.Clicks, picLineV.Left - graph.Left + e.X, picLineV.Top - graph.Top + e.Y, 0))
    End Sub

    Private Sub graph_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles graph.MouseUp
        moviendo = False
    End Sub

    ''' <summary>
    ''' Dragging moves the graph by the offsets in data units; otherwise the cursor follows the
    ''' mouse in the time modes.
    ''' </summary>
    Private Sub graph_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles graph.MouseMove
        If Not moviendo Then
            UpdateCursor(e.X)
            Exit Sub
        End If
        If scaleX <> 0 Then offsetx += (e.X - mouse_x) / scaleX
        If scale_cell <> 0 Then offsety += (e.Y - mouse_y) / scale_cell
        mouse_x = e.X : mouse_y = e.Y
        ReDrawAll()
    End Sub

    Private Sub graph_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles graph.Resize
        Redraw()
    End Sub

    Private Sub grd_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles grd.CurrentCellChanged
        If cargando Then Exit Sub
        If SelectRow() Then LoadSpeedCombo()
    End Sub

End Class
