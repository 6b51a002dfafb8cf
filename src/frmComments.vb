' Runs a comments dialog that reports OK or Cancel through DialogResult and keeps the cursor in
' the comments box. Links clicked in the box open in Internet Explorer.
Imports System.Windows.Forms

Public Class frmComments

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub txtComments_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkClickedEventArgs) Handles txtComments.LinkClicked
        ' The clicked link text is passed as the browser's command-line argument.
        System.Diagnostics.Process.Start("IExplore.exe", e.LinkText)
    End Sub

    Private Sub frmComments_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.txtComments.Focus()
    End Sub

    ''' <summary>
    ''' Load runs once per form instance, so focus is set here again each time the dialog is shown.
    ''' </summary>
    Private Sub frmComments_VisibleChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        Me.txtComments.Focus()
    End Sub
End Class
