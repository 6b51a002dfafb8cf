''' <summary>
''' The tests open in the main window. cTests holds one CTest per grid row, from 1, so grid row r
''' is item r + 1; at is the current test, the one of row current_test (-1 when there is none).
''' </summary>
Module Doc
    Public at As CTest
    Public cTests As New Collection
    Public current_test As Integer = -1
    Public total_tests As Integer

    ''' <summary>
    ''' A row past the end, left behind by a removal, falls back to the last row.
    ''' </summary>
    Public Sub GetTest()
        If current_test >= cTests.Count Then current_test = cTests.Count - 1
        at = If(current_test >= 0, cTests.Item(current_test + 1), Nothing)
    End Sub

    ''' <summary>
    ''' The new CTest adds its own grid row; it becomes the current test.
    ''' </summary>
    Public Sub doc_AddTest(ByVal nombre As String)
        cTests.Add(New CTest(nombre))
        total_tests = cTests.Count
        current_test = total_tests - 1
        GetTest()
    End Sub
End Module
