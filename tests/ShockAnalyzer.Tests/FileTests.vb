''' <summary>
''' Drives the main window end to end, each test starting from Clear and building its tests with
''' Imported, then using menus, grid cells and dialogs and checking grid cells, the current test's
''' channels and the files in TestData.Folder. Tests share Doc's module state (cTests, at,
''' current_test, total_tests) and globals such as subtest_filter, so they run in one collection.
''' Dialog answers are set up with Later before the call that opens the dialog. Globals a test
''' changes, such as test_sensor_length and the graph mode, are put back before it ends.
''' </summary>
<Collection("program")>
Public Class FileTests

    <Fact>
    Public Sub ImportedCsvIsAnalysedIntoItsSubtests()
        Ui.Run(Sub()
                   Clear()
                   Imported("IMPORT_A")
                   ' ImportTestFile sets total_tests from cTests.Count, so one import gives 1.
                   Assert.Equal(1, total_tests)
                   Assert.Equal("IMPORT_A", Cell(0, "name"))
                   Assert.Equal(2, at.number_of_subtests)
                   Assert.Equal("125.6; 250.9", Cell(0, "Vmax"))
                   Assert.Equal("50.2; 100.4", Cell(0, "Ften"))
                   Assert.Equal("25.1; 50.2", Cell(0, "Fcom"))
                   ' The subtest marks stand in the raw position as -1, -2, ...
                   Dim marks = Enumerable.Range(0, at.test_length).Select(Function(i) at.channels(i, 0)).Where(Function(v) v < 0).Distinct()
                   ' Distinct keeps the order in which the marks appear, so they are sorted to
                   ' compare with -1, -2, -3.
                   Assert.Equal({-1.0F, -2.0F, -3.0F}, marks.OrderByDescending(Function(v) v))
                   ' The offset column, after the force, is taken off each row's own force.
                   Dim force As Single = at.channels(100, 1)
                   ' The force is read before Clear drops this test, so it can be compared with
                   ' the second import.
                   Clear()
                   Imported("IMPORT_B", offset:=5)
                   Assert.Equal(force, at.channels(100, 1))
               End Sub)
    End Sub

    <Fact>
    Public Sub SavedTestLoadsBackTheSame()
        Ui.Run(Sub()
                   Clear()
                   Imported("SAVED_A")
                   ' The cell holds vbCrLf breaks; the header writes them joined by "|", as the
                   ' next asserts check.
                   Main.grd.Rows(0).Cells("comments").Value = "first" & vbCrLf & "second"
                   Dim header As String = at.GetHeaderBlock()
                   Assert.Contains("subtests=2", header)
                   ' Each of the two subtests has 3 laps, the same values the speed combo shows as
                   ' "1: 3" and "2: 3".
                   Assert.Contains("multi=3;3", header)
                   Assert.Contains("comments=first|second", header)
                   Dim before = {Cell(0, "Vmax"), Cell(0, "Ften"), Cell(0, "Fcom")}
                   Dim sample As Single = at.channels(3000, 4)
                   at.SaveTestFile()
                   Dim fichero As String = Path.Combine(TestData.Folder, "SAVED_A.shkx")
                   Assert.True(File.Exists(fichero))
                   Clear()
                   Main.OpenTestFile(fichero)
                   Assert.Equal("SAVED_A", Cell(0, "name"))
                   Assert.Equal(before, {Cell(0, "Vmax"), Cell(0, "Ften"), Cell(0, "Fcom")})
                   Assert.Equal("first" & vbCrLf & "second", Cell(0, "comments"))
                   Assert.Equal(sample, at.channels(3000, 4))
                   ' A test just loaded from its file is not marked as changed.
                   Assert.True(String.IsNullOrEmpty(Cell(0, "changed")))
               End Sub)
    End Sub

    <Fact>
    Public Sub RenamedTestReplacesTheFileOfItsOldName()
        Ui.Run(Sub()
                   Clear()
                   Imported("RENAME_A")
                   at.SaveTestFile()
                   ' Editing the name raises CellBeginEdit, which stores "RENAME_A" in
                   ' nombre_antiguo before the value changes; CellEndEdit then sets "*".
                   Main.grd.CurrentCell = Main.grd.Rows(0).Cells("name")
                   Main.grd.BeginEdit(True)
                   Main.grd.EditingControl.Text = "RENAME_B"
                   Main.grd.EndEdit()
                   Assert.Equal("*", Cell(0, "changed"))
                   ' mnSave goes through SelectRow, so the current cell's row is saved and the
                   ' file of the old name is replaced.
                   Main.mnSave.PerformClick()
                   Assert.False(File.Exists(Path.Combine(TestData.Folder, "RENAME_A.shkx")))
                   Assert.True(File.Exists(Path.Combine(TestData.Folder, "RENAME_B.shkx")))
               End Sub)
    End Sub

    <Fact>
    Public Sub MultiFileHoldsTheChannelsOfEveryRow()
        Ui.Run(Sub()
                   Clear()
                   Imported("MULTI_A")
                   ' Longer than a Short counts.
                   Imported("MULTI_B", 1.5, 34)
                   ' Row 0 is current, so mnSaveMulti's SelectRow picks MULTI_A and the multi file
                   ' is named after it.
                   Main.grd.CurrentCell = Main.grd.Rows(0).Cells("name")
                   at.SaveTestFile()
                   ' The name edited but kept: its single-test file stays.
                   Main.grd.BeginEdit(True)
                   Main.grd.EndEdit()
                   ' cTests is indexed from 1, so item 2 is grid row 1, MULTI_B.
                   Dim second As Single = CType(cTests(2), CTest).channels(0, 0)
                   Main.mnSaveMulti.PerformClick()
                   Assert.True(File.Exists(Path.Combine(TestData.Folder, "MULTI_A.shkx")))
                   Dim bytes = File.ReadAllBytes(Path.Combine(TestData.Folder, "MULTI_A_MULTI.shkx"))
                   ' The header, "#", then three channels of each row's samples.
                   Dim data As Integer = bytes.Length - 3 * 4 * (10000 + 34000)
                   Assert.Equal(CByte(Asc("#")), bytes(data - 1))
                   ' The second row's samples follow the first row's 3 * 4 * 10000 = 120000 bytes.
                   Assert.Equal(second, BitConverter.ToSingle(bytes, data + 3 * 4 * 10000))
               End Sub)
    End Sub

    <Fact>
    Public Sub ExcelExportHonoursHeaderRawAndSubtestFilter()
        Ui.Run(Sub()
                   Clear()
                   Imported("EXCEL_A")
                   Dim fichero As String = Path.Combine(TestData.Folder, "EXCEL_A.csv.txt")
                   ' subtest_filter = 1 selects the second subtest, shown in the header as
                   ' "Current Subtest=2".
                   export_header = 0 : export_raw = 1 : subtest_filter = 1
                   Later(Function() Press("OK"))
                   at.ExportExcel(fichero)
                   Dim lines = File.ReadAllLines(fichero)
                   Assert.StartsWith("Time; Subtest; Position; Speed (mm/s); Force (Kg)", lines(0))
                   Assert.Contains("SAMPLE; POSITION (raw); FORCE (raw)", lines(0))
                   Assert.EndsWith("Current Subtest=2", lines(0))
                   Assert.Equal(at.st_positions(1) - at.st_positions(0), lines.Length - 1)
                   ' The raw columns add fields to each data line, 11 in all.
                   Assert.Equal(11, lines(1).Split(";"c).Length)
                   export_header = 1 : export_raw = 0 : subtest_filter = -1
                   Later(Function() Press("OK"))
                   at.ExportExcel(fichero)
                   lines = File.ReadAllLines(fichero)
                   Assert.StartsWith("ShockAnalyzer V", lines(0))
                   ' With the program header first, the column line has to be searched for by its
                   ' "Time;" start.
                   Assert.Contains("Current Subtest=ALL", lines.First(Function(l) l.StartsWith("Time;")))
               End Sub)
    End Sub

    <Fact>
    Public Sub SpeedExportInterpolatesTheForceAtEachSpeedOfSpeedData()
        Ui.Run(Sub()
                   Clear()
                   ' A sensor longer than the table's 120 points.
                   Dim length As Short = test_sensor_length
                   ' 150 is larger than the speed table's 120 points.
                   test_sensor_length = 150
                   Imported("SPEED_A")
                   Dim fichero As String = Path.Combine(TestData.Folder, "SPEED_A.txt")
                   ' The table comes from the averaged speed loop whichever mode is shown.
                   Main.optX_FPT.Checked = True
                   Later(Function() Press("OK"))
                   at.ExportSpeed(fichero)
                   ' Put back before the asserts, so a failing assert cannot leave the global
                   ' changed for later tests.
                   test_sensor_length = length
                   ' Exporting the speed table does not switch the graph mode shown.
                   Assert.Equal(CInt(mode.FPT), modo)
                   Main.optX_FP.Checked = True
                   Dim lines = File.ReadAllLines(fichero)
                   Assert.Equal({"SPEED" & vbTab & "FORCE", "mm/s" & vbTab & "Kg (Rebound)"}, lines.Take(2))
                   Assert.InRange(Val(lines(3).Split(vbTab)(1)), 35, 50)
                   Dim compression = Array.IndexOf(lines, "mm/s" & vbTab & "Kg (Compression)")
                   ' The line two below the compression unit line holds speed " 100" and its
                   ' force.
                   Assert.Equal(" 100", lines(compression + 2).Split(vbTab)(0))
                   Assert.InRange(Val(lines(compression + 2).Split(vbTab)(1)), -25, -10)
               End Sub)
    End Sub

    <Fact>
    Public Sub RemovingAChangedTestAsksFirstAndCancelKeepsIt()
        Ui.Run(Sub()
                   Clear()
                   Imported("REMOVE_A")
                   Imported("REMOVE_B")
                   ' Only a row marked "*" makes the removal ask before going.
                   Main.grd.Rows(1).Cells("changed").Value = "*"
                   Main.grd.CurrentCell = Main.grd.Rows(1).Cells("name")
                   Later(Function() Press("Cancel"))
                   Main.mnRemove.PerformClick()
                   ' Cancel keeps the test.
                   Assert.Equal(2, total_tests)
                   Later(Function() Press("No"))
                   Main.mnRemove.PerformClick()
                   ' No removes the test without saving it.
                   Assert.Equal(1, total_tests)
                   Assert.Equal("REMOVE_A", Cell(0, "name"))
                   Main.grd.Rows(0).Cells("changed").Value = "*"
                   Later(Function() Press("Cancel"))
                   Main.mnRemoveAll.PerformClick()
                   Assert.Equal(1, total_tests)
                   ' A cancelled RemoveAll must leave cargando False, or Redraw and the grid
                   ' handlers would stop reacting.
                   Assert.False(Main.cargando)
                   Later(Function() Press("Yes"))
                   Main.mnRemoveAll.PerformClick()
                   Assert.Equal(0, Main.grd.RowCount)
                   ' Yes saves the changed test before every row is removed.
                   Assert.True(File.Exists(Path.Combine(TestData.Folder, "REMOVE_A.shkx")))
               End Sub)
    End Sub

    <Fact>
    Public Sub CommentsGoToTheRowAndTheSavedFile()
        Ui.Run(Sub()
                   Clear()
                   Imported("COMMENT_A")
                   Main.grd.CurrentCell = Main.grd.Rows(0).Cells("name")
                   Later(Function()
                             Dim f = Application.OpenForms.OfType(Of frmComments).FirstOrDefault()
                             ' Returns False while the form is not open yet.
                             If f Is Nothing Then Return False
                             ' Two lines, as typed with Return.
                             f.txtComments.Text = "Valve test" & vbLf & "see http://example.test/a"
                             Return Press("OK")
                         End Function)
                   Main.mnComments.PerformClick()
                   Assert.Equal("*", Cell(0, "changed"))
                   at.SaveTestFile()
                   Clear()
                   Main.OpenTestFile(Path.Combine(TestData.Folder, "COMMENT_A.shkx"))
                   ' Comments survive the save and reload with their vbCrLf breaks.
                   Assert.Equal("Valve test" & vbCrLf & "see http://example.test/a", Cell(0, "comments"))
                   ' Shown again and confirmed unchanged, the comment stays as it is.
                   Later(Function() Press("OK"))
                   ' The vbCrLf to vbLf and back conversion leaves an unchanged comment as it was.
                   Main.mnComments.PerformClick()
                   Assert.Equal("Valve test" & vbCrLf & "see http://example.test/a", Cell(0, "comments"))
               End Sub)
    End Sub

    <Fact>
    Public Sub ClickedLinkStartsTheBrowserWithItsAddress()
        Ui.Run(Sub()
                   Dim log As String = Path.Combine(Path.GetTempPath(), "IExplore.log")
                   ' Deleted first, so only this click can create the log.
                   File.Delete(log)
                   ' appdir is put first on PATH, with ":" as the separator, so the started
                   ' program is looked up there first.
                   Environment.SetEnvironmentVariable("PATH", appdir & ":" & Environment.GetEnvironmentVariable("PATH"))
                   Dim f As New frmComments
                   Raise(f.txtComments, "OnLinkClicked", New LinkClickedEventArgs("http://example.test/a"))
                   Assert.True(WaitFor(Function() File.Exists(log), 5))
                   Assert.Equal("http://example.test/a", File.ReadAllText(log).Trim())
               End Sub)
    End Sub

    <Fact>
    Public Sub ChoosingARowMakesItTheCurrentTest()
        Ui.Run(Sub()
                   Clear()
                   Imported("ROW_A")
                   Imported("ROW_B")
                   ' Setting CurrentCell raises CurrentCellChanged, whose SelectRow makes row 0
                   ' current and LoadSpeedCombo fills the combo from its "multi" cell.
                   Main.grd.CurrentCell = Main.grd.Rows(0).Cells("name")
                   Assert.Equal(0, current_test)
                   ' Grid row 0 is item 1 of cTests.
                   Assert.Same(cTests(1), at)
                   Assert.Equal({"All", "1: 3", "2: 3"}, Main.cmbViewSpeed.Items.Cast(Of String)())
               End Sub)
    End Sub

    <Fact>
    Public Sub CheckChangesSavesOnYesAndStopsOnCancel()
        Ui.Run(Sub()
                   Clear()
                   Imported("CHECK_A")
                   Main.grd.Rows(0).Cells("changed").Value = "*"
                   Later(Function() Press("Cancel"))
                   ' Cancel returns False so the caller stops, as FormClosing does.
                   Assert.False(at.CheckChanges())
                   Later(Function() Press("Yes"))
                   Assert.True(at.CheckChanges())
                   ' Yes saves the test and clears its "*".
                   Assert.Equal("", Cell(0, "changed"))
                   Assert.True(File.Exists(Path.Combine(TestData.Folder, "CHECK_A.shkx")))
               End Sub)
    End Sub
End Class
