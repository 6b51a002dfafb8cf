''' <summary>
''' Runs each test on one thread, the program's UI thread, where the main window is started once
''' as the program starts it (its Load), from the settings of a new user.
''' </summary>
Public Module Ui
    Private ReadOnly work As New System.Collections.Concurrent.BlockingCollection(Of Action)
    Private thread As Threading.Thread
    Private started As Boolean
    ' Where the registry stand-in keeps what the program registers.
    Public ReadOnly Registry As String = Path.Combine(Path.GetTempPath(), "ShockAnalyzerTests.registry")
    ' Exceptions that reached the program's message loop, which would show the error dialog.
    Private ReadOnly failures As New List(Of Exception)

    Public ReadOnly Property Main As frmMain
        Get
            Return ShockAnalyzer.My.MyProject.Forms.frmMain
        End Get
    End Property

    Public Sub Run(ByVal body As Action)
        SyncLock work
            If thread Is Nothing Then
                thread = New Threading.Thread(Sub()
                                                  For Each job As Action In work.GetConsumingEnumerable()
                                                      job()
                                                  Next
                                              End Sub)
                thread.IsBackground = True
                thread.SetApartmentState(Threading.ApartmentState.STA)
                thread.Start()
            End If
        End SyncLock
        Dim failure As Exception = Nothing
        Dim done As New Threading.ManualResetEvent(False)
        work.Add(Sub()
                     Try
                         failures.Clear()
                         If Not started Then started = True : StartProgram()
                         body()
                         If failures.Count > 0 Then Throw New AggregateException(failures)
                     Catch ex As Exception
                         failure = If(failures.Count = 0, ex, New AggregateException(failures.Prepend(ex)))
                     Finally
                         done.Set()
                     End Try
                 End Sub)
        done.WaitOne()
        If failure IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(failure).Throw()
    End Sub

    Private Sub StartProgram()
        Application.SetUnhandledExceptionMode(UnhandledExceptionMode.CatchException)
        AddHandler Application.ThreadException, Sub(sender, e) failures.Add(e.Exception)
        Try
            DeleteSetting(app_name)
        Catch
        End Try
        If Directory.Exists(TestData.Folder) Then Directory.Delete(TestData.Folder, True)
        Environment.SetEnvironmentVariable("ADVAPI32_REGISTRY", Registry)
        File.Delete(Registry)
        Directory.SetCurrentDirectory(Path.GetTempPath())
        Main.Show()
        Pump(0.3)
    End Sub

    ''' <summary>
    ''' Lets the program's timers and events run for the given seconds.
    ''' </summary>
    Public Sub Pump(ByVal seconds As Double)
        Dim until As Date = Now.AddSeconds(seconds)
        While Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
    End Sub

    ''' <summary>
    ''' Pumps until the condition holds, for at most the given seconds; returns whether it held.
    ''' </summary>
    Public Function WaitFor(ByVal condition As Func(Of Boolean), ByVal seconds As Double) As Boolean
        Dim until As Date = Now.AddSeconds(seconds)
        While Not condition()
            If Now > until Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
        Return True
    End Function

    ''' <summary>
    ''' Calls job every 50 ms, also while a modal dialog runs, until it returns True or 30 s pass.
    ''' </summary>
    Public Sub Later(ByVal job As Func(Of Boolean))
        Dim t As New Timer With {.Interval = 50}
        Dim until As Date = Now.AddSeconds(30)
        Dim busy As Boolean
        ' A job that pumps messages itself is not started again by its own timer meanwhile.
        AddHandler t.Tick, Sub()
                               If busy Then Exit Sub
                               busy = True
                               Try
                                   If Now > until OrElse job() Then t.Stop()
                               Finally
                                   busy = False
                               End Try
                           End Sub
        t.Start()
    End Sub

    ''' <summary>
    ''' Presses the button whose caption is text in an open message box or dialog; the text it
    ''' showed goes to LastMessage.
    ''' </summary>
    Public LastMessage As String

    Public Function Press(ByVal text As String, Optional ByVal saying As String = "") As Boolean
        For Each f As Form In Application.OpenForms
            If f Is Main Then Continue For
            ' Mono's message box draws its text itself and keeps it in msgbox_text.
            Dim text_field = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            Dim message As String = If(text_field Is Nothing, f.Text, CStr(text_field.GetValue(f)))
            If Not message.Contains(saying) Then Continue For
            For Each c As Control In AllControls(f)
                If TypeOf c Is Button AndAlso c.Visible AndAlso c.Text.Replace("&", "") = text Then
                    LastMessage = message
                    CType(c, Button).PerformClick()
                    Return True
                End If
            Next
        Next
        Return False
    End Function

    ''' <summary>
    ''' Raises an event of a control as the control itself does, through its protected On method.
    ''' </summary>
    Public Sub Raise(ByVal control As Control, ByVal method As String, ByVal e As EventArgs)
        control.GetType().GetMethod(method, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance, Nothing, {e.GetType()}, Nothing).Invoke(control, {e})
    End Sub

    Public Function AllControls(ByVal parent As Control) As IEnumerable(Of Control)
        Dim list As New List(Of Control)
        For Each c As Control In parent.Controls
            list.Add(c)
            list.AddRange(AllControls(c))
        Next
        Return list
    End Function
End Module
