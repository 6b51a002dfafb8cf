''' <summary>
''' Drives the main window's graph through its mode options, checkboxes, grid row, zoom menus and
''' mouse handlers, then checks the drawn result by counting pixels or by reading the globals that
''' the controls set. Every test runs inside Ui.Run and starts from OneTest, which loads one
''' imported test and puts every option in a known state, so no result depends on what an earlier
''' test left behind. Several tests save with SaveConfig, change the controls, and then call
''' LoadConfig, so an assertion can pass only through the restored value. The xUnit collection runs
''' these classes one at a time against the shared window and globals.
''' </summary>
<Collection("program")>
Public Class GraphTests

    ''' <summary>
    ''' Leaves exactly one test, GRAPH_A, loaded. It is drawn in the position mode with the listed
    ''' overlays off and the zoom reset, so every pixel count in this class starts from the same
    ''' baseline.
    ''' </summary>
    Private Shared Sub OneTest()
        Clear()
        Imported("GRAPH_A")
        Main.optX_FP.Checked = True
        For Each b In {Main.chkAverage, Main.chkAverageLoops, Main.chkWidth, Main.chkThermocouple, Main.chkSpring, Main.chkCompensate, Main.chkInvert}
            b.Checked = False
        Next
        ' The zoom is reset before ReDrawAll, so the baseline image is drawn unzoomed.
        Reset_Zoom()
        ReDrawAll()
    End Sub

    <Fact>
    Public Sub EachModeOptionDrawsItsGraphAndSurvivesARestart()
        Ui.Run(Sub()
                   OneTest()
                   ' The array order matches modo: selecting options(m) must set modo to m, and
                   ' the loop checks this for m = 0 to 5.
                   Dim options = {Main.optX_FP, Main.optX_FVP, Main.optX_FV, Main.optX_FPT, Main.optX_FVT, Main.optX_PFV}
                   For m As Integer = 0 To 5
                       options(m).Checked = True
                       Assert.Equal(m, modo)
                       ' More than 300 trace pixels shows that the mode drew a curve and not an
                       ' empty frame.
                       Assert.True(TracePixels() > 300, "mode " & m)
                       SaveConfig()
                       ' The next mode is selected after saving, wrapping from 5 to 0 through Mod
                       ' 6. The checks after LoadConfig can then pass only if the saved mode is
                       ' restored, not merely left selected.
                       options((m + 1) Mod 6).Checked = True
                       LoadConfig()
                       Assert.True(options(m).Checked, "mode " & m)
                       Assert.Equal(m, modo)
                   Next
               End Sub)
    End Sub

    <Fact>
    Public Sub OptionsReachTheirGlobalsAndSurviveARestart()
        Ui.Run(Sub()
                   OneTest()
                   ' chkMulticolor is among the boxes, so the final All check also covers the
                   ' state set through the menu item.
                   Dim boxes = {Main.chkAverage, Main.chkWidth, Main.chkThermocouple, Main.chkSpring, Main.chkCompensate, Main.chkInvert, Main.chkMulticolor}
                   For Each b In boxes
                       b.Checked = False
                   Next
                   Main.optX_FV.Checked = True
                   ' This is the baseline count in speed mode. Averaging must change the trace, so
                   ' a different count shows that chkAverage reaches the drawing and not only the
                   ' Average global.
                   Dim plain As Integer = TracePixels()
                   Main.chkAverage.Checked = True
                   Assert.True(Average)
                   Assert.NotEqual(plain, TracePixels())
                   Main.chkWidth.Checked = True
                   Assert.True(stretch)
                   Main.chkCompensate.Checked = True
                   ' comp_spring and invert_cell are Short flags, hence the 1S literals.
                   Assert.Equal(1S, comp_spring)
                   Main.chkInvert.Checked = True
                   Assert.Equal(1S, invert_cell)
                   ' Ticking the menu item must also tick the checkbox and set MultiSpeedColour,
                   ' which keeps the two controls in step.
                   Main.mnMultiColor.Checked = True
                   Assert.True(Main.chkMulticolor.Checked)
                   Assert.Equal(1, MultiSpeedColour)
                   Main.chkThermocouple.Checked = True
                   Main.chkSpring.Checked = True
                   SaveConfig()
                   For Each b In boxes
                       b.Checked = False
                   Next
                   ' Unticking the boxes must clear every global and the menu item. The assertion
                   ' after LoadConfig can then succeed only from the saved configuration.
                   Assert.False(Average Or stretch Or comp_spring <> 0 Or invert_cell <> 0 Or MultiSpeedColour <> 0)
                   Assert.False(Main.mnMultiColor.Checked)
                   LoadConfig()
                   Assert.True(boxes.All(Function(b) b.Checked))
                   Assert.True(Average And stretch And comp_spring = 1 And invert_cell = 1 And MultiSpeedColour = 1)
               End Sub)
    End Sub

    <Fact>
    Public Sub TemperatureChartIsDrawnWhenTicked()
        Ui.Run(Sub()
                   OneTest()
                   ' Clone keeps the blank chart's pixels apart from graph2.Image, which is read
                   ' again after the box is ticked.
                   Dim blank As Bitmap = CType(Main.graph2.Image, Bitmap).Clone()
                   Main.chkThermocouple.Checked = True
                   Dim chart As Bitmap = Main.graph2.Image
                   Dim differ As Integer = 0
                   ' Only the middle row is sampled, every third column. On a 600-pixel-wide chart
                   ' that is 200 samples, and more than 10 of them must differ from the blank
                   ' chart.
                   For x As Integer = 0 To chart.Width - 1 Step 3
                       If chart.GetPixel(x, chart.Height \ 2) <> blank.GetPixel(x, chart.Height \ 2) Then differ += 1
                   Next
                   Assert.True(differ > 10)
               End Sub)
    End Sub

    <Fact>
    Public Sub UntickedRowIsNotDrawn()
        Ui.Run(Sub()
                   OneTest()
                   Assert.True(TracePixels() > 300)
                   ' Each click on the row's view box, as the grid raises it, redraws with its new value.
                   Main.grd.CurrentCell = Main.grd.Rows(0).Cells("view")
                   ' The click is raised with the view column's index and row 0, the event the
                   ' grid would raise for that box. Each call toggles the row's visibility and
                   ' redraws.
                   Dim click = Sub() Raise(Main.grd, "OnCellContentClick", New DataGridViewCellEventArgs(Main.grd.Columns("view").Index, 0))
                   click()
                   Assert.True(TracePixels() < 100)
                   click()
                   Assert.True(TracePixels() > 300)
               End Sub)
    End Sub

    <Fact>
    Public Sub SubtestFilterComesFromTheComboAndTheRow()
        Ui.Run(Sub()
                   OneTest()
                   Dim all As Integer = TracePixels()
                   Main.grd.CurrentCell = Main.grd.Rows(0).Cells("name")
                   ' With row 0 current, combo index 1 sets the filter to subtest 0, one less than
                   ' the index. Only part of the trace remains: at least 100 pixels fewer than the
                   ' full trace, yet still more than 100.
                   Main.cmbViewSpeed.SelectedIndex = 1
                   Assert.Equal(0, subtest_filter)
                   Assert.InRange(TracePixels(), 100, all - 100)
                   ' Editing the row's view_speed cell is a second route to the filter. The
                   ' leading 2 of "2: 3" gives 1, one less, matching how combo index 1 gave 0.
                   ' "All" gives -1, and the trace then has exactly its full pixel count again.
                   Main.grd.Rows(0).Cells("view_speed").Value = "2: 3"
                   Assert.Equal(1, subtest_filter)
                   Main.grd.Rows(0).Cells("view_speed").Value = "All"
                   Assert.Equal(-1, subtest_filter)
                   Assert.Equal(all, TracePixels())
               End Sub)
    End Sub

    <Fact>
    Public Sub ZoomAndDragMoveTheGraph()
        Ui.Run(Sub()
                   OneTest()
                   ' One zoom-in takes zoom from 1.0 to 1.4, one zoom-out brings it back, and the
                   ' reset returns it to 1.0 from a zoomed level.
                   Main.mnZoomIn.PerformClick()
                   Assert.Equal(1.4F, zoom)
                   Main.mnZoomOut.PerformClick()
                   Assert.Equal(1.0F, zoom)
                   Main.mnZoomIn.PerformClick()
                   Main.mnZoomReset.PerformClick()
                   Assert.Equal(1.0F, zoom)
                   ' scale_cell is read after the reset so that the drag's pixels can be turned
                   ' into graph units.
                   Dim scale As Single = scale_cell
                   Dim mouse = Sub(name As String, x As Integer, y As Integer) Raise(Main.graph, name, New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
                   mouse("OnMouseDown", 100, 100)
                   mouse("OnMouseMove", 100, 150)
                   mouse("OnMouseUp", 100, 150)
                   ' A 50-pixel downward drag must move offsety by 50 / scale_cell, to three
                   ' decimals. moviendo must be False after the mouse-up, so later moves no longer
                   ' drag.
                   Assert.Equal(50 / scale, offsety, 3)
                   Assert.False(Main.moviendo)
               End Sub)
    End Sub

    <Fact>
    Public Sub CursorShowsTheSampleUnderTheMouseInTheTimeModes()
        Ui.Run(Sub()
                   OneTest()
                   Main.optX_FPT.Checked = True
                   GetTest()
                   Dim move = Sub(x As Integer) Raise(Main.graph, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, x, 100, 0))
                   ' Samples are 1 ms apart from the left margin of 30 pixels.
                   Dim x2s As Integer = CInt(30 + 2 * scaleX)
                   move(x2s)
                   Assert.True(Main.txtLabel.Visible)
                   Assert.True(Main.picLineV.Visible)
                   ' The expected Ptr value is recomputed from the rounded pixel. With scaleX =
                   ' 100, x2s = 230 and (230 - 30) / 100 / 0.001 = 2000. Line breaks are replaced
                   ' so that the label text matches as one line.
                   Assert.Contains("Ptr: " & CInt((x2s - 30) / scaleX / 0.001), Main.txtLabel.Text.Replace(vbCrLf, " "))
                   ' A press on the cursor line under the pointer starts a drag of the graph.
                   Dim mouse = Sub(c As Control, name As String, x As Integer) Raise(c, name, New MouseEventArgs(MouseButtons.Left, 1, x, 100, 0))
                   Dim offset As Single = offsetx
                   ' The expected shift of 50 / scaleX for a move to x2s + 51 takes the press at x
                   ' = 1 on the line as graph pixel x2s + 1.
                   mouse(Main.picLineV, "OnMouseDown", 1)
                   mouse(Main.graph, "OnMouseMove", x2s + 51)
                   mouse(Main.graph, "OnMouseUp", x2s + 51)
                   Assert.Equal(offset + 50 / scaleX, offsetx, 3)
                   Main.optX_FP.Checked = True
                   GetTest()
                   move(x2s)
                   ' In the position mode the same move must show none of the cursor controls,
                   ' because they appear only in the time modes.
                   Assert.False(Main.txtLabel.Visible Or Main.picLineV.Visible Or Main.picLineH.Visible)
               End Sub)
    End Sub

    <Fact>
    Public Sub AbsoluteSpeedGridLinesStandAtTheirSpeeds()
        Ui.Run(Sub()
                   OneTest()
                   Main.optX_FVP.Checked = True
                   ' Speed 0 at the left margin of 30 pixels, a line every 50 mm/s.
                   Dim b As Bitmap = CType(Main.graph.Image, Bitmap)
                   ' dots counts the pixels in one column that exactly match the dotted-line
                   ' colour. The colour is converted from its OLE value so it can be compared as
                   ' ARGB.
                   Dim dots = Function(x As Integer) Enumerable.Range(0, b.Height).Count(Function(y) b.GetPixel(x, y).ToArgb() = ColorTranslator.FromOle(dotlines_color).ToArgb())
                   Dim line As Integer = CInt(30 + 50 * scaleX)
                   ' The neighbouring columns are checked as well, because CInt rounding of 30 +
                   ' 50 * scaleX can land one pixel off. More than a quarter of the height in that
                   ' colour shows a grid line at that speed.
                   Assert.True({dots(line - 1), dots(line), dots(line + 1)}.Max() > b.Height \ 4)
               End Sub)
    End Sub

    <Fact>
    Public Sub ResizedWindowRedrawsToTheNewSize()
        Ui.Run(Sub()
                   OneTest()
                   ' Shrinking and then restoring the window must each give a graph image as wide
                   ' as the control, so a redraw follows each resize.
                   Main.Width -= 100
                   Assert.Equal(Main.graph.Width, Main.graph.Image.Width)
                   Main.Width += 100
                   Assert.Equal(Main.graph.Width, Main.graph.Image.Width)
               End Sub)
    End Sub

    <Fact>
    Public Sub ScalesFitTheLargestTestOfEachMode()
        Ui.Run(Sub()
                   OneTest()
                   Dim width As Integer = Main.graph.Image.Width
                   Main.optX_FP.Checked = True
                   ' Position: half the width across the largest position, less 10%.
                   Assert.Equal((width / 2 - 30) / 20 * 0.9, scaleX, 1)
                   Main.optX_FV.Checked = True
                   ' Speed: the peak speed of 250.9 mm/s.
                   Assert.Equal((width / 2 - 30) / 250.9 * 0.9, scaleX, 1)
                   ' Stretched, the same whether the temperature chart shows or not.
                   Main.chkWidth.Checked = True
                   Dim stretched As Single = scaleX
                   Main.chkThermocouple.Checked = True
                   ' The stretched scale must not change when the temperature chart takes up room.
                   Assert.Equal(stretched, scaleX)
                   Main.chkWidth.Checked = False
                   Main.chkThermocouple.Checked = False
                   Main.optX_FPT.Checked = True
                   ' Time: the whole test of 10 s (from the first lap) across the width.
                   Assert.Equal((width - 60) / (at.curr_test_time) * 0.9, scaleX, 0)
               End Sub)
    End Sub
End Class
