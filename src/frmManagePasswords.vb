Imports System.Text.RegularExpressions
''' <summary>
''' Lets the logged-in user change their own stored password, and lets user 2 switch password
''' checking off. The form reads the shared `user` value to pick which stored setting applies. It
''' checks the typed old password against that setting with PasswordMatches, requires the new
''' password to be typed twice identically, and saves it through HashPassword. The form closes after
''' a successful change or after disabling, and stays open after a failed check so the user can
''' retry.
''' </summary>
Public Class frmManagePasswords

    Private Sub OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK.Click
        Me.Close()
        Exit Sub
    End Sub

    Private Sub frmManagePasswords_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ChangeLanguage(Me)
        ' Appends the logged-in user's name, taken from user_s by the current user index, to the
        ' label's existing text.
        lblUserLogged.Text = lblUserLogged.Text & " " & user_s(user)
        ' Only user 2 may disable passwords; for any other user the button stays visible but
        ' greyed out.
        If user <> 2 Then
            cmdDisablePasswords.Enabled = False
        End If
    End Sub

    Private Sub cmdDisablePasswords_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDisablePasswords.Click
        Dim mbr As DialogResult
        mbr = MessageBox.Show(msg(192), msg(184), MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        ' Answering No leaves the setting untouched and the form open.
        If mbr = DialogResult.Yes Then
            MessageBox.Show(Regex.Unescape(msg(194)), msg(193), MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' Both the saved setting and the in-memory flag are cleared, so the current session
            ' and later launches agree.
            SaveSetting(app_name, "admin", "password_enabled", "0")
            passEnabled = False
            Me.Close()
        End If
    End Sub

    Private Sub cmdChangePass_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdChangePass.Click
        Dim sp As String
        Dim success As Boolean = True
        ' User 1 maps to the "engineer" key and user 2 to "administrator"; any other value matches
        ' no case, so success stays True and the form closes without saving.
        Select Case user
            Case 1
                sp = GetSetting(app_name, "admin", "engineer", "")
                If PasswordMatches(txtOldPass.Text, sp) Then
                    ' The confirmation is compared only after the old password is verified; two
                    ' empty boxes also count as matching.
                    If Me.txtNewPass.Text = Me.txtNewPass2.Text Then
                        SaveSetting(app_name, "admin", "engineer", HashPassword(Me.txtNewPass.Text))
                        MessageBox.Show(msg(195), msg(191), MessageBoxButtons.OK)
                    Else
                        MessageBox.Show(msg(197), msg(179), MessageBoxButtons.OK, MessageBoxIcon.Error)
                        ' Clearing success keeps the form open for another attempt.
                        success = False
                    End If
                Else
                    MessageBox.Show(msg(180), msg(179), MessageBoxButtons.OK, MessageBoxIcon.Error)
                    success = False
                End If
            Case 2
                sp = GetSetting(app_name, "admin", "administrator", "")
                If PasswordMatches(txtOldPass.Text, sp) Then
                    If Me.txtNewPass.Text = Me.txtNewPass2.Text Then
                        SaveSetting(app_name, "admin", "administrator", HashPassword(Me.txtNewPass.Text))
                        MessageBox.Show(msg(195), msg(191), MessageBoxButtons.OK)
                    Else
                        MessageBox.Show(msg(197), msg(179), MessageBoxButtons.OK, MessageBoxIcon.Error)
                        success = False
                    End If
                Else
                    MessageBox.Show(msg(180), msg(179), MessageBoxButtons.OK, MessageBoxIcon.Error)
                    success = False
                End If
        End Select
        If success Then
            Me.Close()
        End If
    End Sub

    Private Sub frmManagePasswords_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim KeyCode As Integer = eventArgs.KeyCode
        Select Case KeyCode
            Case System.Windows.Forms.Keys.Enter
        End Select
    End Sub

    Private Sub txts_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtNewPass2.KeyDown, txtOldPass.KeyDown, txtNewPass.KeyDown
        Dim KeyCode As Integer = e.KeyCode
        Select Case KeyCode
            Case System.Windows.Forms.Keys.Enter
                ' Pressing Enter in any of the three boxes runs the same checks as clicking the
                ' change button.
                cmdChangePass_Click(sender, e)
        End Select
    End Sub
End Class
