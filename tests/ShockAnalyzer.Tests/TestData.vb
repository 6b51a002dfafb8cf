''' <summary>
''' Test files that the tests make, in a folder of their own under the temporary folder.
''' </summary>
Public Module TestData
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "ShockAnalyzerTests")

    ''' <summary>
    ''' A CSV in ImportTest's form: two subtests of three laps, the second twice as fast, with a
    ''' rebound force twice the compression force at the same speed, over the given seconds, with
    ''' the given force offset in the column after the force.
    ''' </summary>
    Public Function MakeCsv(ByVal name As String, Optional ByVal hz1 As Double = 1.0, Optional ByVal seconds As Integer = 10, Optional ByVal offset As Integer = 0) As String
        Directory.CreateDirectory(Folder)
        Dim fichero As String = Path.Combine(Folder, name & ".csv")
        Dim sb As New Text.StringBuilder("t;pos;force;multi;offset_force;" & vbCrLf)
        Dim phase As Double
        For i As Integer = 0 To seconds * 1000 - 1
            Dim hz As Double = If(i < seconds * 500, hz1, 2 * hz1)
            phase += 2 * Math.PI * hz * 0.001
            ' The program reads speed as minus the change of position.
            Dim v As Double = 20 * 2 * Math.PI * hz * Math.Sin(phase)
            Dim force As Double = If(v > 0, 0.4, 0.2) * v
            sb.AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:0.000};{1:0.00};{2:0.00};3,3;{3};", i * 0.001, 60 + 20 * Math.Cos(phase), force + offset, offset))
        Next
        File.WriteAllText(fichero, sb.ToString())
        Return fichero
    End Function

    ''' <summary>
    ''' Removes every test of the grid, answering No to any question about saving.
    ''' </summary>
    Public Sub Clear()
        For Each r As DataGridViewRow In Main.grd.Rows
            r.Cells("changed").Value = ""
        Next
        RemoveAll()
        subtest_filter = -1
    End Sub

    ''' <summary>
    ''' Imports a CSV made by MakeCsv and returns its name.
    ''' </summary>
    Public Function Imported(ByVal name As String, Optional ByVal hz1 As Double = 1.0, Optional ByVal seconds As Integer = 10, Optional ByVal offset As Integer = 0) As String
        Main.ImportTestFile(MakeCsv(name, hz1, seconds, offset))
        Return name
    End Function

    ''' <summary>
    ''' Pixels of the main graph in the red of the first rows' force traces (the force labels add
    ''' a few).
    ''' </summary>
    Public Function TracePixels() As Integer
        Dim b As Bitmap = CType(Main.graph.Image, Bitmap)
        Dim n As Integer
        For x As Integer = 0 To b.Width - 1 Step 2
            For y As Integer = 0 To b.Height - 1 Step 2
                Dim c As Color = b.GetPixel(x, y)
                If c.R > 150 And c.G < 130 And c.B < 130 Then n += 1
            Next
        Next
        Return n
    End Function

    Public Function Cell(ByVal row As Integer, ByVal column As String) As String
        Return CStr(Main.grd.Rows(row).Cells(column).Value)
    End Function
End Module
