''' <summary>
''' Scans the serial ports one at a time to find the one where a device answers. inicio fills the
''' list with the port names (plus TCP0 under the debugger) and starts at row 0. siguiente_puerto
''' opens the port for row i, sends CMD_STOP and starts Timer1. Timer1_Tick then moves on, or stops
''' when the shared version became nonzero during the wait. The fields i and p keep the current row
''' and COM number across that timer wait.
''' </summary>
Public Class frmAuto
    ''' <summary>
    ''' i is the row being tried and p its COM number, or -1 when the open failed; both carry over to
    ''' Timer1_Tick.
    ''' </summary>
    Dim i, p As Integer
    Dim s As String

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub frmAuto_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        inicio()
    End Sub

    Private Sub frmAuto_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub

    Private Sub inicio()
        Dim Ports() As String

        Ports = System.IO.Ports.SerialPort.GetPortNames
        ' Rows are removed one at a time from the front until the list is empty, so a rescan
        ' starts clean.
        While lst.Items.Count > 0
            lst.Items(0).Remove()
        End While

        ' TCP0 maps to number 0 in PortNumber, because Mid("TCP0", 4) is "0".
        If Debugger.IsAttached Then lst.Items.Add("TCP0")
        ' The loop reuses the field i. When no ports exist, UBound is -1 and nothing is added.
        For i = 0 To UBound(Ports)
            lst.Items.Add(Ports(i))
        Next

        lblStatus.Text = "Checking COM ports, please wait..."
        lblStatus.Font = Me.Font
        lblStatus.ForeColor = Color.Black

        status_record = ST_REC.ST_NODATA

        ' i is reset here because the loop above leaves it at the port count.
        i = 0
        siguiente_puerto()
    End Sub

    ''' <summary>
    ''' The COM number of a port name: the three-letter prefix is skipped, so "COM12" gives 12, and
    ''' Mono's /dev/ttyS0, /dev/ttyS1, ... are COM1, COM2, ...
    ''' </summary>
    Public Shared Function PortNumber(ByVal s As String) As Integer
        ' For example, "/dev/ttyS0" has trailing digits "0", so it gives 1.
        If s Like "/dev/tty*" Then Return Val(System.Text.RegularExpressions.Regex.Match(s, "\d+$").Value) + 1
        ' A remainder with no leading digits gives 0.
        Return Val(Mid(s, 4))
    End Function

    Private Sub siguiente_puerto()

        btnAgain.Enabled = False

        ' This also fires at once when the list is empty.
        If i >= lst.Items.Count Then
            lblStatus.Text = "NOT DETECTED. Close all programs and check again."
            lblStatus.ForeColor = Color.Red
            Timer1.Enabled = False
            btnAgain.Enabled = True
        Else
            s = lst.Items(i).Text
            p = PortNumber(s) 'COM number
            ' This adds sub-item 1, which every later status update rewrites.
            lst.Items(i).SubItems.Add("(opening)")
            ' version is cleared so that Timer1_Tick can tell whether a reply set it during the
            ' wait.
            version = 0.0
            If OpenPort(p, True) Then
                lst.Items(i).SubItems.Item(1).Text = "(communicating)"
                COMM_Output(CMD_STOP)
            Else
                lst.Items(i).SubItems.Item(1).Text = "(failed)"
                lst.Items(i).ForeColor = Color.Red
                ' A value of -1 tells Timer1_Tick the open failed, so no reply is awaited.
                p = -1
            End If
            'wait 1.5 seconds 
            Timer1.Enabled = True
        End If
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' i is advanced first, so i - 1 is the row just tried and siguiente_puerto takes the next
        ' one.
        i = i + 1
        If p = -1 Then
            'failed
            siguiente_puerto()
        Else
            If version = 0.0 Then
                'no reply
                lst.Items(i - 1).SubItems.Item(1).Text = "(no reply)"
                lst.Items(i - 1).ForeColor = Color.DarkGray
                siguiente_puerto()
            Else
                lst.Items(i - 1).SubItems.Item(1).Text = "CONNECTED"
                lst.Items(i - 1).ForeColor = Color.Green
                lblStatus.Text = "COMMUNICATION DONE IN COM" & p
                lblStatus.Font = New Font("Arial", 10, FontStyle.Bold)
                lblStatus.ForeColor = Color.Green
                ' Disabling the timer stops further ticks from advancing i past the found row.
                Timer1.Enabled = False
                btnAgain.Enabled = True
            End If
        End If

    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Close()
    End Sub

    Private Sub btnAgain_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAgain.Click
        inicio()
    End Sub

End Class
