''' <summary>
''' Draws the loaded tests as charts on frmMain.graph (force against position, speed or time, or
''' peak force against speed) and a temperature strip on frmMain.graph2, and drives the time cursor
''' and zoom. ReDrawAll builds the pens and calls DrawAll, which sizes the bitmaps and sets the
''' origin and margins. DrawAll then runs InitAllTests to gather maxima over all tests, CalcScales
''' to turn them into pixel scales, the scale drawers and DrawGraphs. Module fields carry geometry,
''' scales and walk state (counter, pos_rel, resetDibuja, the shared at) between these calls, so
''' CalcScales must run after the layout is set and before anything is plotted.
''' </summary>
Module view

    Public tc_filter As Integer = 500
    Public target_pos As Short = 1
    ''' <summary>
    ''' Left and right margin in pixels; gridlines, labels and the temperature chart are inset by it
    ''' on both sides, so in non-centred modes the plot width ax is the image width minus 2*ml.
    ''' </summary>
    Private ml As Integer = 30
    ''' <summary>
    ''' Zoom factor, kept between 1 and 10 by zoom_mas and zoom_menos; CalcScales multiplies the
    ''' time scales and the force scale by it.
    ''' </summary>
    Public zoom As Single = 1
    ''' <summary>
    ''' Pan offsets in chart units: offsety shifts the zero-force row by offsety*scale_cell pixels,
    ''' and offsetx moves the time origin in FPT and FVT only.
    ''' </summary>
    Public offsety As Single = 0
    Public offsetx As Single = 0

    ''' <summary>
    ''' pr draws the force trace, and pa draws the right-axis trace, the spring line and the PFV
    ''' target ticks; DrawSample, DrawAverage and the PFV drawer replace both with per-test colours.
    ''' </summary>
    Private pa As Pen = New Pen(Color.Red)
    Private pr As Pen = New Pen(Color.Blue)
    ''' <summary>
    ''' Grid and temperature pens, built by ReDrawAll from the configured colours, so ReDrawAll must
    ''' run before any drawing; DrawScaleX switches pv's dash style and leaves it dotted.
    ''' </summary>
    Private pv As Pen
    Private py As Pen
    Public do_not_hide_ends As Boolean
    Public show_zero_point_PFV As Integer
    ''' <summary>
    ''' Bounds, in user force units, for each half of the force axis in CalcScales.
    ''' </summary>
    Private Const MIN_FORCE = 20
    Private Const MAX_FORCE = 10000
    Public show_circles_PFV As Integer

    ''' <summary>
    ''' Full redraw used by the zoom handlers: it refreshes control states and pens, draws into
    ''' fresh bitmaps, hides the cursor overlays and clears frmMain.cargando, which DrawAll checks
    ''' before drawing.
    ''' </summary>
    Public Sub ReDrawAll()

        ' The spring line applies only to position mode, width only to the speed modes, and
        ' averaging to FP, FVP and FV.
        frmMain.chkSpring.Enabled = (modo = mode.FP)
        frmMain.chkWidth.Enabled = (modo = mode.FV) Or (modo = mode.FVP)
        frmMain.chkAverage.Enabled = (modo = mode.FP) Or (modo = mode.FV) Or (modo = mode.FVP)
        pv = New Pen(ColorTranslator.FromOle(dotLines_Color))
        py = New Pen(ColorTranslator.FromOle(temp_Color), 2)

        DrawAll(Nothing)
        HideCursor()
        frmMain.cargando = False
    End Sub
    ''' <summary>
    ''' Returns False for a zero-sized box. When im is Nothing, it disposes the box's old image,
    ''' installs a blank bitmap of the box's size and hands it back through the ByRef im; a supplied
    ''' im leaves the box untouched.
    ''' </summary>
    Private Function CheckBitmap(ByRef pic As PictureBox, ByRef im As Image)

        If pic.Width = 0 Or pic.Height = 0 Then
            CheckBitmap = False
            Exit Function
        End If

        If im Is Nothing Then
            If pic.Image IsNot Nothing Then pic.Image.Dispose()
            pic.Image = New Bitmap(pic.Width, pic.Height)
            im = pic.Image
        End If

        CheckBitmap = True
    End Function

    ''' <summary>
    ''' Lays out and draws one frame. A solo_ensayo_numero of 0 or more draws only that grid row's
    ''' test; -1 draws every ticked row.
    ''' </summary>
    Public Sub DrawAll(ByRef im As Image, Optional ByVal solo_ensayo_numero As Integer = -1)
        Dim fnt As Font
        Dim gr As Graphics
        Dim im2 As Image

        If CheckBitmap(frmMain.graph, im) = False Then Exit Sub
        ' im2 is always Nothing at this point, so graph2 gets a fresh bitmap on every call.
        If CheckBitmap(frmMain.graph2, im2) = False Then Exit Sub

        If im Is Nothing Or im2 Is Nothing Then Exit Sub
        If im.Width = 0 Or im.Height = 0 Then Exit Sub

        gr = Graphics.FromImage(im)
        fnt = New Font("Times", 8.25, FontStyle.Regular)

        ' ReDrawAll sets cargando to False only after its own DrawAll call has returned.
        If frmMain.cargando = True Then Exit Sub

        'dibuja la pantalla
        frmMain.Cursor = Cursors.WaitCursor

        ' grosor is the configured thickness for averaged plots and PFV, and 1 for raw sample
        ' traces; DrawSample builds its pens with it.
        If (should_I_do_Average()) Or (modo = mode.PFV) Then
            grosor = thickness
        Else
            grosor = 1
        End If

        ' FP and FV put zero in the middle so negative values plot to the left. For example, an
        ' 800 px image gives ox = 400 and ax = 370, while the other modes give ox = 30 and ax =
        ' 740.
        If (modo = mode.FP) Or (modo = mode.FV) Then
            ox = im.Width / 2
        Else
            ox = ml
        End If
        ax = im.Width - ox - ml
        If (modo = mode.FPT) Or (modo = mode.FVT) Then
            ' scaleX still holds the previous redraw's value here, because CalcScales runs further
            ' down.
            ox += offsetx * scaleX
        End If
        ay = im.Height / 2               'centro de la y

        ' This value is provisional: CalcScales replaces oy with a row derived from the
        ' tension/compression split.
        oy = ay + (offsety * scale_cell)
        ' The temperature baseline sits 18 px above graph2's bottom, leaving room for the time
        ' labels that DrawScaleX writes at oy_temp; ay_temp is the usable height above it.
        oy_temp = im2.Height - 18
        ay_temp = oy_temp - 10

        If imprimiendo Then
            gr.Clear(Color.White)
        Else
            gr.Clear(ColorTranslator.FromOle(background_color))
        End If

        ' InitAllTests must come before CalcScales, which converts the maxima it collects into
        ' pixels per unit.
        InitAllTests()
        CalcScales()

        ' A zero scaleX would give DrawScaleX a zero gridline step, so drawing stops here.
        If scaleX = 0 Then Exit Sub

        DrawScales(gr, im, fnt)
        ' InitAllTests normally leaves at as Nothing, so this call draws only the temperature
        ' scale; the trace comes from the later calls made through DrawGraphs.
        DrawTempChannel(im2)

        DrawGraphs(im, gr, solo_ensayo_numero)
        frmMain.Cursor = Cursors.Default

    End Sub
    ''' <summary>
    ''' Draws vertical gridlines every scaleX*stepX pixels from the origin, labelled on the zero
    ''' row, then the axis title and the solid axes. With thermocouple True it draws the temperature
    ''' chart's time axis instead, from ml and with the temp scales. For example, scaleX 6.66 and
    ''' stepX 10 put a line every 66.6 px, labelled 0, 10, 20.
    ''' </summary>
    Private Sub DrawScaleX(ByVal im As Image, ByVal fnt As Font, ByVal thermocouple As Boolean)

        Dim br As SolidBrush = New SolidBrush(ColorTranslator.FromOle(dotLines_Color))
        Dim oy As Integer = view.oy
        Dim ax As Integer = view.ax
        Dim modo As Integer = modulo.modo
        Dim mleft, delta As Single
        Dim pleft, pright As Integer
        Dim x As Single
        Dim st As String
        Dim vel As Double

        mleft = ox : delta = scaleX * stepX
        pleft = 0
        pright = ax
        Dim gr As Graphics = Graphics.FromImage(im)

        If thermocouple Then
            oy = oy_temp
            modo = mode.FPT
            mleft = ml
            ' The temperature chart width goes to the local ax; CalcScales keeps the main chart's.
            ax = im.Width - mleft - ml
            delta = scaleX_temp * stepX_temp
            pright = im.Width
        End If
        pv.DashStyle = Drawing2D.DashStyle.Dot

        ' In stretched FV/FVP, DrawTest rescales per test, so no fixed grid is drawn.
        If (modo = mode.FV Or modo = mode.FVP) And stretch Then
            'no dibuja nada, se escala dinamicamente para adaptarse
        Else
            vel = 0
            ' In FVP the grid stops ax - ox pixels right of the origin.
            If modo = mode.FVP Then pright = ax - ox
            For x = pleft To pright Step delta

                gr.DrawLine(pv, x + mleft, 0, x + mleft, im.Height)
                gr.DrawString(myFormat(vel, dec_speed), fnt, br, x + mleft, oy)
                ' Centred modes mirror each gridline to the left of the origin, with the negated
                ' label.
                If (modo = mode.FP Or modo = mode.FV) Then
                    gr.DrawLine(pv, mleft - x, 0, mleft - x, im.Height)
                    gr.DrawString(myFormat(-vel, dec_speed), fnt, br, mleft - x, oy)
                End If
                ' Labels advance by the unit step rather than the pixel step, so they read in
                ' chart units.
                vel += IIf(thermocouple, stepX_temp, stepX)
            Next
        End If
        st = ""
        Select Case modo
            Case mode.FP : st = str_pos
            Case mode.FVP, mode.FV : st = str_speed
            Case mode.FPT, mode.FVT : st = "s"
        End Select
        gr.DrawString(st, fnt, br, mleft, oy + 10)

        pv.DashStyle = Drawing2D.DashStyle.Solid
        gr.DrawLine(pv, mleft, 0, mleft, im.Height)

        ' Only the main chart gets the horizontal zero axis.
        If Not thermocouple Then
            gr.DrawLine(pv, ml, oy, im.Width - ml, oy)
        End If

        ' pv is left dotted because DrawScales and DrawScaleTemp draw their gridlines with it.
        pv.DashStyle = Drawing2D.DashStyle.Dot

    End Sub
    ''' <summary>
    ''' Draws the x grid, then horizontal force gridlines every scale_cell*step_cell pixels outward
    ''' from oy in both directions, with ± labels right-aligned at the left margin, until both
    ''' directions leave the image. In time modes it also writes the right-hand position or speed
    ''' labels.
    ''' </summary>
    Private Sub DrawScales(ByVal gr As Graphics, ByVal im As Image, ByVal fnt As Font)
        DrawScaleX(im, fnt, False)

        Dim br As SolidBrush
        Dim sf As StringFormat = New StringFormat, y As Integer
        Dim vel As Double = 0
        Dim dec_force As Short
        sf.Alignment = StringAlignment.Far

        br = New SolidBrush(ColorTranslator.FromOle(ColorCanal(0, 0)))
        ' Force labels get one decimal when the step is below 1, otherwise none.
        dec_force = IIf(step_cell < 1, 1, 0)
        y = 0

        While oy - y > 0 Or oy + y < ay * 2

            If oy - y > 0 Then
                gr.DrawLine(pv, ml, oy - y, im.Width - ml, oy - y)
            End If

            If oy + y < im.Height Then
                gr.DrawLine(pv, ml, oy + y, im.Width - ml, oy + y)
            End If

            ' Row y = 0 gets no number because the zero row carries the force title instead.
            If y > 0 Then
                gr.DrawString(myFormat(vel, dec_force), fnt, br, ml, oy - y - 7, sf)
                gr.DrawString(myFormat(-vel, dec_force), fnt, br, ml, oy + y - 7, sf)
            End If

            vel += step_cell
            y += (scale_cell * step_cell)
        End While
        gr.DrawString(str_force, fnt, br, ml, oy - 7, sf)

        '----------- segunda mitad

        If modo = mode.FPT Or modo = mode.FVT Then
            Dim br_target As Brush
            If imprimiendo Then
                br_target = Brushes.DarkOrange
            Else
                br_target = New SolidBrush(ColorTranslator.FromOle(ColorCanal(0, 1)))
            End If

            vel = 0

            If scale_pos < 1 Then scale_pos = 1
            If step_pos < 0.01 Then step_pos = 0.01

            Dim c As Integer
            ' Right-hand labels fall every scale_pos*step_pos pixels, out to 90% of the half
            ' height. For example, scale_pos 3.6 and step_pos 10 space them 36 px apart, labelled
            ' 10, 20 and so on.
            For c = 0 To ay * 0.9 Step scale_pos * step_pos
                If c > 0 Then
                    gr.DrawString(myFormat(vel, dec_speed), fnt, br_target, im.Width - 10, oy - c - 7, sf)
                    gr.DrawString(myFormat(-vel, dec_speed), fnt, br_target, im.Width - 10, oy + c - 7, sf)
                End If
                vel += step_pos
            Next

            gr.DrawString(IIf(modo = mode.FVT, str_speed, str_pos), fnt, br_target, im.Width - 10, oy - 7, sf)

        End If

    End Sub
    ''' <summary>
    ''' Maps a force in user units to a pixel row: positive values rise above oy unless invert_cell
    ''' flips the sign. For example, oy 133.3, scale_cell 0.235 and a force of 500 give row 16.
    ''' </summary>
    Private Function GetY_force(ByVal value As Single) As Integer

        GetY_force = oy - value * scale_cell * IIf(invert_cell, -1, 1)

    End Function
    ''' <summary>
    ''' Converts time in seconds to a pixel column on the temperature chart, offset by the left
    ''' margin.
    ''' </summary>
    Private Function GetX_temp(ByVal Value As Single) As Integer
        GetX_temp = Value * scaleX_temp + ml
    End Function
    ''' <summary>
    ''' Converts a temperature in user units to a pixel row, with temp_min_value_UU on the baseline
    ''' oy_temp.
    ''' </summary>
    Private Function GetY_temp(ByVal value_UU As Single) As Integer
        GetY_temp = oy_temp - (value_UU - temp_min_value_UU) * scale_temp
    End Function

    ''' <summary>
    ''' Resets the run-wide maxima, then calls UpdateTestLimits on each test and folds in its
    ''' duration, speed magnitudes, position, tension and compression forces (compensated ones when
    ''' comp_spring is set) and temperature range, for CalcScales. MinTempT starts at 10000, a value
    ''' DrawScaleTemp treats as meaning no temperature was gathered. After a full pass, at is left
    ''' Nothing.
    ''' </summary>
    Public Sub InitAllTests()
        Dim c As Short
        Dim App_bug_checks_number_of_subtests As Short

        reset_max = True
        MaxSpeedT = 0
        MinSpeedT = 0
        MaxPosT = 0
        MaxSecT = 0
        MaxForceTenT = 0
        MaxForceComT = 0
        MinTempT = 10000
        MaxTempT = 0

        For c = 0 To total_tests - 1
            ' Grid rows count from zero, while cTests is indexed from 1.
            at = cTests.Item(c + 1)
            at.UpdateTestLimits()

            If at.curr_test_time > MaxSecT Then MaxSecT = at.curr_test_time
            If App_bug_checks_number_of_subtests - 1 > at.number_of_subtests Then at.number_of_subtests = App_bug_checks_number_of_subtests - 1
            If Math.Abs(at.minSpeed) > MinSpeedT Then MinSpeedT = Math.Abs(at.minSpeed)
            If at.maxSpeed > MaxSpeedT Then MaxSpeedT = at.maxSpeed

            ' MaxSpeedT becomes the larger of the highest speed and the magnitude of the most
            ' negative one, so the speed axis covers both directions.
            If MinSpeedT > MaxSpeedT Then MaxSpeedT = MinSpeedT

            If at.MaxPosT > MaxPosT Then MaxPosT = at.MaxPosT
            ' In averaged mode, a zero position range ends the scan early, which leaves the later
            ' tests out of the maxima and leaves at set.
            If MaxPosT = 0 And Average Then Exit Sub

            If comp_spring Then
                If at.Ften_comp > MaxForceTenT Then MaxForceTenT = at.Ften_comp
                If at.Fcom_comp > MaxForceComT Then MaxForceComT = at.Fcom_comp
            Else
                If at.Ften > MaxForceTenT Then MaxForceTenT = at.Ften
                If at.Fcom > MaxForceComT Then MaxForceComT = at.Fcom

            End If

            If at.maxtemp > MaxTempT Then MaxTempT = at.maxtemp
            If at.mintemp < MinTempT Then MinTempT = at.mintemp
        Next
        at = Nothing

    End Sub

    Private Function should_I_do_Average() As Boolean
        ' The time modes FPT and FVT are never averaged.
        should_I_do_Average = (Average Or AverageLoops()) And modo <> mode.FPT And modo <> mode.FVT
    End Function
    ''' <summary>
    ''' Turns the maxima from InitAllTests and the layout from DrawAll (ax, ay) into scales and
    ''' label steps for the x axis, both halves of the force axis, the right-hand axis and the
    ''' temperature chart, and fixes oy. Maxima pass through ToUserUnits first, so scales are in
    ''' pixels per display unit. DrawTest calls it again per test when stretch is set.
    ''' </summary>
    Public Sub CalcScales()
        Dim n2 As Single, n4 As Single
        Dim n6 As Integer
        Dim vel_pos As Single
        Dim n5 As Single
        Dim scale_f As Object
        '----------

        If at IsNot Nothing Then
            ' When at is set, as in DrawTest's stretched recalculation, that test's duration also
            ' counts toward MaxSecT.
            If (at.curr_test_time > MaxSecT) Then MaxSecT = at.curr_test_time
        End If

        vel_pos = ToUserUnits(MaxPosT, UT.POS)


        If modo = mode.FP Then
            'escala x
            If vel_pos < 0.001 Then vel_pos = 0.001
            scaleX = ax / vel_pos
            stepX = CalcStep(vel_pos)
        End If

        If MaxSecT < 0.1 Then MaxSecT = 0.1
        If modo = mode.FPT Or modo = mode.FVT Then
            ' In time modes, zoom widens the pixels per second and shrinks the label step in
            ' proportion. For example, ax 740, MaxSecT 10 and zoom 2 give 148 px/s before the 0.9
            ' factor.
            scaleX = ax / MaxSecT * zoom
            stepX = CalcStep(MaxSecT / zoom)
        End If

        Dim width As Single = frmMain.graph2.Width - ml * 2
        ' The temperature chart shares the zoomed time range but uses graph2's own width.
        scaleX_temp = width / MaxSecT * zoom * 0.9
        stepX_temp = CalcStep(MaxSecT / zoom)

        'escala x
        Dim vel As Single
        vel = ToUserUnits(MaxSpeedT, UT.VEL)
        If vel < 0.1 Then vel = 0.1

        If modo = mode.FV Or modo = mode.FVP Or modo = mode.PFV Then
            scaleX = ax / vel
            stepX = CalcStep(vel)

            ' With stretch, the x scale follows the value that parse returns from the current
            ' test's cadena_maxspeed, when that value is positive, instead of the run-wide speed
            ' maximum.
            If frmMain.grd.Rows.Count > 0 And stretch And at IsNot Nothing Then
                Dim st As String
                st = at.cadena_maxspeed
                Dim leido As Single = Val(parse(st, ";"))
                If leido > 0 Then
                    scaleX = ax / leido
                End If
            End If
        End If

        ' The scale is cut to 90%, so the largest value lands short of the right edge.
        scaleX *= 0.9

        ' Printed output gets half as many x gridlines.
        If imprimiendo Then stepX *= 2

        'escala y
        n4 = ToUserUnits(MaxForceTenT, UT.FORCE) * 1.05 : n5 = ToUserUnits(MaxForceComT, UT.FORCE) * 1.05

        ' Each half of the force axis is sized by its maximum plus 5% headroom, held within
        ' MIN_FORCE..MAX_FORCE.
        If n4 < MIN_FORCE Then n4 = MIN_FORCE
        If n4 > MAX_FORCE Then n4 = MAX_FORCE
        If n5 < MIN_FORCE Then n5 = MIN_FORCE
        If n5 > MAX_FORCE Then n5 = MAX_FORCE
        n6 = (ay * 2) - 30
        ' For example, ay 200 gives n6 = 370 px, and tension 1050 with compression 525 gives n2 =
        ' 1575 and scale_cell 0.235. Without invert_cell, n4 becomes 525, so oy = 370*525/1575 +
        ' 10 = 133.3: the band above the zero row is sized by the compression maximum and the band
        ' below by the tension maximum, and invert_cell swaps them.
        n2 = n4 + n5 : n4 = IIf(invert_cell, n4, n5)
        scale_cell = n6 / n2

        oy = (n6 * (n4 / n2)) + (offsety * scale_cell) + 10
        step_cell = CalcStep(n2 / zoom)
        '--------- escala y del segundo eje (velocidad o posición)

        If modo = mode.FPT Then
            If vel_pos = 0 And Average Then Exit Sub
            If vel_pos < 0.001 Then vel_pos = 0.001
            ' On the right-hand axis, the position or speed maximum fills 90% of the half height
            ' ay.
            scale_pos = ay / vel_pos * 0.9
            step_pos = CalcStep(vel_pos)
            If step_pos < 0.01 Then step_pos = 0.01
        End If
        If modo = mode.FVT Then
            If vel < 0.001 Then vel = 0.001
            scale_pos = ay / vel * 0.9
            step_pos = CalcStep(vel)
        End If
        ' Zoom is applied after oy is fixed, so zooming stretches the force axis about the zero
        ' row without moving it.
        scale_cell = scale_cell * zoom
        '------------- determina máxima y mínima temp

        scale_f = ToUserUnits(MaxTempT, UT.TEMP)
        ' The temperature range widens to multiples of 5: a maximum of 37.2 becomes 40 and a
        ' minimum of 21.8 becomes 20, a span of 20; spans under 10 are raised to 10.
        scale_f = (Int(scale_f / 5) + 1) * 5
        temp_min_value_UU = ToUserUnits(MinTempT, UT.TEMP)
        temp_min_value_UU = Int(temp_min_value_UU / 5) * 5

        n2 = scale_f - temp_min_value_UU
        If n2 < 10 Then n2 = 10
        scale_temp = ay_temp / n2

        ' Temperature labels use twice the computed step, and at least 5.
        step_temp = CalcStep(n2) * 2 : If step_temp < 5 Then step_temp = 5

    End Sub
    ''' <summary>
    ''' True only when the loop-average box is ticked in FV or FVP.
    ''' </summary>
    Private Function AverageLoops() As Boolean
        AverageLoops = frmMain.chkAverageLoops.Checked = True And (modo = mode.FV Or modo = mode.FVP)

    End Function
    ''' <summary>
    ''' Picks how the grid's tests are drawn. PFV plots peak points for every ticked row, averaging
    ''' draws one test's averaged loops, and otherwise DrawTest walks the samples of each ticked
    ''' row, or of solo_ensayo_numero alone. It ends by pointing current_test at the last row and
    ''' showing the test count in the status bar.
    ''' </summary>
    Public Sub DrawGraphs(ByVal im As Image, ByVal gr As Graphics, Optional ByVal solo_ensayo_numero As Integer = -1)
        InitAllTests()
        total_tests = frmMain.grd.RowCount
        If total_tests = 0 Then HideCursor()

        If solo_ensayo_numero >= 0 Then
            current_test = solo_ensayo_numero
        Else
            current_test = 0
        End If

        ' PFV draws every row ticked in the "view" column and skips the normal traces.
        If modo = mode.PFV Then
            current_test = 0
            While current_test < total_tests
                If frmMain.grd.Item("view", current_test).Value Then
                    DrawPeakForceVelocityGraph(gr)
                End If
                current_test += 1
            End While
            Exit Sub

        End If

        ' DrawAverage uses current_test, which is 0 here unless solo_ensayo_numero was given.
        If should_I_do_Average() Then
            DrawAverage(gr)
            Exit Sub
        End If

        ' These flags are cleared so the first plotted samples carry no turn or subtest mark from
        ' an earlier walk.
        subtest_changed = False
        turn_changed = False

        If solo_ensayo_numero >= 0 Then
            at = cTests.Item(current_test + 1)
            DrawTest(im, gr, at)
        Else
            While current_test < total_tests
                If frmMain.grd.Item("view", current_test).Value Then
                    at = cTests.Item(current_test + 1)
                    DrawTest(im, gr, at)
                End If
                current_test += 1
            End While
        End If

        ' draw holds the value left by the last DrawSample; when the walk ended with plotting
        ' switched off, the speed combo is reloaded.
        If draw = False Then frmMain.LoadSpeedCombo()
        current_test = total_tests - 1
        frmMain.estado.Panels(0).Text = total_tests & " " & msg(58)

    End Sub
    ''' <summary>
    ''' Walk state shared by DrawTest, DrawSample and DrawLine. counter is the next sample index,
    ''' and time_val is the elapsed seconds used as x in time modes. resetDibuja makes DrawLine
    ''' start a new polyline, the *_changed flags request turn or subtest marks, and draw gates
    ''' plotting.
    ''' </summary>
    Dim counter As Long
    Dim time_val As Double
    Dim prev_loop As Integer
    Dim resetDibuja As Boolean
    Dim turn_changed As Boolean
    Dim subtest_changed As Boolean
    Dim curr_subtest, curr_turn As Integer
    Dim draw As Boolean


    ''' <summary>
    ''' Walks one test's samples from curr_test_start (at least 1) to curr_test_end through
    ''' DrawSample, which advances counter. The inner loop consumes every remaining sample, so the
    ''' outer body runs at most once, followed by the temperature trace and, when ticked, the spring
    ''' line.
    ''' </summary>
    Private Sub DrawTest(ByVal im As Image, ByVal gr As Graphics, ByVal at As CTest)
        Dim draw_spring_line As Boolean


        pos_rel = 0
        curr_turn = 0
        ' A negative subtest_filter starts the walk at subtest 0; otherwise it begins at the
        ' filtered subtest.
        If subtest_filter < 0 Then
            curr_subtest = 0
        Else
            curr_subtest = subtest_filter
        End If
        draw_spring_line = frmMain.chkSpring.Checked
        time_val = 0
        counter = at.curr_test_start
        If counter < 1 Then counter = 1
        draw = True
        While counter < at.curr_test_end
            pos_rel = 0
            ' Stretched speed modes rescale to this test before its samples are drawn.
            If draw And stretch And (modo = mode.FV Or modo = mode.FVP) Then
                CalcScales()
            End If

            While counter < at.curr_test_end
                DrawSample(im, gr)
            End While
            DrawTempChannel(frmMain.graph2.Image)

            If draw_spring_line Then
                DrawSpringLine(gr)
            End If
            draw_spring_line = False

        End While

    End Sub


    ''' <summary>
    ''' Draws the spring force line, spring_offset + spring_slope*position, across the test's
    ''' position range from ox, in FP only and only when compensation is unticked.
    ''' </summary>
    Private Sub DrawSpringLine(ByVal gr As Graphics)
        Dim line_origin, line_end As Integer
        Dim line_y0, line_y1 As Integer

        Dim fmin, fmax As Single

        If frmMain.chkCompensate.Checked Then
        Else
            line_origin = ToUserUnits(at.min_pos, UT.VEL) * scaleX
            line_end = ToUserUnits(at.MaxPosT, UT.VEL) * scaleX
            fmin = at.spring_offset + at.spring_slope * at.min_pos
            fmax = at.spring_offset + at.spring_slope * at.MaxPosT
            If comp_spring = 0 Then
                line_y0 = GetY_force(ToUserUnits(fmin, UT.FORCE))
                line_y1 = GetY_force(ToUserUnits(fmax, UT.FORCE))
            End If

            If draw And modo = mode.FP And frmMain.chkSpring.Checked Then
                gr.DrawLine(pa, ox + line_origin, line_y0, ox + line_end, line_y1)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Draws averaged loops for the test at current_test in that test's colours: every subtest when
    ''' subtest_filter is negative, otherwise just the filtered one. The temperature trace follows.
    ''' </summary>
    Private Sub DrawAverage(ByVal gr As Graphics)

        If total_tests <= 0 Then Exit Sub

        pr = New Pen(ColorTranslator.FromOle(ColorCanal(current_test, 0)), 2)
        pa = New Pen(ColorTranslator.FromOle(ColorCanal(current_test, 1)), 3)
        GetTest()

        If subtest_filter < 0 Then
            For curr_subtest = 0 To at.number_of_subtests - 1
                DrawAverageLoop(gr)
            Next
        Else
            curr_subtest = subtest_filter
            DrawAverageLoop(gr)
        End If
        pos = 0
        DrawTempChannel(frmMain.graph2.Image)
    End Sub

    ''' <summary>
    ''' Draws one subtest's averaged loop by stepping through bins 0..MAX_INTERP; the final index
    ''' maps back to bin 0, so the loop closes on its start. Bins with a zero vueltas_pos count are
    ''' skipped and do not advance pos_rel.
    ''' </summary>
    Private Sub DrawAverageLoop(ByVal gr As Graphics)
        Dim curr_pos As Short
        Dim data As state_machine.SAMPLE

        pos_rel = 0

        For curr_pos = 0 To CTest.MAX_INTERP
            Dim bin As Integer
            bin = curr_pos
            If bin > CTest.MAX_INTERP - 1 Then bin = 0
            at.GetAveragedData(curr_subtest, bin, data.posf, data.speed, data.force)

            If at.vueltas_pos(curr_subtest, bin) > 0 Then
                DrawLine(gr, data)
                pos_rel += 1
            End If

        Next
    End Sub

    ''' <summary>
    ''' For the test at current_test, plots each turn's peak tension force against its maximum
    ''' speed, then its negated peak compression force against its minimum speed. Each curve is its
    ''' own polyline and can start at the origin. Target ticks and the temperature trace follow.
    ''' </summary>
    Private Sub DrawPeakForceVelocityGraph(ByVal gr As Graphics)
        Dim data As state_machine.SAMPLE

        at = cTests.Item(current_test + 1)
        pr = New Pen(ColorTranslator.FromOle(ColorCanal(current_test, 0)), 2)
        pa = New Pen(ColorTranslator.FromOle(ColorCanal(current_test, 1)), 3)


        resetDibuja = True

        If show_zero_point_PFV Then
            data.speed = 0
            data.force = 0
            ' The Integer number_of_subtests binds to DrawLine's Boolean last_point, so it is True
            ' whenever the test has any subtests.
            DrawLine(gr, data, at.number_of_subtests)
        End If

        For curr_turn = 0 To at.number_of_subtests - 1

            turn_changed = True

            ' A pos_rel of 2 lets DrawLine join points at once; it stays 2 for the compression
            ' pass because DrawLine never changes it.
            pos_rel = 2
            data.speed = at.pfv_speed_max(curr_turn)
            data.force = at.GetPeakForce(curr_turn, 1)
            DrawLine(gr, data, at.number_of_subtests)
        Next

        resetDibuja = True
        If show_zero_point_PFV Then
            data.speed = 0
            data.force = 0
            DrawLine(gr, data, at.number_of_subtests)
        End If
        For curr_turn = 0 To at.number_of_subtests - 1

            turn_changed = True

            data.speed = at.pfv_speed_min(curr_turn)
            ' Compression peaks are negated so they plot below the axis. GetXvalue takes the
            ' absolute speed in PFV, so both curves share the positive x side.
            data.force = -at.GetPeakForce(curr_turn, 0)
            DrawLine(gr, data, at.number_of_subtests)
        Next
        DrawPFVInterpolation(gr, 0)
        DrawPFVInterpolation(gr, 1)
        DrawTempChannel(frmMain.graph2.Image)

    End Sub
    ''' <summary>
    ''' Marks each target speed with a 12 px vertical tick at its target force: the tension force
    ''' when min0_max1 is nonzero, the negated compression force when it is 0.
    ''' </summary>
    Private Sub DrawPFVInterpolation(ByVal gr As Graphics, ByVal min0_max1 As Short)
        Dim x As Single
        Dim y As Single
        Dim ptox, ptoy As Long


        For curr_turn = 0 To at.number_of_target_speeds - 1

            turn_changed = True

            x = at.target_speeds_v(curr_turn)
            y = IIf(min0_max1, at.target_forces_ten_v(curr_turn), -at.target_forces_com_v(curr_turn))

            ptox = GetX(x)
            ptoy = GetY_force(y)

            gr.DrawLine(pa, ptox, ptoy - 6, ptox, ptoy + 6)
        Next

    End Sub

    ''' <summary>
    ''' Handles a subtest boundary, skips marker samples, then plots the next sample and advances
    ''' counter, pos, pos_rel and time_val.
    ''' </summary>
    Private Sub DrawSample(ByVal im As Image, ByVal gr As Graphics)
        Dim data As state_machine.SAMPLE

        ' Once counter passes st_positions(curr_subtest) - 1, the walk moves to the next subtest;
        ' with st_positions(0) = 1000, the switch happens at counter 1000. The new subtest starts
        ' a fresh polyline with pens coloured per test, or per subtest when MultiSpeedColour is
        ' set.
        If curr_subtest < MAX_SUBTESTS And counter > at.st_positions(curr_subtest) - 1 Then
            If Not do_not_hide_ends Then
                draw = False
                resetDibuja = True
                pos_rel = 0

            End If
            curr_subtest += 1
            draw = True
            If prev_loop > -1 Then at.curr_test_turns = at.st_turns(curr_subtest - 1)
            prev_loop = curr_subtest
            curr_turn = 0
            subtest_changed = True
            pos_rel = 0
            resetDibuja = True

            Dim color_slot As Integer = current_test
            If MultiSpeedColour Then color_slot += (curr_subtest - 1)
            pr = New Pen(ColorTranslator.FromOle(ColorCanal(color_slot, 0)), grosor)
            pa = New Pen(ColorTranslator.FromOle(ColorCanal(color_slot, 1)), grosor)

        End If

        ' Samples with a negative position are turn markers, not data, and are skipped. A marker
        ' whose negated value is at least curr_subtest counts a turn once pos_rel exceeds 1, and
        ' in file version 2.0 a turn count reaching st_turns stops drawing unless do_not_hide_ends
        ' is set.
        While ((counter < at.test_length) And (at.channels(counter, CHPOS) < 0))

            If (at.channels(counter, CHPOS) < 0) AndAlso ((pos_rel > 1) And ((-at.channels(counter, CHPOS)) >= curr_subtest)) Then
                curr_turn += 1

                If curr_turn >= at.st_turns(curr_subtest) And Not do_not_hide_ends And at.file_version = "2.0" Then
                    draw = False
                End If

                turn_changed = True

            End If
            counter += 1
        End While

        data.posf = at.channels(counter, CHPOS_F)
        data.force = at.channels(counter, CHCELL_F)
        data.speed = at.channels(counter, CHVEL)
        data.temp = at.channels(counter, CHTMP)

        at.CalcCompensation(data.force, data.posf)

        If draw Then DrawLine(gr, data)

        counter += 1
        ' time_val grows by DT per plotted sample only; skipped marker samples add no time.
        pos += 1
        pos_rel += 1
        time_val += DT
    End Sub

    ''' <summary>
    ''' Converts a chart value in user units to a pixel column: ox + value*scaleX.
    ''' </summary>
    Private Function GetX(ByVal Value As Single) As Integer
        GetX = Value * scaleX + ox
    End Function

    ''' <summary>
    ''' Converts a sample to user units, maps x by mode and y by force, and joins the point to the
    ''' previous one kept in the Static variables. resetDibuja starts a new polyline here, and
    ''' nothing is joined until pos_rel exceeds 1. In time modes it also draws the right-axis trace
    ''' with pa, in gold for one segment while change is set, plus optional turn and subtest marks.
    ''' </summary>
    Private Sub DrawLine(ByVal gr As Graphics, ByVal s As state_machine.SAMPLE, Optional ByVal last_point As Boolean = False)
        Static last_x, last_y As Long, last_y2 As Long

        Dim x2 As Single
        s.posf = ToUserUnits(s.posf, UT.POS)
        s.speed = ToUserUnits(s.speed, UT.VEL)
        s.force = ToUserUnits(s.force, UT.FORCE)

        Dim xv As Long
        x2 = GetXvalue(s)
        xv = GetX(x2)


        If s.force > 10000 Then s.force = 0

        Dim yv, previous_yv As Long
        yv = GetY_force(s.force)
        ' This is the second trace on the right axis: position in FPT, speed otherwise, scaled
        ' by scale_pos.
        previous_yv = oy - (IIf((modo = mode.FPT), s.posf, s.speed) * scale_pos)

        If resetDibuja Then
            last_x = xv : last_y = yv : last_y2 = previous_yv
        End If
        If pos_rel > 1 Then
            If modo = mode.FPT Or modo = mode.FVT Then
                If change Then
                    gr.DrawLine(Pens.Gold, last_x, last_y2, xv, previous_yv)
                    change = False
                Else

                    gr.DrawLine(pa, last_x, last_y2, xv, previous_yv)
                End If

                If (show_turn_marks And turn_changed) Then
                    gr.DrawEllipse(pa, xv - 3, previous_yv - 3, 6, 6)
                    gr.DrawString("#" & curr_subtest & " " & curr_turn & "/" & at.curr_test_turns & " (" & counter & ")", frmMain.Font, Brushes.Black, xv, previous_yv)
                    turn_changed = False
                    subtest_changed = False
                End If
            End If
            If gr IsNot Nothing Then
                gr.DrawLine(pr, last_x, last_y, xv, yv)
                If (show_turn_marks And subtest_changed) Or ((modo = mode.PFV) And show_circles_PFV) Then
                    gr.DrawEllipse(pr, xv - 3, yv - 3, 6, 6)
                    If last_point Then
                        gr.DrawEllipse(pr, last_x - 3, last_y - 3, 6, 6)
                    End If
                    subtest_changed = False

                End If
            End If
        End If

        last_y2 = previous_yv : last_x = xv : last_y = yv

        resetDibuja = False
    End Sub
    ''' <summary>
    ''' Draws the temperature chart's time axis. Unless MinTempT still holds its 10000 start value,
    ''' it then draws lines every step_temp degrees from temp_min_value_UU up until they leave the
    ''' top. For example, a minimum of 20, step 5 and scale_temp 4 give lines at 20, 25, 30, spaced
    ''' 20 px apart.
    ''' </summary>
    Private Sub DrawScaleTemp(ByVal im As Image, ByVal fnt As Font)
        Dim gr As Graphics
        Dim br As Brush
        Dim y As Integer
        Dim sf As StringFormat
        Dim t As Single

        DrawScaleX(im, fnt, True)

        If MinTempT >= 10000 Then Exit Sub

        gr = Graphics.FromImage(im)

        sf = New StringFormat
        sf.Alignment = StringAlignment.Far

        br = New SolidBrush(ColorTranslator.FromOle(dotLines_Color))

        t = temp_min_value_UU

        While True
            y = GetY_temp(t)

            If y < 0 Then Exit While
            gr.DrawLine(pv, ml, y, im.Width - ml, y)
            gr.DrawString(myFormat(t, 0), fnt, br, ml, y - 7, sf)

            t += step_temp
        End While

        gr.DrawString(str_temp, fnt, br, im.Width - 40, oy_temp - 7, sf)

    End Sub

    ''' <summary>
    ''' Clears graph2 and redraws its scale and the temperature trace of the current at, from
    ''' curr_test_start, with x from elapsed time at DT per sample. Segments are drawn only once t1
    ''' exceeds 0.002 s and x has moved right, which skips the start, where lx and ly still hold 0,
    ''' and samples that share a pixel column.
    ''' </summary>
    Public Sub DrawTempChannel(ByVal im2 As Image)
        Dim grtemp As Object
        Dim lx, ly As Long
        Dim x As Long
        Dim temp As Single
        Dim t1 As Double
        Dim y As Long

        If frmMain.chkThermocouple.Checked = False Then Exit Sub

        grtemp = Graphics.FromImage(im2)
        grtemp.Clear(ColorTranslator.FromOle(background_color))
        DrawScaleTemp(im2, frmMain.Font)
        If total_tests = 0 Or at Is Nothing Then Exit Sub

        For d As Long = at.curr_test_start To at.curr_test_end - 1
            x = GetX_temp(t1)
            temp = ToUserUnits(at.channels(d, CHTMP), UT.TEMP)

            y = GetY_temp(temp)

            If (t1 > 0.002) And (x > lx) Then
                grtemp.DrawLine(py, lx, ly, x, y)
            End If
            t1 += DT
            lx = x
            ly = y
        Next

    End Sub
    ''' <summary>
    ''' In time modes, maps mouse column x back to seconds and a sample index, then places the
    ''' frmMain markers and label at that sample's right-axis and force values; in other modes, or
    ''' with no test, it hides them. For example, x 330, ox 30 and scaleX 60 give 5 s, which at a DT
    ''' of 0.001 is 5000 samples past ptr_lin1 (0, or the start of subtest subtest_filter when the
    ''' filter is above 0).
    ''' </summary>
    Public Sub UpdateCursor(ByVal x As Integer)
        Dim ptr_lin1 As Long

        If (modo <> mode.FPT) And (modo <> mode.FVT) Or at Is Nothing Then
            HideCursor()
            Exit Sub
        End If

        Dim x0 As Single
        Dim ptr As Long
        Dim vel As Single

        Dim label_h As String
        Dim ax As String
        Dim y3 As Integer
        Dim force As Single

        x0 = (x - ox) / scaleX
        If subtest_filter > 0 Then
            ptr_lin1 = at.st_positions(subtest_filter - 1)
        End If
        ptr = ptr_lin1 + (x0 / DT)

        If ptr < 0 Then ptr = 0
        If ptr > at.test_length Then ptr = at.test_length

        If at.channels Is Nothing Then Exit Sub
        vel = ToUserUnits(IIf(modo = mode.FPT, at.channels(ptr, CHPOS_F), at.channels(ptr, CHVEL)), IIf(modo = mode.FPT, UT.POS, UT.VEL))
        label_h = IIf(modo = mode.FPT, "Posf", "Vel")
        ax = IIf(modo = mode.FPT, str_pos, str_speed)


        force = ToUserUnits(at.channels(ptr, CHCELL_F), UT.FORCE)
        With frmMain
            y3 = .graph.Top + oy - (vel * scale_pos)
            ' A marker is shown only while its row lies above the picture's bottom edge.
            If y3 < (.graph.Top + .graph.Height) Then
                .picLineV.SetBounds(x, .graph.Top, 2, .graph.Height)
                .picLineH.SetBounds(x - 9, y3, 20, 2)
                .picLineV.Visible = True
                .picLineH.Visible = True
                .txtLabel.SetBounds(x + 30, y3, 90, 60)
                .txtLabel.Text = "T: " & Format(x0, "0.00") & " s" & vbCrLf & "Ptr: " & ptr & vbCrLf & (label_h) & ": " & Format(vel, "0.00") & " " & ax & vbCrLf & "Force: " & Format(force, "0.0") & " " & str_force
                .txtLabel.Visible = True
            Else
                .picLineV.Visible = False
                .picLineH.Visible = False
                .txtLabel.Visible = False
            End If

            y3 = .graph.Top + GetY_force(force)
            If y3 < .graph.Top + .graph.Height Then
                .picLineH2.SetBounds(x - 9, y3, 20, 2)
                .picLineH2.Visible = True
            Else
                .picLineH2.Visible = False
            End If

        End With

    End Sub
    ''' <summary>
    ''' Restores the unzoomed, unpanned view; the callers redraw afterwards.
    ''' </summary>
    Public Sub Reset_Zoom()
        offsety = 0
        offsetx = 0
        zoom = 1
        frmMain.moviendo = False
    End Sub
    ''' <summary>
    ''' Each step multiplies zoom by 1.4, up to 10: 1, 1.4, 1.96.
    ''' </summary>
    Public Sub zoom_mas()
        zoom *= 1.4
        If zoom > 10 Then zoom = 10
        ReDrawAll()
    End Sub
    ''' <summary>
    ''' Halves zoom; below 1, zoom and pan reset, so 1.96 becomes 0.98 and then 1 with the offsets
    ''' cleared.
    ''' </summary>
    Public Sub zoom_menos()
        zoom /= 2
        If zoom < 1 Then Reset_Zoom()
        ReDrawAll()
    End Sub
    ''' <summary>
    ''' pos_rel counts the points since the current polyline started; ox is the pixel column of zero
    ''' and ax the plotting width.
    ''' </summary>
    Dim pos_rel As Long, ox, ax As Integer
    ''' <summary>
    ''' Picks x by mode: elapsed time, position, signed speed in FV, or absolute speed in FVP and
    ''' PFV, so both directions share the right side.
    ''' </summary>
    Private Function GetXvalue(ByVal s As state_machine.SAMPLE) As Double
        Dim value As Double
        Select Case modo
            Case mode.FPT, mode.FVT : value = time_val
            Case mode.FP : value = s.posf
            Case mode.FV : value = s.speed
            Case mode.FVP : value = Math.Abs(s.speed)
            Case mode.PFV : value = Math.Abs(s.speed)

        End Select
        GetXvalue = value
    End Function
    Public Sub HideCursor()
        With frmMain
            .picLineV.Visible = False
            .picLineH.Visible = False
            .picLineH2.Visible = False
            .txtLabel.Visible = False
        End With
    End Sub
    ''' <summary>
    ''' Layout and scale state set by DrawAll and CalcScales: ay is half the main image height, oy
    ''' the zero-force row, and oy_temp and ay_temp the temperature baseline and height. The scale_*
    ''' fields are pixels per user unit, and the step_* fields are label spacings in user units.
    ''' </summary>
    Dim pos As Long, ay, oy, ay_temp As Single
    Dim oy_temp As Single

    Dim scaleX_temp, stepX_temp, scale_temp, step_temp As Single
    Public scale_cell, scale_pos As Single
    Dim step_cell, step_pos As Single

    Dim temp_min_value_UU As Single
    Dim stepX As Single
    Public scaleX, scale_min_X As Single
    Public pos_max_speed, pos_min_speed As Integer
    ''' <summary>
    ''' Run-wide maxima in internal units, filled by InitAllTests; MinSpeedT holds a magnitude.
    ''' </summary>
    Public MaxPosT, MinSpeedT, MaxSpeedT, MaxSecT, MaxForceTenT, MaxForceComT, MinTempT, MaxTempT As Single

End Module
