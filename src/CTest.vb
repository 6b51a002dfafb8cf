''' <summary>
''' Holds one shock test recording and everything derived from it: raw and filtered sample channels,
''' subtest and lap sample marks, per-subtest peak speeds, forces and temperatures, lap-averaged
''' position-speed-force curves, and force tables at target speeds. Samples arrive live through
''' AddSample, StoreLap and StoreSubtest, or from disk through LoadTest (.shkx: a text header ended
''' by '#', then Single samples channel by channel) or ImportTest (.csv). Loaded data then passes
''' through old_ApplyFiltersToTest, AnalizarMaxMinTest, old_AnalyzeTest when not yet processed, and
''' CalculateInterpolationPFV. Each of these reads columns and fields that an earlier step wrote, so
''' their order matters. Results go to the frmMain.grd row at current_test and are written out by
''' SaveTestFile, ExportExcel and ExportSpeed.
''' </summary>
Public Class CTest
    '----------
    '    FILE
    '
    '----------
    Public Const MAX_LAPS As Integer = 20          ' maximum laps in a subtest
    ''' <summary>
    ''' Arrays sized with MAX_INTERP have MAX_INTERP + 1 slots (0..120). prepareAveragesLoop fills
    ''' all of them, but GetAveragesFileInfo saves only 0..119.
    ''' </summary>
    Public Const MAX_INTERP As Integer = 120       ' number of divisions for speed-force graph
    '----------
    ' Raw DATA
    '----------
    Public channels(,) As Single        ' original signals from test file
    ' a) speed and load cell are filtered first
    ' b) speed and displacement are interpolated
    Public st_positions(MAX_SUBTESTS) As Integer    ' laps marks at original file
    ''' <summary>
    ''' Holds the sample index where each lap of a subtest starts. StoreLap writes the next lap's
    ''' start, and StoreSubtest seeds column 0 of the following subtest's row.
    ''' </summary>
    Public st_laps(MAX_SUBTESTS, MAX_LAPS) As Integer   ' updated laps
    ''' <summary>
    ''' Lap count per subtest. When loading it is filled from the "multi" list by ProcessSTturns.
    ''' While recording it is counted up by StoreLap and StoreSubtest. old_AnalyzeTest counts it
    ''' down through curr_test_turns.
    ''' </summary>
    Public st_turns(MAX_SUBTESTS) As Integer        ' Number of laps of every subtest
    ''' <summary>
    ''' LoadTest sets "2.0" before reading the header, so ProcessPeaksFile ignores peak lines unless
    ''' a file_version line appears earlier in the header. The constructor sets "2.1.5".
    ''' </summary>
    Public file_version As String       ' classic or updated
    ''' <summary>
    ''' Number of channel columns in the binary block that LoadTest reads. GetHeaderBlock replaces 0
    ''' with CH_COUNT_ARRAY before writing chcount.
    ''' </summary>
    Public number_of_channels As Integer 'Classic Mode, only 3 channels -> old files
    Public number_of_subtests As Integer
    ''' <summary>
    ''' AddSample stops the recording once counter reaches this sample count.
    ''' </summary>
    Public max_test_length As Long

    '----------
    ' FILTERED DATA (current sample)
    '----------
    Protected posf As Single
    ''' <summary>
    ''' Per-sample working values set by old_DataAnalysis and AddSample and read by CheckLimits.
    ''' GetAveragesFileInfo also overwrites them as scratch.
    ''' </summary>
    Protected speed As Single
    Protected force As Single
    Protected temp As Single

    ''' <summary>
    ''' Minimum sample spacing between two marks accepted by StoreMarks. It is also the step of the
    ''' default target speeds that CalculateInterpolationPFV builds.
    ''' </summary>
    Const MIN_GAP As Integer = 100 '(old analyzer constant)

    '-------------------------------------------
    '           Averaged test vectors
    '-------------------------------------------
    Public mPos(MAX_SUBTESTS, MAX_INTERP) As Single
    ''' <summary>
    ''' mPos, mSpeed and mForce hold running sums over laps at each resampled point, not means,
    ''' until GetAveragedData divides them by vueltas_pos.
    ''' </summary>
    Public mSpeed(MAX_SUBTESTS, MAX_INTERP) As Single
    Public mForce(MAX_SUBTESTS, MAX_INTERP) As Single
    ''' <summary>
    ''' Number of laps summed into each point. GetAveragedData resets it to 1 after it stores the
    ''' mean.
    ''' </summary>
    Public vueltas_pos(MAX_SUBTESTS, MAX_INTERP) As Integer
    Public tmp_pos(,) As Single          ' used for storing temporal values at st files
    ''' <summary>
    ''' StoreMarks sets this to the sample of the last accepted mark. StoreSubtest resets it to 0 so
    ''' the first mark of a new subtest is not rejected by MIN_GAP.
    ''' </summary>
    Public last_pos As Integer           ' position of next sample
    Public old_discard_startoftest_if_bad_position As Boolean

    '-------------------------------------------
    '    Averages for speed-force graph
    '-------------------------------------------
    Public number_of_target_speeds As Integer       ' number of intervals (target speeds)
    ''' <summary>
    ''' These three tables have 26 slots each, so number_of_target_speeds must stay at 26 or below.
    ''' CalculateInterpolationPFV fills index 0 to number_of_target_speeds - 1.
    ''' </summary>
    Public target_speeds_v(25) As Single               ' actual speed_i saved for interpolation
    Public target_forces_ten_v(25) As Single           ' actual Ften_i saved for interpolation
    Public target_forces_com_v(25) As Single           ' actual Fcom_i saved for interpolation

    '----------
    ' Control
    '----------
    Public test_init As Long
    ''' <summary>
    ''' Sample count of the test. LoadTest and ImportTest take it from the data, and
    ''' StartTestProcess rereads it from the grid "length" cell.
    ''' </summary>
    Public test_length As Long
    ''' <summary>
    ''' Index of the sample being recorded (AddSample) or analysed (old_DataAnalysis).
    ''' old_NewSubTest moves it forward to the next lap start.
    ''' </summary>
    Public counter As Long
    ''' <summary>
    ''' Samples seen since the current subtest began. Peak collection waits until it passes 2
    ''' (AddSample), 5 (CheckLimits) or 100 (old_DataAnalysis).
    ''' </summary>
    Public pos_rel As Long
    Public prev_counter As Long
    Public test_direction As Single
    ''' <summary>
    ''' Midpoint of the position range, set by AnalizarMaxMinTest or CorrectPotOffset or read from
    ''' the header. old_ApplyFiltersToTest subtracts it so the filtered position is centred on zero.
    ''' </summary>
    Public test_center As Single    ' eq zero_value
    ''' <summary>
    ''' Set to 1 by old_AnalyzeTest or by a "subtests" header line. Once it is 1,
    ''' old_ApplyFiltersToTest does nothing and the analysis stores no new marks.
    ''' </summary>
    Public test_processed As Short

    ''' <summary>
    ''' Start beyond any real position so the first scanned sample replaces them; ResetFilters
    ''' restores the same values.
    ''' </summary>
    Public MaxPosT As Single = -10000
    Public min_pos As Single = 10000
    Public multi_test_turns As String
    Public target_speeds As String
    '----------
    '    MAX
    '----------
    Public spring_offset As Single
    ''' <summary>
    ''' spring_offset and spring_slope define the spring force removed by CalcCompensation: offset +
    ''' slope * position.
    ''' </summary>
    Public spring_slope As Single
    Public nombre_antiguo As String
    Public position As Double
    Public max_time As Double
    ''' <summary>
    ''' Test-wide force extremes. CheckLimits stores Fcom as the magnitude of the most negative
    ''' force and Ften as the largest positive one. AnalizarMaxMinTest and AnalizarSpringComp use
    ''' the opposite signs.
    ''' </summary>
    Public Ften As Single
    Public Fcom As Single
    ''' <summary>
    ''' Same extremes taken after CalcCompensation has removed the spring force.
    ''' </summary>
    Public Ften_comp As Single
    Public Fcom_comp As Single
    Public maxSec As Single
    Public minSpeed As Single
    Public maxSpeed As Single
    Public maxLength As Single
    Public minLength As Single
    Public maxPosForce As Single
    Public maxtemp As Single
    Public mintemp As Single

    Public cadena_maxspeed As String
    Public cadena_minspeed As String
    Public cadena_maxforce As String
    Public cadena_minforce As String
    Public cadena_temp As String
    Public cadena_length As String
    Protected primera_vuelta As Boolean = True
    '--------------------------------------
    '           PROCESSING VARIABLES
    '--------------------------------------
    ' subtests are separated in laps, generally two laps per subtest
    ' processed values are average or max values for every lap (peak) and subtest
    '----------------------
    '     CTest methods
    '----------------------
    Public curr_test_start As Long          ' markers for test processing (current processed range)
    ''' <summary>
    ''' curr_test_start, curr_test_end, curr_test_len and curr_test_time are set by UpdateTestLimits
    ''' and give the sample range that ExportExcel writes.
    ''' </summary>
    Public curr_test_end As Long
    Public curr_test_len As Long
    Public curr_test_time As Single
    Public curr_test_turns As Integer       ' current number of laps to analyze
    Public curr_lap As Integer
    Public curr_subtest As Integer

    ' Peak force and velocity values
    Public pfv_speed_max(MAX_SUBTESTS) As Single
    ''' <summary>
    ''' Per-subtest peaks. pfv_speed_min and pfv_force_min store the magnitude of the most negative
    ''' value as a positive number, and GetPeakForce turns it back into a force.
    ''' </summary>
    Public pfv_speed_min(MAX_SUBTESTS) As Single
    Public pfv_force_max(MAX_SUBTESTS) As Single
    Public pfv_force_min(MAX_SUBTESTS) As Single
    ''' <summary>
    ''' Declared As Object, so comparisons in AddSample and old_DataAnalysis and the formatting in
    ''' UpdateMaxStrings run through late binding.
    ''' </summary>
    Public pfv_temp(MAX_SUBTESTS) As Object
    ''' <summary>
    ''' When False, old_CheckNewTurn records no lap start and skips averaging, and old_DataAnalysis
    ''' collects no peaks. It is cleared when a subtest ends and set again at the next lap.
    ''' </summary>
    Protected draw As Boolean

#Region "Test Structure"

    ''' <summary>
    ''' Only adds a grid row when a name is given. It does not read the file; LoadTest or ImportTest
    ''' do that.
    ''' </summary>
    Public Sub New(filename As String)
        '---- Results and Averaged data
        max_test_length = maxLengthTime * SAMPLES_PER_SECOND

        ' High start value so the first real temperature becomes the minimum.
        mintemp = 10000

        ' AddTest sizes channels and fills the new grid row, and uses filename only as the row
        ' name.
        If filename <> "" Then AddTest(filename)
        ' temporary solution. Some variables takes and array of values (peak force CW and CCW, max speed) and this is normally saved as string
        For i As Short = 0 To MAX_SUBTESTS
            pfv_force_max(i) = 0
            pfv_force_min(i) = 0
        Next

        ' Set last, so this value stays even if AddTest ran.
        file_version = "2.1.5"
    End Sub

    ''' <summary>
    ''' Parses a semicolon list of per-subtest peak values for one lowercased header key. pos is the
    ''' subtest index from 0. For example "maxspeedt" with " 120; 250;" gives pfv_speed_max(0)=120
    ''' and pfv_speed_max(1)=250. The loop ends when s1 becomes empty, so parse must shorten s1.
    ''' </summary>
    Protected Sub ProcessPeaksFile(s0 As String, s1 As String)
        Dim pos As Short = 0
        ' Files still marked "2.0" when the peak lines are reached are skipped here. The values
        ' then come from old_AnalyzeTest instead.
        If file_version = "2.0" Then
        Else
            Dim tmp As Single
            While s1 <> ""
                ' Val skips the blanks that Str puts before positive numbers when the header is
                ' written.
                tmp = Val(parse(s1, ";"))
                Select Case s0
                    ' maxspeedt also fills the min slot. A later minspeedt line overwrites it, and
                    ' GetHeaderBlock writes MaxSpeedT before MinSpeedT.
                    Case "maxspeedt"
                        pfv_speed_max(pos) = tmp
                        pfv_speed_min(pos) = tmp
                    Case "minspeedt"
                        pfv_speed_min(pos) = tmp
                    Case "maxforcet", "ften"
                        pfv_force_max(pos) = tmp
                    Case "fcom"
                        pfv_force_min(pos) = tmp
                    Case "maxtempt"
                        pfv_temp(pos) = tmp
                End Select
                pos += 1
            End While
        End If
    End Sub

    ''' <summary>
    ''' Fills st_turns from a list such as "2;3;", which gives st_turns(0)=2 and st_turns(1)=3. It
    ''' stops after MAX_SUBTESTS entries, so slot MAX_SUBTESTS is never filled here.
    ''' </summary>
    Protected Sub ProcessSTturns(s1 As String)
        Dim pos As Short = 0
        ' Both conditions are checked before each parse, so extra entries beyond MAX_SUBTESTS are
        ' left in s1 and ignored.
        While s1 <> "" And pos < MAX_SUBTESTS
            st_turns(pos) = Val(parse(s1, ";"))
            pos += 1
        End While
    End Sub

    ''' <summary>
    ''' Reads one line written by GetAveragesFileInfo, such as " 0 : ( 1.5; 20; 30); ( 2; 21; 31);
    ''' ". The text before ":" selects the subtest, and each "(p; s; f)" group fills the next point.
    ''' </summary>
    Protected Sub ProcessAverageSTfileData(s1 As String)
        Dim s0 As String
        ' Sets the shared curr_subtest field, so the value persists after the call.
        curr_subtest = Val(parse(s1, ":"))
        Dim count As Short = 0
        ' count stops at MAX_INTERP, matching the 120 groups that were saved. The trailing "; "
        ' after the last group is therefore never parsed.
        While s1 <> "" And count < MAX_INTERP
            s0 = parse(s1, ")")

            s0 = Replace(s0, "(", "")
            s0 = Replace(s0, ")", "")
            ' From the second group on, the piece starts with the ";" left after the previous ")".
            ' For example "; ( 2; 21; 31" becomes ";  2; 21; 31" after the Replace, then loses its
            ' leading ";".
            If Left(s0, 1) = ";" Then s0 = Mid(s0, 2)
            mPos(curr_subtest, count) = Val(parse(s0, ";"))
            mSpeed(curr_subtest, count) = Val(parse(s0, ";"))
            mForce(curr_subtest, count) = Val(parse(s0, ";"))
            ' The stored values are already means, so the count is set to 1 and GetAveragedData
            ' leaves them unchanged.
            vueltas_pos(curr_subtest, count) = 1
            count += 1
        End While
    End Sub

    ''' <summary>
    ''' Joins one peak value per subtest as "v;v;". The keys are case-sensitive and are not the
    ''' header names: "min_force" feeds the Fcom line. Any other key returns an empty string.
    ''' </summary>
    Protected Function GetPeakValuesStr(typestr As String) As String
        Dim s As String = ""
        For f As Short = 0 To number_of_subtests - 1
            Select Case typestr
                Case "MaxSpeedT"
                    s &= Str(pfv_speed_max(f)) & ";"
                Case "MinSpeedT"
                    s &= Str(pfv_speed_min(f)) & ";"
                Case "MaxForceT"
                    s &= Str(pfv_force_max(f)) & ";"
                ' The stored magnitude is written unsigned, and ProcessPeaksFile reads it back
                ' into pfv_force_min through the "fcom" key.
                Case "min_force"
                    s &= Str(pfv_force_min(f)) & ";"
                Case "MaxTempT"
                    s &= Str(pfv_temp(f)) & ";"
            End Select
        Next f

        Return s
    End Function

    ''' <summary>
    ''' Builds the text header of a .shkx file as key=value lines ending in CRLF. LoadTest reads it
    ''' back by splitting at "=" and lowercasing the key. Line order matters on load: file_version
    ''' must come before the peak lines, and subtests before subtests_positions.
    ''' </summary>
    Public Function GetHeaderBlock() As String
        ' A test that was never given a channel count is saved as having CH_COUNT_ARRAY channels.
        If number_of_channels = 0 Then number_of_channels = CH_COUNT_ARRAY

        ' Cell values come from the grid row at Doc.current_test, while the numeric fields come
        ' from this instance.
        Dim r As DataGridViewRow = frmMain.grd.Rows(Doc.current_test)
        Dim s As String

        s = "ShockAnalyzer V" & fecha_software & vbCrLf
        s &= "version=" & version_software & vbCrLf

        ' Placed before the peak lines so that ProcessPeaksFile sees a version other than "2.0"
        ' when the file is loaded.
        s &= "file_version=" & file_version & vbCrLf
        s = s & "name=" & r.Cells("name").Value & vbCrLf
        s = s & "type=" & r.Cells("type").Value & vbCrLf
        s = s & "length=" & r.Cells("length").Value & vbCrLf
        s &= "chcount=" & number_of_channels & vbCrLf
        s &= "subtests=" & number_of_subtests & vbCrLf
        s = s & "multi=" & r.Cells("multi").Value & vbCrLf
        s = s & "target_speeds=" & r.Cells("target_speeds").Value & vbCrLf
        s = s & "max_time=" & r.Cells("Time").Value & vbCrLf


        ' On load this line and the blank lines match no key and are ignored.
        s &= vbCrLf & "//Note: all units below are System Units (mm, kg, and ºC)" & vbCrLf
        s &= "MaxSpeedT=" & GetPeakValuesStr("MaxSpeedT") & vbCrLf
        s &= "MinSpeedT=" & GetPeakValuesStr("MinSpeedT") & vbCrLf
        s &= "Ften=" & GetPeakValuesStr("MaxForceT") & vbCrLf
        s &= "Fcom=" & GetPeakValuesStr("min_force") & vbCrLf
        s &= "MaxTempT=" & Str(maxtemp) & vbCrLf

        s &= "spring_slope=" & Str(spring_slope) & vbCrLf
        s &= "spring_offset=" & Str(spring_offset) & vbCrLf
        s &= "lmax=" & Str(MaxPosT) & vbCrLf
        s &= "lmin=" & Str(min_pos) & vbCrLf
        s &= "center=" & Str(test_center) & vbCrLf

        s &= vbCrLf
        ' Line breaks in comments become "|" because the header is read line by line; LoadTest
        ' turns "|" back into CRLF. LoadTest stops reading the header at the first '#' byte, so a
        ' '#' anywhere in this text ends the header there.
        s &= "comments=" & Replace(CStr(r.Cells("comments").Value), vbCrLf, "|") & vbCrLf
        s = s & "datetime=" & r.Cells("date").Value & vbCrLf
        s &= "subtests_positions="
        ' Writes number_of_subtests + 1 values (indexes 0 to n), the same count LoadTest reads
        ' back.
        For f As Integer = 0 To number_of_subtests
            s &= st_positions(f) & ";"
        Next f
        s &= vbCrLf
        Return s
    End Function

#End Region

    '---------------------------------------
    '             TEST FILE
    '---------------------------------------
    Protected Function AddTest(ByRef nombre As String) As DataGridViewRow
        ' A new test starts with the latest spring compensation settings.
        spring_offset = latest_spring_offset
        spring_slope = latest_spring_slope
        frmMain.cargando = True
        Try
            ' If adding the row fails the message is shown and the method goes on, then uses
            ' whatever row is last in the grid.
            frmMain.grd.Rows.Add()

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)
        End Try
        frmMain.cargando = False

        ' After a successful Add the last row is the new one, and the caller receives it.
        Dim r As DataGridViewRow = frmMain.grd.Rows(frmMain.grd.Rows.Count - 1)

        ' Reallocates channels, dropping any earlier samples. The array has maxLengthTime *
        ' SAMPLES_PER_SECOND + 1 rows and CH_COUNT_ARRAY + 1 columns.
        ReDim channels(maxLengthTime * SAMPLES_PER_SECOND, CH_COUNT_ARRAY)
        frmMain.cargando = True
        r.Cells("view").Value = True
        r.Cells("name").Value = nombre
        color_ensayo(r)

        r.Cells("date").Value = Now
        r.Cells("comments").Value = test_comment
        r.Cells("sensor_length").Value = Str(test_sensor_length)
        r.Cells("channels").Value = CH_COUNT_FILE
        r.Cells("multi").Value = new_multi_test
        target_speeds = new_target_speeds
        r.Cells("target_speeds").Value = new_target_speeds
        frmMain.cargando = False
        frmMain.estado.Panels(0).Text = total_tests & " cTests"
        Return r
    End Function

    ''' <summary>
    ''' Builds filtered position (CHPOS_F), filtered force (CHCELL_F) and speed (CHVEL) from the raw
    ''' columns using chains of two-point averages. Each stage averages its own previous output with
    ''' the stage before it; the position output is stage filter_size. For example, with filter_size
    ''' 2, a first raw value of 10 sets all stages to 10. A next raw value of 14 gives stage 1 = 12
    ''' and stage 2 = 11. The lists hold 51 values, so filter_size can be at most 50.
    ''' </summary>
    Public Sub old_ApplyFiltersToTest()
        Dim posf_list(50) As Double '  filter_size =50
        Dim fuerza_lc_list(50) As Double
        Dim smp As Single

        Dim posf As Single, posf_prev As Single
        Dim es_primero As Boolean = True
        Dim count As Integer
        ' Tests already processed keep the filtered columns they have, for example those loaded
        ' from a file.
        If test_processed = 1 Then Exit Sub

        ResetFilters()
        Dim j As Long
        For j = 0 To test_length
            ' Samples with a raw position of zero or below, such as the negative marks from
            ' StoreMarks, keep the previous filtered position and force, so the filtered columns
            ' carry the last value across them.
            If channels(j, CHPOS) > 0 Then
                posf_list(0) = channels(j, CHPOS)
                ' On the first sample every stage is seeded with the raw value, so the output does
                ' not ramp up from zero.
                For count = 1 To filter_size
                    If es_primero Then
                        posf_list(count) = posf_list(count - 1)
                    Else
                        posf_list(count) = (posf_list(count) + posf_list(count - 1)) / 2
                    End If
                Next count
                ' The centre must be known before this call; ImportTest runs AnalizarMaxMinTest
                ' first, and LoadTest reads it from the header.
                posf = posf_list(filter_size) - test_center

                fuerza_lc_list(0) = channels(j, CHCELL)
                ' The force chain is shortened by load_cell_delay stages so it lags the position
                ' less. If the delay exceeds filter_size the force is used unfiltered.
                Dim p2 As Integer = filter_size - load_cell_delay
                If p2 < 0 Then p2 = 0
                For count = 1 To p2
                    If es_primero Then
                        fuerza_lc_list(count) = fuerza_lc_list(count - 1)
                    Else
                        fuerza_lc_list(count) = (fuerza_lc_list(count) + fuerza_lc_list(count - 1)) / 2
                    End If
                Next count
                ' This writes the shared force field, not a local variable.
                force = fuerza_lc_list(p2)
            End If

            ' Speed is the negated change of the filtered position divided by DT, so a falling
            ' position gives a positive speed.
            smp = -(posf - posf_prev) / DT
            posf_prev = posf
            channels(j, CHPOS_F) = posf
            channels(j, CHCELL_F) = force

            ' Sample 0 has no previous position, so its speed is left as it was.
            If j > 0 Then channels(j, CHVEL) = smp
            es_primero = False
        Next j

    End Sub

    ''' <summary>
    ''' Copies the summary strings and settings into the grid row at current_test. It does nothing
    ''' if there are no rows, if the index is out of range, or if the row's "view" box is unchecked.
    ''' </summary>
    Public Sub UpdateGrid()
        If frmMain.grd.RowCount = 0 Then Exit Sub
        If current_test < 0 Or current_test >= total_tests Then Exit Sub
        ' UpdateMaxStrings runs only after these guards pass, so the cadena_ strings can be stale
        ' when the row is hidden.
        If Not frmMain.grd.Item("view", current_test).Value Then Exit Sub

        UpdateMaxStrings()
        frmMain.cargando = True
        With frmMain.grd.Rows(current_test)
            .Cells("Time").Value = myFormat(max_time, 2)
            .Cells("Vmax").Value = cadena_maxspeed
            ' Tooltips put one value per line with its unit. For example "120; 250" becomes " 120
            ' <unit>", a line break, then "  250 <unit>".
            .Cells("Vmax").ToolTipText = " " & Replace(cadena_maxspeed & ";", ";", " " & str_speed & vbCrLf)
            .Cells("Vmin").Value = cadena_minspeed
            .Cells("Ften").Value = cadena_maxforce
            .Cells("Ften").ToolTipText = " " & Replace(cadena_maxforce & ";", ";", " " & str_force & vbCrLf)
            .Cells("Fcom").Value = cadena_minforce
            .Cells("Fcom").ToolTipText = " " & Replace(cadena_minforce & ";", ";", " " & str_force & vbCrLf)
            .Cells("tmax").Value = cadena_temp
            .Cells("tmax").ToolTipText = " " & Replace(cadena_temp & ";", ";", " " & str_temp & vbCrLf)
            ' Length and the maximos cell are read from at, not from this instance.
            .Cells("length").Value = at.test_length
            .Cells("maximos").Value = at.maxSpeed & ";" & at.minSpeed
            .Cells("spring_offset").Value = Str(ToUserUnits(spring_offset, UT.FORCE))
            .Cells("spring_slope").Value = Str(ToUserUnits(spring_slope, UT.SLOPE))
        End With
        frmMain.cargando = False
    End Sub

    ''' <summary>
    ''' Rebuilds the display strings, one value per subtest joined by "; ", in user units with the
    ''' configured number of decimals. Forces come from GetPeakForce, so spring compensation is
    ''' applied when enabled.
    ''' </summary>
    Public Sub UpdateMaxStrings()
        Dim subtest As Integer
        cadena_maxspeed = "" : cadena_minspeed = ""
        cadena_maxforce = "" : cadena_minforce = ""
        cadena_temp = ""
        For subtest = 0 To number_of_subtests - 1
            If cadena_maxspeed <> "" Then cadena_maxspeed &= "; "
            cadena_maxspeed &= myFormat(ToUserUnits(pfv_speed_max(subtest), UT.VEL), dec_speed)

            If cadena_minspeed <> "" Then cadena_minspeed &= "; "
            cadena_minspeed &= myFormat(ToUserUnits(pfv_speed_min(subtest), UT.VEL), dec_speed)

            If cadena_maxforce <> "" Then cadena_maxforce &= "; "
            ' Argument 1 gives the positive (tension) peak and 0 gives the negative one as a
            ' magnitude.
            cadena_maxforce &= myFormat(ToUserUnits(GetPeakForce(subtest, 1), UT.FORCE), dec_force)

            If cadena_minforce <> "" Then cadena_minforce &= "; "
            cadena_minforce &= myFormat(ToUserUnits(GetPeakForce(subtest, 0), UT.FORCE), dec_force)

            If cadena_temp <> "" Then cadena_temp &= "; "
            ' A single test-wide check: if maxtemp is above MAX_TC_VAL, every subtest shows "-".
            If maxtemp > MAX_TC_VAL Then
                cadena_temp &= "-"
            Else
                cadena_temp &= myFormat(ToUserUnits(pfv_temp(subtest), UT.TEMP), 1)
            End If
        Next subtest
    End Sub
    '------------------------------------------------
    '                   GENERAL FUNCTIONS
    '------------------------------------------------

    Protected Function old_CheckNewTurn(posf As Double) As Boolean
        Dim pos_max As Object = state_machine.IsPositionMax(posf)
        Dim salto As Boolean
        ' A position maximum counts only after the first two samples.
        If pos_max > 0 And Doc.at.counter > 1 Then
            'detects new turn
            pos_max = Doc.at.counter
            Dim tic_entre_laps As Long = pos_max - prev_mark_pos
            ' Rejects a lap shorter than 100 samples or shorter than one seventh of the last
            ' accepted lap. For example, with mean_t_laps 1400 the limit is 200, so a gap of 150
            ' is ignored as noise.
            If tic_entre_laps < 100 Or tic_entre_laps < mean_t_laps / 7 Then Exit Function
            ' Keeps the length of the last accepted lap, not an average.
            mean_t_laps = tic_entre_laps
            ' averages inside turn, max-min peak position
            salto = True
            ' The first lap after draw was cleared only turns drawing on; its start is not stored
            ' in st_laps.
            If draw Then
                If curr_lap < MAX_LAPS Then st_laps(curr_subtest, curr_lap) = Doc.at.counter
            Else
                draw = True
            End If
            If curr_lap = 1 Then
                test_first_loop_sample = max_time / DT
            End If
            ' The lap from the previous mark to this one is added to the averages only during a
            ' first analysis.
            If test_processed = 0 AndAlso draw Then prepareAveragesLoop(prev_mark_pos, pos_max)
            prev_mark_pos = pos_max
            curr_test_turns -= 1
            curr_lap += 1

            ' curr_test_turns counts down the laps left in the subtest. At zero, old_NewSubTest
            ' closes the subtest and moves counter to the next lap start.
            If curr_test_turns = 0 Then      ' calculate max values for current subtest
                draw = False
                old_NewSubTest(pos_max)
            Else
                draw = True
                If test_processed = 0 Then
                    StoreMarks(pos_max)
                End If
            End If
        End If

    End Function


    '------------------------------------------------------------
    '                              SUBTESTS
    '------------------------------------------------------------
    Protected Sub old_NewSubTest(ByRef pos_max As Long)
        ' Marks the end of the subtest at whichever is earlier, counter or the detected maximum.
        Dim s As Integer = IIf(counter < pos_max, counter, pos_max)
        If test_processed = 0 Then
            StoreMarks(s)
        End If
        pos_rel = 0
        curr_lap = 0
        curr_subtest += 1
        ' Counts the subtest being opened. old_AnalyzeTest later sets number_of_subtests back to
        ' curr_subtest.
        number_of_subtests = curr_subtest + 1
        curr_test_turns = st_turns(curr_subtest)
        Dim cnt_pos As Long = counter
        state_machine.NewLap = False
        ' Samples up to the next lap start detected by state_machine are skipped. They are neither
        ' analysed nor averaged, and counter jumps there.
        Do While cnt_pos < test_length
            posf = channels(cnt_pos, CHPOS_F)
            state_machine.IsPositionMax(posf)
            If state_machine.NewLap Then Exit Do
            cnt_pos += 1
        Loop

        counter = cnt_pos
        s = IIf(cnt_pos < pos_max, cnt_pos, pos_max)
        ' A subtest end loaded from the header is kept; only an empty slot gets the new position.
        If st_positions(curr_subtest - 1) = 0 Then
            st_positions(curr_subtest - 1) = cnt_pos
        End If
        pos_max = cnt_pos

    End Sub

    ''' <summary>
    ''' Moves pos_start past a rising stretch and then to where the position first rises above the
    ''' value at that point, within 200 samples. The result is returned through pos_start and stored
    ''' as a mark during a first analysis.
    ''' </summary>
    Protected Sub old_SearchTrueStart(ByRef pos_start As Long)
        pos_start += 1
        Dim speed_cur As Single, speed_pos As Single
        Dim s As Long
        Dim round_curr As Single = channels(pos_start, CHPOS_F)
        ' Advances while the filtered position stays at or above its value at the starting sample,
        ' or until the end of the test.
        Do
            pos_start += 1
            speed_pos = channels(pos_start, CHPOS_F)
        Loop While (pos_start < test_length And speed_pos >= round_curr)
        s = pos_start
        Dim pos_dist As Single = channels(s, CHPOS_F)
        ' speed_cur turns negative when the position exceeds pos_dist; pos_start is then set one
        ' sample past that point.
        Do
            speed_pos = channels(s, CHPOS_F)
            speed_cur = pos_dist - speed_pos     ' find lowest speed
            s += 1
            If (speed_cur < 0) Then
                pos_start = s   ' exit when speed change begins
                Exit Do
            End If
        Loop While s < pos_start + 200 And s < test_length

        ' Marks are written only for in-range positions and only during a first analysis.
        If pos_start < test_length And test_processed = 0 Then   ' store actual positions if only processing the test
            StoreMarks(pos_start)
        End If

    End Sub
    '------------------------------------------------------------
    '       fix_MISSING_RESULTS_LOOPS
    '------------------------------------------------------------
    Protected Sub prepareAveragesLoop(start_sample As Long, end_sample As Long)
        Dim position_next As Single, position_curr As Single
        Dim force_curr As Single, force_next As Single
        Dim speed_curr As Single, speed_next As Single
        Dim speed_max As Single, speed_min As Single

        ' An empty or reversed lap adds nothing.
        If end_sample <= start_sample Then Exit Sub

        Dim range As Long = end_sample - start_sample
        Dim muestra As Single
        Dim nueva_muestra As Single
        Dim position_ajustada As Single
        Dim speed_ajustada As Single
        Dim force_ajustada As Single
        Dim delta_pos As Single = range / (MAX_INTERP)
        Dim i As Short, j As Single
        For i = 0 To MAX_INTERP Step 1
            ' Maps point i to a fractional sample offset. For example, a 250-sample lap gives i=1
            ' an offset of 2.0833: sample start+2 weighted 0.9167 and start+3 weighted 0.0833.
            muestra = range * i / (MAX_INTERP)
            j = Math.Truncate(muestra)
            nueva_muestra = muestra - j
            j += start_sample
            position_curr = channels(j, CHPOS_F)
            ' At i = MAX_INTERP, j is end_sample, so sample end_sample + 1 must exist in channels.
            position_next = channels(j + 1, CHPOS_F)
            position_ajustada = position_curr * (1 - nueva_muestra) + position_next * nueva_muestra

            force_curr = channels(j, CHCELL_F)
            force_next = channels(j + 1, CHCELL_F)
            force_ajustada = force_curr * (1 - nueva_muestra) + force_next * nueva_muestra

            speed_curr = channels(j, CHVEL)
            speed_next = channels(j + 1, CHVEL)
            speed_ajustada = speed_curr * (1 - nueva_muestra) + speed_next * nueva_muestra

            ' Spring compensation is applied to the interpolated force using the interpolated
            ' position before it is summed.
            CalcCompensation(force_ajustada, position_ajustada)

            ' Values are added to running sums, and vueltas_pos counts the laps, so
            ' GetAveragedData can later divide.
            mPos(curr_subtest, i) += position_ajustada
            mForce(curr_subtest, i) += force_ajustada
            mSpeed(curr_subtest, i) += speed_ajustada
            ' speed_max and speed_min start at 0 and are local, so only positive peaks and
            ' negative troughs are tracked. Their point indexes go to pos_max_speed and
            ' pos_min_speed.
            If speed_max < speed_ajustada Then
                speed_max = speed_ajustada : pos_max_speed = i
            ElseIf speed_min > speed_ajustada Then
                speed_min = speed_ajustada : pos_min_speed = i
            End If

            vueltas_pos(curr_subtest, i) += 1
        Next i
        range = 0
    End Sub

    Protected Sub CheckLimits()
        'load current value for every variable that needs be saved.
        '2nd pass: Ften, Fcom, Max Temp, etc.
        'must be done before average calc (temp is sample variable)
        If pos_rel > 5 Then
            ' Fcom keeps the magnitude of the most negative force seen, and Ften the largest
            ' positive force.
            If -force > Fcom Then Fcom = -force
            If force > Ften Then Ften = force
            If temp > maxtemp Then maxtemp = temp
            If temp < mintemp Then mintemp = temp
        End If
    End Sub

    '+-------------------------------------
    '|          IMPORT NORMAL TEST
    '|
    '+
    'import the file indicated by param argument. Autocomplete all required variables.
    Public Sub ImportTest(ByRef filename As String)
        Dim pa As Integer, pb As Integer, pc As Integer, pd As Integer, pe As Integer
        Dim linea As String
        Dim m As DataGridViewRow
        Dim channel_num As Integer
        Dim nombre As String

        Dim leido As String = ""
        Dim param As String = ""
        Dim dir As String = ""
        nombre = filename
        ' Splits the path at its last backslash into dir and nombre.
        Do
            pb = InStr(pb + 1, filename, "\")
            If pb > 0 Then
                dir = Left(filename, pb - 1)
                nombre = Mid(filename, pb + 1)
            End If
        Loop While pb <> 0
        ' The directory changes even when the extension check below then rejects the file.
        If dir <> "" Then ChangeDir(dir)
        ' "Extract substrings DIR NAME"
        If LCase(Right(filename, 4)) <> ".csv" Then Exit Sub

        ' The new row index equals total_tests, since AddTest appends one row.
        current_test = total_tests
        Dim myFile = New System.IO.StreamReader(filename)

        If LCase(Right(nombre, 4)) = ".csv" Then nombre = Left(nombre, Len(nombre) - 4)
        ' AddTest reallocates channels, so earlier samples of this instance are lost.
        m = AddTest(UCase(nombre))
        frmMain.cargando = True

        at.pos_rel = 0
        at.counter = 0
        ' -1 means the column was not found. Select Case on pos never matches -1, so absent
        ' columns are skipped.
        pa = -1 : pb = -1 : pd = -1 : pe = -1 : pc = -1
        Dim s_p As Integer = 0
        linea = myFile.ReadLine()
        leido = linea : leido = leido.Replace(" ", "")
        'Search channel
        For pos = 0 To 14
            ' Only fields followed by ";" are read, up to 15 per line, so a last field without a
            ' trailing ";" is ignored. After each parse leido holds the current field and param
            ' the rest. For example "t;pos;force;" gives pd=0, pa=1, pb=2.
            If InStr(leido, ";") <= 0 Then Exit For
            parse(leido, param, ";")
            Select Case leido
                Case "t"
                    pd = pos
                Case "pos"
                    pa = pos
                Case "force"
                    pb = pos
                Case "multi"
                    pe = pos
                Case "offset_force"
                    pc = pos
            End Select
            leido = param
        Next pos
        'process data
        channel_num = 0
        ' Each data line fills the row channel_num of channels, and s_p is reset to 0 for every
        ' line.
        While myFile.Peek() >= 0
            s_p = 0
            linea = myFile.ReadLine()
            leido = linea : leido = leido.Replace(" ", "")
            For pos = 0 To 14
                If InStr(leido, ";") <= 0 Then Exit For
                parse(leido, param, ";")
                ' Matching is on column position, not name, using the indexes found in the header
                ' line.
                Select Case pos

                    Case pd
                        channels(channel_num, CHTMP) = Val(leido)

                    Case pa
                        channels(channel_num, CHPOS) = Val(leido)
                    Case pb
                        ' The offset is subtracted once whatever the column order. If offset_force
                        ' comes first it is subtracted here; if it comes after, the Case pc branch
                        ' subtracts it.
                        channels(channel_num, CHCELL) = Val(leido) - s_p
                    Case pe
                        leido = leido.Replace(",", ";")
                        m.Cells("multi").Value = leido
                    ' s_p is set here, so a force column after this point also subtracts it.
                    Case pc
                        s_p = Val(leido)
                        channels(channel_num, CHCELL) = channels(channel_num, CHCELL) - s_p
                End Select
                leido = param
            Next
            channel_num += 1
        End While

        ' The number of data lines read becomes the test length.
        m.Cells("length").Value = channel_num
        test_length = channel_num
        ' Sets a fixed starting value in the Ften cell of an imported test.
        m.Cells("Ften").Value = 200

        Dim s2 As String

        'add subtests list in order to enable filtering when processing
        s2 = CStr(m.Cells("multi").Value)
        Dim cellc As DataGridViewComboBoxCell = CType(m.Cells("view_speed"), DataGridViewComboBoxCell)
        Dim subt As Short
        ' Adds one entry per lap count in the multi list, such as "1: 2", "2: 3", for the subtest
        ' selector.
        While s2 <> ""
            subt += 1
            cellc.Items.Add(subt & ": " & parse(s2, ";"))
        End While
        If cellc.Items.Count > 0 Then
            cellc.Value = "All"
            subtest_filter = -1
        End If

        myFile.Close()
        frmMain.cargando = False
        ' Analysed as LoadTest analyses a file that was not processed yet; the first pass finds
        ' the centre that a file's center line gives, so that the filtered position is centred.
        ProcessSTturns(CStr(m.Cells("multi").Value))
        ' The first AnalizarMaxMinTest gives the centre from the raw position that filtering
        ' needs. The second repeats the scan once the filtered force and speed columns exist.
        AnalizarMaxMinTest()
        old_ApplyFiltersToTest()
        AnalizarMaxMinTest()
        old_AnalyzeTest()
        CalculateInterpolationPFV(0)
        CalculateInterpolationPFV(1)
        Reset_Zoom()

    End Sub


#Region " CALC AVERAGES DATA "
    '------------------------------
    'INTERPOLATED VECTOR FUNCTIONS
    'write in the specified arguments the next values of the vector speed-force interpolated
    Public Sub GetAveragedData(ByVal curr_subtest As Integer, ByVal j As Integer, ByRef posf As Single, ByRef speed As Single, ByRef force As Single)
        ' Reads the sums for point j of the given subtest into the ByRef outputs.
        posf = mPos(curr_subtest, j)
        speed = mSpeed(curr_subtest, j)
        force = mForce(curr_subtest, j)
        Dim num_vueltas As Single = vueltas_pos(curr_subtest, j)
        ' With a count of zero the raw sums, normally 0, are returned unchanged.
        If num_vueltas > 0 Then
            'averaged values
            posf /= num_vueltas : speed /= num_vueltas : force /= num_vueltas
            mPos(curr_subtest, j) = posf
            mSpeed(curr_subtest, j) = speed
            mForce(curr_subtest, j) = force
            ' The mean is written back with count 1, so repeated calls return the same values and
            ' later laps add to it with a weight of 1.
            vueltas_pos(curr_subtest, j) = 1
        End If
    End Sub

    ''' <summary>
    ''' Writes one "Average_ST= n : (p; s; f); ..." line per subtest for ProcessAverageSTfileData to
    ''' read back.
    ''' </summary>
    Protected Function GetAveragesFileInfo() As String
        Dim s As String = ""
        Dim subtestc As Short

        For subtestc = 0 To number_of_subtests - 1
            s = s & "Average_ST=" + Str(subtestc) & " : "
            Dim i As Short
            ' Only points 0 to MAX_INTERP - 1 are saved, so point MAX_INTERP is not written.
            For i = 0 To MAX_INTERP - 1
                ' Uses the posf, speed and force fields as scratch and normalises the averaged
                ' arrays in place.
                GetAveragedData(subtestc, i, posf, speed, force)
                s = s & "(" & Str(posf) & ";" & Str(speed) & ";" & Str(force) & "); "
            Next i
            s = s & vbCrLf
        Next subtestc
        Return s
    End Function

#End Region

    '+-------------------------------------------
    '|         SAVE test .shkx FILE
    '| 2.1: Main block  - ext: shkx  - BINARY
    '|
    Public Sub SaveTestFile()
        Dim i As Long
        Dim row As DataGridViewRow
        Dim j As Short
        Dim carpeta As String
        ' Nothing is saved when no test is loaded.
        If total_tests = 0 Then Exit Sub
        GetTest()
        carpeta = CurDir()
        If Right(carpeta, 1) <> "\" Then carpeta = carpeta & "\"
        row = frmMain.grd.Rows(current_test)
        ' The file named by nombre_antiguo is deleted, after clearing read-only with the user's
        ' consent, and the new file takes the row's current name.
        If Dir(carpeta & nombre_antiguo & ".shkx") <> "" Then
            ' file .SHK exists
            Dim atrib As Short = GetAttr(carpeta & nombre_antiguo & ".shkx")
            If (atrib And FileAttribute.ReadOnly) Then
                'file is read only
                If MsgBox(msg(65), MsgBoxStyle.Information Or MsgBoxStyle.YesNo) = MsgBoxResult.No Then Exit Sub

                ' Only a failure to clear the read-only attribute jumps to cannot_overwrite; other
                ' errors propagate normally.
                On Error GoTo cannot_overwrite

                SetAttr(carpeta & nombre_antiguo & ".shkx", atrib And Not FileAttribute.ReadOnly)
                On Error GoTo 0
            End If

            Kill(carpeta & nombre_antiguo & ".shkx")
        End If

        ' Binary layout: header text, averages text, a "#" separator, then each channel in turn
        ' with all of its samples as Singles, which is the order LoadTest reads.
        FileOpen(1, carpeta & row.Cells("name").Value & ".shkx", OpenMode.Binary, OpenAccess.Write)

        ' 2. CONTINUE writing main block
        FilePut(1, GetHeaderBlock())

        ' Saving averaged test data
        FilePut(1, GetAveragesFileInfo())
        ' 3. save raw values for every channel

        FilePut(1, "#")
        ' test_length is refreshed from the grid cell, so the saved count follows the "length"
        ' column.
        For j = 0 To number_of_channels - 1
            test_length = row.Cells("length").Value
            For i = 0 To test_length - 1
                FilePut(1, channels(i, j))
            Next i
        Next j
        row.Cells("changed").Value = ""

        frmMain.estado.Panels(2).Text = msg(80)
        FileClose(1)

        Exit Sub
cannot_overwrite:
        MsgBox(msg(66), MsgBoxStyle.Exclamation)
    End Sub

    ''' <summary>
    ''' Writes the header of the current test, a "#", and then the raw channels of every grid row
    ''' back to back. Each row contributes CH_COUNT_FILE channels of its own length.
    ''' </summary>
    Public Sub SaveTestFile_MULTI()
        Dim i As Long
        Dim row As DataGridViewRow
        Dim j As Short
        Dim test_count As Short
        Dim carpeta As String
        If total_tests = 0 Then Exit Sub
        GetTest()
        carpeta = CurDir()
        If Right(carpeta, 1) <> "\" Then carpeta = carpeta & "\"
        row = frmMain.grd.Rows(current_test)
        ' An existing _MULTI file is handled like SaveTestFile handles the single file: read-only
        ' is confirmed, then the file is deleted.
        If Dir(carpeta & nombre_antiguo & "_MULTI.shkx") <> "" Then
            ' file .SHK exists
            Dim atrib As Short = GetAttr(carpeta & nombre_antiguo & "_MULTI.shkx")
            If (atrib And FileAttribute.ReadOnly) Then
                'file is read only
                If MsgBox(msg(65), MsgBoxStyle.Information Or MsgBoxStyle.YesNo) = MsgBoxResult.No Then Exit Sub

                On Error GoTo cannot_overwrite


                SetAttr(carpeta & nombre_antiguo & "_MULTI.shkx", atrib And Not FileAttribute.ReadOnly)
                On Error GoTo 0
            End If

            Kill(carpeta & nombre_antiguo & "_MULTI.shkx")
        End If
        ' The new file is named after the current row even if nombre_antiguo differs.
        FileOpen(1, carpeta & row.Cells("name").Value & "_MULTI.shkx", OpenMode.Binary, OpenAccess.Write)
        '2.1.5: Save in the same file
        FilePut(1, GetHeaderBlock())
        FilePut(1, "#")
        ' current_test is stepped through every row and is left on the last row when the loop
        ' ends.
        For test_count = 0 To frmMain.grd.RowCount - 1
            row = frmMain.grd.Rows(test_count)
            current_test = test_count
            ' Samples come from at.channels after GetTest for each row, not from this instance.
            GetTest()

            For j = 0 To CH_COUNT_FILE - 1
                test_length = row.Cells("length").Value
                For i = 0 To test_length - 1
                    FilePut(1, at.channels(i, j))
                Next i
            Next j
        Next test_count
        frmMain.estado.Panels(2).Text = msg(80)
        FileClose(1)

        Exit Sub
cannot_overwrite:
        MsgBox(msg(66), MsgBoxStyle.Exclamation)
    End Sub

    '+-------------------------------------------
    '|         Export Dat File (Speed-Force)
    '|
    Public Sub ExportSpeed(fichero As String)
        Dim speeds() As Single, fuerzas() As Single
        ' Saves the display settings, draws the current test as an averaged, stretched speed-force
        ' graph, and restores the settings after reading mSpeed and mForce.
        Dim old_mode As Integer = modo
        Dim old_Average As Boolean = Average
        Dim old_stretch As Boolean = stretch
        modo = mode.FV
        Average = True
        stretch = True
        ' The speeds read below come from mSpeed and mForce of subtest curr_subtest - 1 after this
        ' draw.
        DrawGraphs(Nothing, Nothing, Doc.current_test)

        ReDim speeds(MAX_INTERP), fuerzas(MAX_INTERP)
        Try
            Kill(fichero)
        Catch ex As Exception
        End Try
        Try
            FileOpen(1, fichero, OpenMode.Binary, OpenAccess.Write)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)
            Exit Sub
        End Try
        Dim f As Integer
        ' Points start at 1, so index 0 stays 0 and works as a neutral first value for the
        ' searches below.
        For f = 1 To MAX_INTERP
            If vueltas_pos(curr_subtest - 1, f) > 0 Then
                speeds(f) = ToUserUnits(mSpeed(curr_subtest - 1, f) / vueltas_pos(curr_subtest - 1, f), UT.VEL)
                fuerzas(f) = mForce(curr_subtest - 1, f) / vueltas_pos(curr_subtest - 1, f)
            End If
        Next f

        modo = old_mode
        Average = old_Average
        stretch = old_stretch
        Dim tr As Short
        ' Pass 1 writes the positive-speed branch and pass 2 the negative one, at each value of
        ' speed_data. speed_data is read in order until its first value of zero or below.
        For tr = 1 To 2
            f = 0
            Dim j As Integer
            Dim Interp_x As Single
            Dim speedprev As Single, forceprev As Single
            Dim force1 As Single
            If tr = 1 Then
                FilePut(1, "SPEED" & Chr(9) & "FORCE" & vbCrLf)
                FilePut(1, str_speed & Chr(9) & str_force & " (" & msg(143) & ")" & vbCrLf)
                ' search first subtest
                Do While Not (speedprev <= 0 And speeds(f) > 0)
                    speedprev = speeds(f)
                    forceprev = fuerzas(f)
                    f += 1
                Loop
            Else
                FilePut(1, "SPEED" & Chr(9) & "FORCE" & vbCrLf)
                FilePut(1, str_speed & Chr(9) & str_force & " (" & msg(144) & ")" & vbCrLf)
                Do While Not (speedprev > 0 And speeds(f) <= 0)
                    speedprev = speeds(f)
                    forceprev = fuerzas(f)
                    f += 1
                Loop
            End If
            j = 0 : curr_subtest = 0
            forceprev = 0 : speedprev = 0
            While j < speed_data.GetLength(0) And speed_data(j) > 0
                ' In pass 2 speeds are negated, so both passes compare a positive magnitude with
                ' the target.
                Do While (IIf(tr = 1, speeds(f), -speeds(f)) < speed_data(j)) And curr_subtest < 2
                    speedprev = speeds(f)
                    forceprev = fuerzas(f)
                    f += 1
                    ' f wraps past test_sensor_length or the end of speeds, and curr_subtest is
                    ' reused to count wraps. Output stops after two wraps, and curr_subtest keeps
                    ' its new value afterwards.
                    If f > Math.Min(test_sensor_length, MAX_INTERP) Then
                        f = 1
                        curr_subtest += 1
                    End If
                Loop
                If curr_subtest = 2 Then Exit While
                'interpolate the value speed_data(n) between speedprev and speeds(n)
                'calculate forces
                Interp_x = (speed_data(j) - Math.Abs(speedprev)) / Math.Abs(speeds(f) - speedprev)
                force1 = (fuerzas(f) - forceprev) * Interp_x + forceprev
                'now store values...
                FilePut(1, Str(ToUserUnits(speed_data(j), UT.VEL)) & Chr(9) & Str(force1) & Chr(9))
                FilePut(1, vbCrLf)
                j += 1

            End While
            FilePut(1, "----------------------------" & vbCrLf)
        Next tr
        FileClose(1)
        MsgBox("Export Speed OK", MsgBoxStyle.Information)
    End Sub

    ''' <summary>
    ''' Colours depend on row index, so they must be reassigned after rows are added or removed.
    ''' </summary>
    Public Sub ChangeColours()
        Dim row As DataGridViewRow
        For Each row In frmMain.grd.Rows
            color_ensayo(row)
        Next row
    End Sub

    Protected Sub color_ensayo(it As DataGridViewRow)
        Dim s As Integer

        ' The colour is chosen by row index modulo the upper bound of colores' first dimension.
        s = it.Index Mod UBound(colores)   'number of colors

        With it.Cells("name").Style
            .BackColor = System.Drawing.ColorTranslator.FromOle(colores(s, 0))
            ' Dark backgrounds, with an intensity below 128, get white text; lighter ones get
            ' black.
            If Intensidad(colores(s, 0)) < 128 Then
                .ForeColor = Color.White
            Else
                .ForeColor = Color.Black
            End If
        End With
    End Sub
    '------------------------------------------------------------
    '                   FUNCIONES EXPORT
    '------------------------------------------------------------
    ' Export Data
    Public Sub ExportExcel(ByVal fichero As String)
        Dim position As Long
        Dim row As DataGridViewRow
        Dim current_tick As Long

        Dim separado As String = "; "
        Dim current_subtest As Integer
        Try
            ' Opened in text Output mode, so Print writes plain text and each row ends with an
            ' explicit vbCrLf.
            FileOpen(1, fichero, OpenMode.Output, OpenAccess.Write)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)
            Exit Sub
        End Try

        ' The optional header uses the same text as the .shkx header.
        If export_header Then
            Print(1, GetHeaderBlock() & vbCrLf)
            Print(1, vbCrLf)
        End If
        Print(1, "Time" & separado & "Subtest" & separado & "Position" & separado & "Speed (" & str_speed & ")" & separado & "Force (" & str_force & ")" & separado &
        "Temp (" & str_temp & ")" & separado & separado)

        If export_raw Then Print(1, "SAMPLE" & separado & "POSITION (raw)" & separado & "FORCE (raw)" & separado & separado)

        ' Sets curr_test_start and curr_test_end from subtest_filter before the header line and
        ' the loop use them.
        UpdateTestLimits()
        Print(1, "Current Subtest=" & IIf(subtest_filter >= 0, subtest_filter + 1, "ALL"))
        Print(1, vbCrLf)
        'export test_
        row = frmMain.grd.Rows(current_test)
        'current subtest always ==0 if not filtering
        If subtest_filter >= 0 Then current_subtest = subtest_filter
        ' Subtest numbering starts at subtest_filter when filtering and at 0 otherwise.
        For position = curr_test_start To curr_test_end - 1

            'if subtest filtering is activated, set current subtest
            If position >= st_positions(current_subtest) And st_positions(current_subtest) > 0 Then
                current_subtest += 1
            End If

            ' Time is counted from the start of the exported range, not from sample 0.
            Print(1, Format(CSng(current_tick) * DT, "0.000") & separado)
            Print(1, CStr(current_subtest + 1) & separado)
            Print(1, channels(position, CHPOS_F) & separado) 'Print "position"
            Print(1, channels(position, CHVEL) & separado)
            Print(1, channels(position, CHCELL_F) & separado)  'Print "FORCE"
            Print(1, ToUserUnits(channels(position, CHTMP), UT.TEMP) & separado)
            Print(1, separado) 'temp is tricky
            If export_raw Then Print(1, current_tick & separado)
            If export_raw Then Print(1, channels(position, CHPOS) & separado)
            If export_raw Then Print(1, ToUserUnits(channels(position, CHCELL), UT.FORCE) & separado) ' force
            Print(1, vbCrLf)
            current_tick += 1
        Next position

        FileClose(1)
        MsgBox("Export Excel OK", MsgBoxStyle.Information)

    End Sub
    ''' <summary>
    ''' Asks about each row whose "changed" cell is not empty: Yes saves it, No moves on, Cancel
    ''' returns False. With selected 0 or the default -1, every row from that index on is checked;
    ''' with a positive value only that row is checked.
    ''' </summary>
    Public Function CheckChanges(Optional selected As Integer = -1) As Boolean
        Dim j As Integer
        For j = If(selected >= 0, selected, 0) To frmMain.grd.Rows.Count - 1
            ' An empty "changed" cell means the row has no unsaved edits; SaveTestFile clears it.
            If frmMain.grd.Item("changed", j).Value <> "" Then
                Select Case MsgBox(Replace(msg(119), "%", CStr(frmMain.grd.Item("name", j).Value)), MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question)
                    Case MsgBoxResult.Cancel : Exit Function
                    Case MsgBoxResult.Yes
                        current_test = j
                        GetTest()
                        SaveTestFile()
                End Select

            End If
            ' The loop stops after the first row when a positive row was requested.
            If selected > 0 Then
                CheckChanges = True
                Exit For
            End If
        Next j

        CheckChanges = True
    End Function


    '-----------------------------------------------
    'remove selected test(current_test)
    Public Sub Remove_Test()
        ' Clamps current_test first so RemoveAt gets a valid row index.
        If current_test >= total_tests Then current_test = total_tests - 1
        frmMain.grd.Rows.RemoveAt(current_test)

        ' cTests is addressed at current_test + 1, one above the grid row index, and total_tests
        ' is then recounted from it.
        cTests.Remove(current_test + 1)
        total_tests = cTests.Count


        If current_test >= total_tests Then current_test = total_tests - 1
        ' Recolours the remaining rows because their indexes have shifted.
        ChangeColours() ' update row colors

        ReDrawAll()

    End Sub

    'Test if the test is bad. Test without data (result of test loaded, but stopped before first lap starts)
    Protected Function EnsayoVacio() As Boolean
        'Returns true if test belong to the series start sequence.
        'if there's only noise at the test start -> is start sequence
        Dim tmp_sum As Single
        Dim max_value As Single, k As Integer
        Dim r As Boolean
        ' Sums raw positions over samples 1 to test_length to compare their mean with the peak.
        For k = 1 To test_length
            tmp_sum += channels(k, CHPOS)
            If channels(k, CHPOS) > max_value Then max_value = channels(k, CHPOS)
        Next k
        ' True when the mean position is below 20% of the maximum. For example, 1000 samples with
        ' a maximum of 50 give a limit of 10000, so a sum of 8000 marks the test as empty.
        If tmp_sum < max_value * test_length * 0.2 Then r = True
        Return r
    End Function

    '----- Calculates linear regression (gets Y=a*x+b for requested data segment)

    Protected Sub Regresion(inicio As Integer, final As Integer, ByRef a As Single, ByRef b As Single)
        'a is used to represent [Length/Force]
        '-----------------------------------------------
        Dim mx As Double, my As Double, mx2 As Double, my2 As Double, mxy As Double
        Dim j As Integer, n As Integer, m As Single, den As Double
        Dim pos As Single

        ' Fits force (in user units, with sign inverted when invert_cell is set) against filtered
        ' position over samples inicio to final - 1. n is their count, and an empty range leaves a
        ' and b unchanged.
        n = final - inicio
        If n <= 0 Then Exit Sub        'no data
        For j = inicio To final - 1
            m = ToUserUnits(channels(j, CHCELL) * IIf(invert_cell, -1, 1), UT.FORCE)
            pos = ToUserUnits(channels(j, CHPOS_F), UT.POS)
            mx += pos : my += m
            mx2 += pos * pos : my2 += m * m
            mxy += pos * m
        Next j

        ' Least-squares slope. For example, points (0,1) and (1,3) give den = 2*1 - 1 = 1 and a =
        ' (2*3 - 1*4) / 1 = 2.
        den = (n * mx2 - mx * mx)
        If den <> 0 Then
            a = (n * mxy - mx * my) / den

        Else : a = 10000
        End If
        ' Intercept from the means: the example above gives b = (4 - 2*1) / 2 = 1. If all
        ' positions are equal, a is set to 10000 and b follows from it.
        b = (my - a * mx) / n

    End Sub

    ''' <summary>
    ''' Scans every sample with a positive raw position for the position range, forces, temperatures
    ''' and speeds, then centres the range. For example, raw positions 20 to 80 give test_center 50,
    ''' MaxPosT 30 and min_pos -30.
    ''' </summary>
    Public Sub AnalizarMaxMinTest()
        ResetFilters()

        maxSpeed = 0 : minSpeed = 0
        Dim i As Long
        Dim posf As Single
        For i = 0 To test_length - 1
            posf = channels(i, CHPOS)
            ' Samples at zero or below, including negative marks, are left out of every limit.
            If posf > 0 Then
                If posf > MaxPosT Then MaxPosT = posf
                If posf < min_pos Then min_pos = posf
                Dim s As Single = channels(i, CHCELL_F)
                ' Here Fcom takes the largest positive filtered force and Ften the largest
                ' negative one as a magnitude. AnalizarSpringComp recomputes both at the end.
                If s > Fcom Then Fcom = s
                If -s > Ften Then Ften = -s
                Dim t As Single = channels(i, CHTMP)
                If t > maxtemp Then maxtemp = t
                If t < mintemp Then mintemp = t

                CalcCompensation(s, posf)
                If s > Fcom_comp Then Fcom_comp = s
                If -s > Ften_comp Then Ften_comp = -s
                Dim speed_i As Single = channels(i, CHVEL)
                If speed_i > maxSpeed Then maxSpeed = speed_i
                If -speed_i > minSpeed Then minSpeed = -speed_i

            End If
        Next i
        ' The centre is taken from raw positions, so calling this again on the same data gives the
        ' same centre.
        test_center = (MaxPosT + min_pos) / 2
        'center test
        MaxPosT -= test_center
        min_pos -= test_center
        ' Overwrites the force extremes found above using the filtered position.
        AnalizarSpringComp()

    End Sub

    ''' <summary>
    ''' Resets and recomputes Fcom, Ften and their spring-compensated versions over samples whose
    ''' filtered position, held in the variable speed, is above zero.
    ''' </summary>
    Public Sub AnalizarSpringComp()
        Dim tic As Long
        Dim force As Single, speed As Single
        Fcom = 0 : Ften = 0
        Fcom_comp = 0 : Ften_comp = 0
        For tic = 0 To test_length - 1
            ' channels updated with slope and offset applied
            speed = channels(tic, CHPOS_F)
            ' Because the filtered position is centred, only samples above the centre are counted.
            If speed > 0 Then
                force = channels(tic, CHCELL_F)

                If force > Fcom Then Fcom = force
                If -force > Ften Then Ften = -force

                'compensated values
                CalcCompensation(force, speed)
                If force > Fcom_comp Then Fcom_comp = force
                If -force > Ften_comp Then Ften_comp = -force
            End If
        Next tic
    End Sub

    ''' <summary>
    ''' Resets the position limits to their sentinel values and seeds pos_filter with the raw
    ''' position of sample 1 from at.channels.
    ''' </summary>
    Protected Sub ResetFilters()

        ' reset ppm filters
        MaxPosT = -10000
        min_pos = 10000
        For k As Integer = 0 To thr_filter
            ' The seed comes from at, which may be another instance than this one.
            pos_filter(k) = at.channels(1, CHPOS)
        Next k
    End Sub


#Region "latest fnc"
    ''' <summary>
    ''' Sets the range used by ExportExcel: the whole test from test_init, or one subtest when
    ''' subtest_filter is 0 or more. Subtest k runs from the end of k-1 (or test_init for k=0) to
    ''' st_positions(k). For example, with ends 500 and 1200, filter 1 gives samples 500 to 1200, a
    ''' length of 700.
    ''' </summary>
    Public Sub UpdateTestLimits()
        '2.1.4: protect if test contain subtest separation lines.
        curr_test_start = test_init

        If curr_test_start > test_length Then curr_test_start = test_length
        curr_test_end = test_length
        curr_test_len = curr_test_end
        curr_test_time = curr_test_len * DT
        curr_test_turns = st_turns(0)
        If subtest_filter >= 0 Then
            ' filter one specific subtest
            If subtest_filter >= 1 Then
                ' subtest filtering is activated
                curr_test_start = st_positions(subtest_filter - 1)
            End If

            ' An end of 0 means the subtest was never closed, so the range runs to at.test_length.
            curr_test_end = st_positions(subtest_filter)
            If curr_test_end <= 0 Then
                curr_test_end = at.test_length
            End If
            curr_test_len = curr_test_end - curr_test_start
            curr_test_time = curr_test_len * DT
            UpdateTestTurns(subtest_filter)
        End If

    End Sub

    ''' <summary>
    ''' Sets the lap count of the given subtest as the current one.
    ''' </summary>
    Public Sub UpdateTestTurns(turn As Integer)
        curr_test_turns = st_turns(turn)
    End Sub

    ''' <summary>
    ''' Writes -(curr_subtest + 1) into the raw position channel as a marker. A positive pos within
    ''' MIN_GAP of the last mark is ignored: with last_pos 1000, pos 1050 is dropped and 1100 is
    ''' stored. pos 0 is always accepted.
    ''' </summary>
    Public Sub StoreMarks(ByRef pos As Integer)
        ' stores the position-sample of sub-test position marks,
        ' max, min position
        If (pos > 0 And pos < last_pos + MIN_GAP) Then
            Exit Sub
        End If
        last_pos = pos
        ' The negative value makes later filtering and limit scans skip this sample, because they
        ' only use positions above zero.
        channels(pos, CHPOS) = -(curr_subtest + 1)        ' last mark stored

    End Sub

    ''' <summary>
    ''' Records one live sample from state_machine.ch_value into channels. It also replaces a sudden
    ''' speed jump with the last stored speed and updates the current subtest's peaks.
    ''' </summary>
    Public Sub AddSample()

        'Protect from excessive length test
        If counter >= max_test_length Then
            state_machine.status_record = state_machine.ST_REC.ST_DATA_IDLE
            StopMachine()
            If frmRunning_visible Then
                frmRunning_.Close()
            End If
            MsgBox("Max Test Duration Exceeded" & vbCrLf & "Please set a higher value at configuration window", MsgBoxStyle.Exclamation)
            Exit Sub
        End If


        ' The check is skipped on the sample right after a replacement, so two replacements never
        ' happen in a row.
        If counter > 2 And dirty_speed = False Then
            ' detect dirty data caused by electrical noise
            Dim tmp_speed As Single = channels(counter - 1, CHVEL)
            ' A speed more than twice, or less than half, the last stored speed is treated as
            ' noise. For example, after 100, both 250 and 40 are replaced by 100.
            If Math.Abs(state_machine.ch_value(CHVEL)) > Math.Abs(tmp_speed) * 2 Or Math.Abs(state_machine.ch_value(CHVEL)) < Math.Abs(tmp_speed) * 0.5 Then
                ' Recover last "good speed" value
                state_machine.ch_value(CHVEL) = tmp_speed
                dirty_speed = True
            End If
        Else
            dirty_speed = False
        End If
        ' Peaks wait for two samples into the subtest and need the state machine to be receiving
        ' data.
        If pos_rel > 2 And state_machine.status_record <> state_machine.ST_REC.ST_NODATA Then
            temp = state_machine.ch_value(CHTMP) 'Save sample temp value

            CheckLimits()
            'temporary values updated;now update peak values:

            If state_machine.ch_value(CHVEL) > pfv_speed_max(curr_subtest) Then pfv_speed_max(curr_subtest) = state_machine.ch_value(CHVEL)
            If -state_machine.ch_value(CHVEL) > pfv_speed_min(curr_subtest) Then pfv_speed_min(curr_subtest) = -state_machine.ch_value(CHVEL)
            Dim f As Single = state_machine.ch_value(CHCELL_F)
            If f > pfv_force_max(curr_subtest) Then pfv_force_max(curr_subtest) = f
            If -f > pfv_force_min(curr_subtest) Then pfv_force_min(curr_subtest) = -f
            If temp > pfv_temp(curr_subtest) Then pfv_temp(curr_subtest) = temp
        End If
        ' Samples are stored and counter advances only once the test has started, so the peaks
        ' above can be updated before storing begins.
        If state_machine.status_record >= state_machine.ST_REC.ST_TEST_START Then
            ' store raw values for all channels
            For j As Short = 0 To CH_COUNT_ARRAY - 1
                channels(counter, j) = state_machine.ch_value(j)
            Next j

            counter += 1
            pos_rel += 1
        End If

    End Sub

    ''' <summary>
    ''' Closes the current lap at end_pos while recording: it marks the sample, averages the lap
    ''' from its stored start, and opens the next lap at end_pos.
    ''' </summary>
    Public Sub StoreLap(end_pos As Long)

        ' Outside the recording state no lap is stored.
        If state_machine.status_record <> state_machine.ST_REC.ST_RECORD Then Exit Sub
        ' stores sample position of the end of a lap

        StoreMarks(end_pos)
        ' store averaged values between laps.
        ' New code: interpolation is applied
        If end_pos >= 0 Then
            ' The lap start was written by the previous StoreLap call or by StoreSubtest.
            Dim begin_pos As Long = st_laps(curr_subtest, curr_lap)
            prepareAveragesLoop(begin_pos, end_pos)
        End If
        ' set next lap
        If curr_lap < MAX_LAPS Then
            ' Up to MAX_LAPS laps are counted, and st_turns follows the number of laps opened.
            curr_lap += 1
            st_turns(curr_subtest) = curr_lap
            st_laps(curr_subtest, curr_lap) = end_pos
        End If
        If frmRunning_visible Then frmRunning_.UpdateListPosition(curr_subtest)

    End Sub

    ''' <summary>
    ''' Closes the current subtest at counter. It also seeds the next subtest's first lap start and
    ''' resets the lap, sample and mark counters for it.
    ''' </summary>
    Public Sub StoreSubtest()

        ' The subtest end becomes the next subtest's start in UpdateTestLimits and ExportExcel.
        st_positions(curr_subtest) = counter
        st_turns(curr_subtest) = curr_lap
        number_of_subtests = curr_subtest + 1
        ' Row curr_subtest + 1 of st_laps must exist, so curr_subtest must stay below
        ' MAX_SUBTESTS.
        st_laps(curr_subtest + 1, 0) = counter
        curr_lap = 0
        pos_rel = 0
        ' Clearing last_pos lets the first mark of the new subtest bypass the MIN_GAP check.
        last_pos = 0
    End Sub

    ' Compensate Measured force:
    '--> A = A0 +(A0/L0)*Xa      : Spring compensation

    Public Sub CalcCompensation(ByRef force As Single, posf As Single)
        If comp_spring Then


            force += -(spring_offset + spring_slope * (posf))
        End If

    End Sub

    ' trying to solve the lap misalignment

    Public Sub DumpLaps()
        ' Walks every stored lap start until a negative entry, building text that is then dropped.
        ' It uses the curr_subtest and curr_lap fields as loop variables, so both are changed
        ' afterwards.
        Dim lap As Long
        Dim s As String
        For curr_subtest = 0 To number_of_subtests
            s = "ST " & curr_subtest & ": "
            For curr_lap = 0 To MAX_LAPS
                lap = st_laps(curr_subtest, curr_lap)
                If lap < 0 Then Exit For
                s = s & lap & ", "
            Next curr_lap
        Next curr_subtest
    End Sub

    ''' <summary>
    ''' Re-centres the filtered position on the midpoint of its positive values and adds the shift
    ''' to pot_pos_mid. Only shifts larger than 1 are applied.
    ''' </summary>
    Public Sub CorrectPotOffset()
        'Description: Find test center and correct pot offset
        Dim i As Integer, f As Single, senyal As Integer, temp As Single, j As Integer, t_tmp As Single
        'Find test center
        For i = 0 To test_length - 1

            f = channels(i, CHPOS_F)
            If f > 0 Then
                If f > MaxPosT Then MaxPosT = f
                If f < min_pos Then min_pos = f
            End If
        Next i

        ' MaxPosT and min_pos are not reset first, so earlier limits take part in this midpoint.
        test_center = (MaxPosT + min_pos) / 2
        temp = test_center
        ' Small offsets of 1 or less leave the data unchanged.
        If Math.Abs(test_center) > 1 Then
            pot_pos_mid += temp
            For j = 0 To test_length - 1
                channels(j, CHPOS_F) = channels(j, CHPOS_F) - temp
            Next j
            For curr_subtest = 0 To number_of_subtests - 1
                For senyal = 0 To MAX_INTERP - 1
                    t_tmp = at.vueltas_pos(curr_subtest, senyal)
                    ' mPos holds sums over laps, so the shift is scaled by the lap count. For
                    ' example, a sum of 30 over 3 laps with shift 2 becomes 24, a mean of 8
                    ' instead of 10.
                    mPos(curr_subtest, senyal) = mPos(curr_subtest, senyal) - temp * t_tmp
                Next senyal
            Next curr_subtest

        End If


    End Sub

    ''' <summary>
    ''' Returns a peak force with the spring offset removed when comp_spring is set. With min0_max1
    ''' nonzero it returns the positive peak. With 0 it returns the negative peak as a magnitude.
    ''' </summary>
    Public Function GetPeakForce(subtest As Short, min0_max1 As Short) As Single
        Dim f As Single
        ' The min peak is stored as a magnitude, so it is negated back into a force before
        ' compensation.
        f = IIf(min0_max1, pfv_force_max(subtest), -pfv_force_min(subtest))
        ' Compensation at position 0 removes only spring_offset. For example, a max of 500 with
        ' offset 20 gives 480.
        If comp_spring Then CalcCompensation(f, 0)
        ' A min of 300 with offset 20 becomes -320 after compensation and is returned as 320.
        If min0_max1 = False Then f = -f
        Return f
    End Function

#End Region

    ''' <summary>
    ''' Loads a .shkx file into the grid row at current_test. It parses the text header byte by byte
    ''' up to "#", reads the binary channels, then filters, analyses and builds the target-speed
    ''' tables.
    ''' </summary>
    Public Sub LoadTest(ByRef filename As String)

        Dim byte_ As Byte
        Dim pb As Integer
        Dim fill_temp As String = ""
        Dim fill_value As String = ""
        Dim m As DataGridViewRow
        Dim nombre As String
        Dim dir As String
        '*******   READ AND ASSIGN VALUES
        'This region contains the code used to read and analyse all the text information contained in general file
        'Mainly the comments and other properties
        dir = ""
        ' Clearing last_pos lets the first mark of the loaded test bypass the MIN_GAP check.
        last_pos = 0

        nombre = filename
        Do
            pb = InStr(pb + 1, filename, "\")
            If pb > 0 Then
                dir = Left(filename, pb - 1)
                nombre = Mid(filename, pb + 1)
            End If
        Loop While pb <> 0
        ' Changing directory is also controlled by enable_change_dir.
        If dir <> "" And enable_change_dir Then ChangeDir(dir)
        ' "Extract substrings DIR NAME"
        If LCase(Right(filename, 5)) <> ".shkx" Then Exit Sub
        ' Opened in Binary mode so the header can be read byte by byte and the Singles that follow
        ' read directly.
        FileOpen(1, filename, OpenMode.Binary)
        If LCase(Right(nombre, 5)) = ".shkx" Then nombre = Left(nombre, Len(nombre) - 5)
        m = frmMain.grd.Rows(current_test)

        m.Cells("name").Value = nombre
        frmMain.cargando = True


        m.Cells("date").Value = CStr(FileDateTime(filename))

        ' counter is also the loop variable of the channel read below, which leaves it at the last
        ' sample index read.
        counter = 1
        byte_ = 0

        ' Defaults for files without chcount or file_version lines.
        number_of_channels = CH_COUNT_FILE     ' for version 1.4 files (not updated)
        file_version = "2.0"

        ' header lines are read until the "#" mark
        While Not EOF(1) And (byte_ <> 35)
            ' The loop test sees the byte only after it is read, so the "#" is consumed and the
            ' binary data begins right after it.
            FileGet(1, byte_)  ' read byte
            ' Each CR or LF ends a line, so CRLF also produces an empty line, which the check
            ' below skips. A last line not ended before "#" is not processed.
            If byte_ <> 10 And byte_ <> 13 Then
                fill_temp = fill_temp & Chr(byte_)
                Continue While
            End If

            'New line encountered, process block
            '- Assign name and object values
            parse(fill_temp, fill_value, "=")
            ' Decimal commas become points so Val can read them. This applies to every value,
            ' including comments and multi lists.
            fill_value = Replace(fill_value, ",", ".")
            fill_temp = LCase(fill_temp)
            ' fill_temp now holds the lowercased key and fill_value the text after "=".
            If fill_temp <> "" Then
                Select Case fill_temp
                    Case "file_version" : file_version = fill_value
                    Case "max_time" : m.Cells("time").Value = fill_value
                    ' These lines are handled according to file_version at the time they are read.
                    Case "maxspeedt", "minspeedt", "maxforcet", "ften", "fcom", "maxtempt"
                        'F1.4 file detected: additional care needed
                        ProcessPeaksFile(fill_temp, fill_value)
                    Case "type"
                        m.Cells("type").Value = fill_value
                    Case "chcount"
                        number_of_channels = Val(fill_value)
                    Case "comments"
                        m.Cells("comments").Value = Replace(fill_value, "|", vbCrLf)
                    Case "datetime"
                        m.Cells("date").Value = fill_value
                    Case "multi"
                        m.Cells("multi").Value = fill_value
                        'read laps and save!
                        ProcessSTturns(fill_value)
                    Case "target_speeds"
                        m.Cells("target_speeds").Value = fill_value
                        target_speeds = fill_value
                    Case "length", "lenght"
                        m.Cells("length").Value = Val(fill_value)
                        test_length = Val(fill_value)
                    Case "spring_slope"
                        spring_slope = Val(fill_value)
                        m.Cells("spring_slope").Value = Str(ToUserUnits(spring_slope, UT.SLOPE))
                    Case "spring_offset"
                        spring_offset = Val(fill_value)
                        m.Cells("spring_offset").Value = Str(ToUserUnits(spring_offset, UT.FORCE))
                    Case "lmax" : m.Cells("Lmax").Value = fill_value : MaxPosT = Val(fill_value)
                    Case "lmin" : m.Cells("Lmin").Value = fill_value : min_pos = Val(fill_value) 'V2.1
                    Case "center"   'test Center
                        m.Cells("center").Value = fill_value
                        test_center = Val(fill_value)
                    Case "subtests"
                        number_of_subtests = Val(fill_value)
                        ' The count is clamped so that st_positions and the other subtest arrays
                        ' are not indexed past MAX_SUBTESTS.
                        If number_of_subtests > MAX_SUBTESTS Then number_of_subtests = MAX_SUBTESTS
                        ' A saved subtest count marks the test as processed, so filtering and
                        ' old_AnalyzeTest are skipped below.
                        test_processed = 1
                    Case "subtests_positions"
                        ' Relies on the subtests line coming earlier in the header; otherwise
                        ' number_of_subtests keeps its old value.
                        For j As Integer = 0 To number_of_subtests
                            st_positions(j) = Val(parse(fill_value, ";"))
                        Next j
                    Case "average_st"
                        ProcessAverageSTfileData(fill_value)

                End Select
            End If
            fill_temp = ""
        End While

        ' Rows run to test_length, so the sample after the last one read also exists.
        ' old_DataAnalysis and prepareAveragesLoop read that sample.
        ReDim channels((test_length), CH_COUNT_ARRAY)
        ' Channels are stored one after another, each with test_length Singles. A short file stops
        ' at EOF and leaves the remaining samples at 0.
        For pa As Short = 0 To number_of_channels - 1
            pos_rel = 0
            For counter = 0 To test_length - 1
                If EOF(1) Then Exit For
                FileGet(1, channels(counter, pa))
            Next counter
        Next pa
        m.Cells("length").Value = test_length

        FileClose(1)


        frmMain.cargando = False

        ' Both steps run on every load; for processed tests the filtering returns at once.
        old_ApplyFiltersToTest()
        AnalizarMaxMinTest()
        With m
            .Cells("Lmax").Value = MaxPosT
            .Cells("Lmin").Value = min_pos
        End With
        'analyze test if required

        If test_processed = 0 Then
            ' Unprocessed tests are analysed, which also refreshes the grid row.
            old_AnalyzeTest()
        Else

            ' Processed tests already have their peaks from the header, so only the display is
            ' updated.
            UpdateGrid()
            frmMain.LoadSpeedCombo()
        End If
        '=============  Read and Parse values END

        ' -------------- calculate Graphs data ---------------------
        '(interpolate values curve)
        CalculateInterpolationPFV(0)
        CalculateInterpolationPFV(1)
        Reset_Zoom()

    End Sub
    '----------------------------------
    '       ANALYZE TEST B
    '----------------------------------

    Public Sub old_AnalyzeTest()
        ' Runs the offline lap and subtest analysis over the whole recording. It resets the
        ' results, finds the first lap start with state_machine, then feeds every later sample to
        ' old_DataAnalysis. It finishes by marking the test processed and making it the active at.
        draw = True
        Dim r As DataGridViewRow

        cadena_maxspeed = ""
        cadena_maxforce = "" : cadena_minforce = ""
        cadena_temp = ""

        maxSec = 0
        Fcom = 0 : Ften = 0
        maxtemp = 0 : mintemp = 10000

        '-----------------------------------------------------------

        'protect fields not present
        counter = 1
        r = frmMain.grd.Rows(current_test)

        ' speeds selection list in ExportSpeed()
        multi_test_turns = CStr(r.Cells("multi").Value)
        ' Also feeds CalculateInterpolationPFV, which rebuilds a default list when this is empty.
        target_speeds = r.Cells("target_speeds").Value

        number_of_channels = CH_COUNT_ARRAY
        ' The first 20 samples are treated as noise and skipped.
        test_init = 20
        '-------------------------------------------------
        'Initializations for StartTestProcess
        curr_subtest = 0
        curr_lap = 0
        ' Check all required values for test processing
        StartTestProcess(False)
        ' pos 0 is always accepted, so sample 0 gets the first subtest marker and last_pos becomes
        ' 0.
        StoreMarks(0)
        curr_test_turns = st_turns(curr_subtest)
        ' Here: initialize the first values of filter vectors  (skip noise)
        counter = 20
        ' Primes the state machine with the position at sample 20 before searching.
        Dim position As Single = channels(counter, CHPOS_F)
        ' set saved value before search true start
        state_machine.IsPositionMax(position)
        state_machine.NewLap = False
        ' Advances to the first lap start detected by the state machine, or to the end of the
        ' test.
        While counter < test_length And Not state_machine.NewLap
            position = channels(counter, CHPOS_F)
            state_machine.IsPositionMax(position)
            counter += 1
        End While

        state_machine.NewLap = False

        ' Analysis and UpdateTestLimits start from this sample.
        test_init = counter  ' will be smaller if no flat cycles are present at start

        ' Each old_DataAnalysis call advances counter by one, and old_NewSubTest can jump it
        ' further ahead.
        Do While counter < test_length
            old_DataAnalysis()
        Loop
        ' Replaces the force extremes collected per sample with a full scan of the filtered data.
        AnalizarSpringComp()
        UpdateMaxStrings()


        ' old_NewSubTest set number_of_subtests to curr_subtest + 1; here it is set to the count
        ' of subtests that were closed.
        number_of_subtests = curr_subtest
        UpdateGrid()
        test_processed = 1
        r.Cells("processed").Value = 1
        ' From here the global at refers to this instance.
        at = Me
        frmMain.LoadSpeedCombo()

    End Sub
    '+------------------------------
    '|          DATA ANALYSIS OFFLINE
    '|
    '+
    Dim prev_mark_pos As Long, prev_position As Double, mean_t_laps As Long
    ''' <summary>
    ''' Set by AddSample after it replaces a speed, so the next sample is not checked.
    ''' </summary>
    Dim dirty_speed As Boolean
    ''' <summary>
    ''' Filtered position minus test_center for the current sample; prev_position keeps the previous
    ''' one for the speed difference.
    ''' </summary>
    Dim curr_position As Double
    ''' <summary>
    ''' Processes sample counter during offline analysis: it smooths temperature, computes speed,
    ''' checks for a new lap, updates peaks and limits, and advances counter.
    ''' </summary>
    Protected Sub old_DataAnalysis()
        Static b_temp(20) As Double, fuerza_temp(20) As Double
        Static es_primero As Boolean = False
        Dim temp_sample As Single, pos_raw As Single
        Dim pmax As Double = -10000

        ' When averaging is off, a load cell value equal to the previous one is replaced by the
        ' mean of its neighbours. This reads sample counter + 1.
        If counter > 0 And Not Average Then
            ' channels must have a row at counter + 1; LoadTest sizes it to test_length + 1 rows.
            If channels(counter, CHCELL) = channels(counter - 1, CHCELL) Then channels(counter, CHCELL) = (channels(counter - 1, CHCELL) + channels(counter + 1, CHCELL)) / 2
        End If

        temp_sample = channels(counter, CHTMP)
        ' The first 5 samples of a subtest take temperature raw, which seeds the filter.
        If pos_rel < 5 Then
            temp = temp_sample
        Else
            ' Weighted running average. For example, with tc_filter 9, temp 40 and a sample of 50,
            ' the result is (360 + 50) / 10 = 41.
            temp = (temp * tc_filter + temp_sample) / (tc_filter + 1)
        End If

        pos_raw = channels(counter, CHPOS)
        ' Negative raw positions are the marks written by StoreMarks.
        If pos_raw < 0 Then pos_raw = prev_position

        force = channels(counter, CHCELL_F)

        position = channels(counter, CHPOS_F)
        'speed=(Position-prev_position)/(1/sample_freq)
        curr_position = position - test_center
        ' Speed is the negated change in centred position divided by DT, matching
        ' old_ApplyFiltersToTest.
        speed = -(curr_position - prev_position) / DT
        prev_position = curr_position

        If test_processed = 0 Then
            If curr_position > MaxPosT Then MaxPosT = curr_position
            If curr_position < min_pos Then min_pos = curr_position
        End If

        old_CheckNewTurn(curr_position)

        'IMPORTANT:  if turn changed, NewTurn function starts a new subtest
        If state_machine.NewLap Then
            ' On a new lap the sample is not used for peaks.
            state_machine.NewLap = False
        ElseIf pos_rel > 100 And draw Then 'not increase position if a subtest is just starting
            ' Save max values
            If speed > pfv_speed_max(curr_subtest) Then pfv_speed_max(curr_subtest) = speed
            If -speed > pfv_speed_min(curr_subtest) Then pfv_speed_min(curr_subtest) = -speed
            If force > pfv_force_max(curr_subtest) Then pfv_force_max(curr_subtest) = force
            If -force > pfv_force_min(curr_subtest) Then pfv_force_min(curr_subtest) = -force
            If temp > pfv_temp(curr_subtest) Then pfv_temp(curr_subtest) = temp

        End If

        pos_rel = pos_rel + 1

        prev_position = curr_position
        ' The compensated force is what CheckLimits sees below; the peaks above were taken before
        ' compensation.
        CalcCompensation(force, position)
        ' max_time grows by DT per sample; old_CheckNewTurn uses it to find the first loop sample.
        max_time += DT

        CheckLimits()
        state_machine.NewLap = False
        counter = counter + 1

    End Sub

    '------------------------------------------------------------
    '                   DATA PROCESSING
    '------------------------------------------------------------
    'Description: Check all required values for test processing
    Protected Sub StartTestProcess(dibujar As Boolean)
        ' Resets the subtest to subtest_filter when one is set, and loads the length, sensor
        ' length and multi list from the current grid row.
        pos_rel = 0
        curr_subtest = 0
        ' With a filter the analysis starts numbering at that subtest.
        If subtest_filter >= 0 Then curr_subtest = subtest_filter
        With frmMain.grd.Rows(current_test)
            at.test_length = Val(.Cells("length").Value)
            test_sensor_length = Val(.Cells("sensor_length").Value)
            If dibujar = False Then
                frmMain.cargando = True
                .Cells("maximos").Value = ""
                frmMain.cargando = False
            End If

            ' A missing sensor length is replaced by the global sensor_length and written back to
            ' the row.
            If test_sensor_length = 0 Then
                .Cells("sensor_length").Value = sensor_length
                test_sensor_length = sensor_length
            End If
            multi_test_turns = CStr(.Cells("multi").Value)
        End With

    End Sub
    ''' <summary>
    ''' Builds a force table at each target speed by linear interpolation between the per-subtest
    ''' peak points (speed, force). min0_max1 = 1 uses the max speeds and positive peaks and fills
    ''' target_forces_ten_v; 0 uses the min speeds and negative peaks and fills target_forces_com_v.
    ''' Subtests are taken in index order as rising speeds.
    ''' </summary>
    Public Sub CalculateInterpolationPFV(min0_max1 As Short)
        'target_speeds has the target speed (0 to max) (2.1.5 changed to system units)
        Dim st_count As Short, tps_count As Short
        Dim speed_prev As Single, speed_next As Single
        Dim Fvel_ini As Single, Fvel_fin As Single
        Dim speed_incr As Single, speed_med As Single

        Dim nxt_speed As Single
        Dim force_next As Single
        Dim use_next_p As Boolean

        tps_count = 0

        ' check if target speeds are defined
        Dim target_speeds2 As String
        Dim row As DataGridViewRow
        'no target speed
        If target_speeds = "" Then
            ' Without targets, multiples of MIN_GAP are used up to just past maxSpeed. For
            ' example, maxSpeed 350 gives Int(3.5) + 1 = 4 targets: "100;200;300;400;".
            number_of_target_speeds = Int(maxSpeed / MIN_GAP) + 1
            target_speeds = ""
            For tps_count = 1 To number_of_target_speeds
                target_speeds &= tps_count * MIN_GAP & ";"
            Next tps_count
            row = frmMain.grd.Rows(current_test)
            row.Cells("target_speeds").Value = target_speeds
        Else
            target_speeds2 = target_speeds
            number_of_target_speeds = 0
            ' Targets are counted up to the first value of zero or below.
            While Val(parse(target_speeds2, ";")) > 0
                number_of_target_speeds += 1
            End While

        End If

        target_speeds2 = target_speeds
        tps_count = 0

        ' tps_count carries over between targets, so the target list must be in ascending order.
        For st_count = 0 To number_of_target_speeds - 1
            nxt_speed = Val(parse(target_speeds2, ";"))

            Do
                ' Speed and force of the subtest currently used as the upper end of the segment.
                speed_next = IIf(min0_max1, pfv_speed_max(tps_count), pfv_speed_min(tps_count))
                force_next = GetPeakForce(tps_count, min0_max1)
                ' Moves past every subtest whose peak speed is at or below the target, but never
                ' past the last subtest. Targets above the last subtest are therefore extrapolated
                ' along the last segment.
                use_next_p = (nxt_speed >= speed_next And tps_count < number_of_subtests - 1)
                If use_next_p Then
                    tps_count += 1 : Fvel_ini = force_next : speed_prev = speed_next
                End If
            Loop While use_next_p

            ' Before the first subtest, speed_prev and Fvel_ini are 0, so the first segment starts
            ' at the origin.
            speed_incr = nxt_speed - speed_prev
            speed_med = speed_next - speed_prev
            ' Two subtests with the same peak speed would divide by zero, so 0.1 is used instead.
            If speed_med <= 0 Then speed_med = 1 / 10

            Fvel_fin = force_next - Fvel_ini
            ' interpolate this speed reading
            target_speeds_v(st_count) = nxt_speed
            ' Force after interpolation
            Dim interpolation As Single = Fvel_fin * speed_incr / speed_med + Fvel_ini

            ' For example, peaks (100, 200) and (300, 600) with a target of 200 give 400 * 100 /
            ' 200 + 200 = 400.
            If min0_max1 Then target_forces_ten_v(st_count) = interpolation Else target_forces_com_v(st_count) = interpolation
        Next

    End Sub

End Class
