' Calibrates load-cell channel 1. On load it reads the stored zero, scale and reference weight,
' fills the smoothing buffer if needed, then starts data transfer and the timer. Each tick smooths
' a raw reading and shows the zeroed, scaled value. The Zero and Calibrate buttons set new values
' and send them to the device. OK sends both values again, saves them and closes, and closing the
' form stops data transfer.
Imports System.ComponentModel

Public Class frmLoadCell
    Inherits System.Windows.Forms.Form
    Private Sub frmLoadCell_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ChangeLanguage(Me) 'set texts by language.
        test = True
        lblZero.Text = Val(GetSetting(app_name, "channels", "ch01_zero", "32600"))
        lblFactor.Text = GetSetting(app_name, "channels", "ch01_scale", "1")
        txtWeight.Text = Val(GetSetting(app_name, "channels", "ch01_ref_weight", "10"))

        ' A zero first slot is treated as an unfilled buffer. Every stage is then set to
        ' loadcell_zero, so the display starts near zero instead of ramping up from 0.
        If load_cell_raw_filtered(0) = 0 Then
            Dim i As Integer
            For i = 0 To load_cell_raw_filtered.GetLength(0) - 1
                load_cell_raw_filtered(i) = loadcell_zero
            Next i
        End If
        StartDataTransfer()
        Timer1.Enabled = True

    End Sub

    Private Sub frmLoadCell_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles MyBase.Closing
        StopDataTransfer()
    End Sub

    Private Sub btnZero_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnZero.Click
        loadcell_zero = load_cell_raw_filtered(load_cell_raw_filtered.GetLength(0) - 1)
        lblZero.Text = loadcell_zero
        SendCommand(CMD_LC_ZERO, loadcell_zero)
    End Sub

    Private Sub btnCalibrate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCalibrate.Click
        Dim v_substract As Integer
        ' Example: a filtered reading of 33600 with a zero of 32600 gives 1000, and a weight of 10
        ' gives a scale of 0.01.
        v_substract = load_cell_raw_filtered(load_cell_raw_filtered.GetLength(0) - 1) - loadcell_zero
        ' A zero difference would divide by zero, so the scale becomes 0 instead.
        If v_substract = 0 Then
            ch_scale(1) = 0
        Else
            ch_scale(1) = Val(txtWeight.Text) / v_substract
        End If

        ' Commas become periods so that Val, which reads only periods, can parse the label back
        ' later.
        lblFactor.Text = Replace(Format(ch_scale(1), "0.000000"), ",", ".")

        ' Factors outside [0, 1) are shown in red but are still sent.
        If ch_scale(1) < 0 Or ch_scale(1) >= 1 Then
            lblFactor.ForeColor = Color.Red
        Else
            lblFactor.ForeColor = Color.Black
        End If
        On Error GoTo 0
        ' The scale is sent as 16.16 fixed point: 0.01 * 65536 = 655.36, which rounds to 655.
        SendCommand(CMD_LC_SCALE, CLng(ch_scale(1) * 65536))
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        test = False
        StopDataTransfer()
        SendCommand(CMD_LC_ZERO, loadcell_zero)
        ' The scale comes from the label, so hand edits to it are honoured.
        SendCommand(CMD_LC_SCALE, CLng(Val(lblFactor.Text) * 65536))
        SaveSetting(app_name, "channels", "ch01_zero", Str(loadcell_zero))
        SaveSetting(app_name, "channels", "ch01_scale", Str(Val(lblFactor.Text)))
        SaveSetting(app_name, "channels", "ch01_ref_weight", txtWeight.Text)
        Me.Close()
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer1.Tick
        Dim i As Integer
        Dim f As Single
        f = COMM_Get_CH_Raw(1)
        load_cell_raw_filtered(0) = f
        ' Each stage averages itself with the stage before it. A step from 32600 to 33600 moves
        ' stage 1 to 33100 and stage 2 to 32850 on the first tick.
        For i = 1 To load_cell_raw_filtered.GetLength(0) - 1
            load_cell_raw_filtered(i) = (load_cell_raw_filtered(i) + load_cell_raw_filtered(i - 1)) / 2
        Next i
        ' The display uses the label values, not loadcell_zero or ch_scale.
        lblLoadCell.Text = Format(
            (load_cell_raw_filtered(load_cell_raw_filtered.GetLength(0) - 1) - Val(lblZero.Text)) * Val(lblFactor.Text), "0.0")
    End Sub

    Private Sub btnNext_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnNext.Click
        tab.SelectedIndex = 1
    End Sub

    Private Sub frmLoadCell_KeyDown(ByVal eventSender As Object, ByVal eventArgs As KeyEventArgs) Handles Me.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        If KeyCode = Keys.Escape Then
            Me.Close()
        End If
    End Sub

    Private Sub lblZero_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles lblZero.Validated
        loadcell_zero = Val(lblZero.Text)
        SendCommand(CMD_LC_ZERO, loadcell_zero)
        SetDataScales()
    End Sub

    Private Sub lblFactor_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles lblFactor.Validated
        ch_scale(1) = Val(lblFactor.Text)
        SendCommand(CMD_LC_SCALE, CLng(Val(lblFactor.Text) * 65536))
        SetDataScales()
    End Sub

End Class
