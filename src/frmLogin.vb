#Region "Option Statements"

Option Strict On
Option Explicit On

#End Region

'***************************************FORM************************************
'*********************************************************************
'* MODULE FOR LOGIN IN THE APPLICATION
'*********************************************************************
Public Class frmLogin
    '*****************************************
    'Function for the confirm button
    '*****************************************
    Private Sub OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK.Click
        ' pass_ok starts True, so choosing level 0, or re-choosing the level already held, closes
        ' the form; only a failed password check clears it.
        Dim pass_ok As Boolean = True

        ' user holds the current access level as a combo index (0, 1 or 2), matching the item
        ' order added in frmLogin_Load, so no password is checked when they are equal.
        If cmbUserLevel.SelectedIndex <> user Then      'Only if new user level is selected
            '*********************************************
            'The user has selected a new level of access
            '*********************************************
            Select Case cmbUserLevel.SelectedIndex
                Case 0
                    ' Dropping to the lowest level needs no password.
                    user = 0
                Case 1
                    ' The typed text is checked against the value stored under the "engineer" key
                    ' of the "admin" section, which cmdAdmin_Click writes as a hash.
                    If PasswordMatches(txtPassword.Text, GetSetting(app_name, "admin", "engineer")) Then   'Password correct
                        MessageBox.Show(msg(182), msg(181), MessageBoxButtons.OK)
                        user = 1
                    Else
                        MessageBox.Show(msg(180), msg(179), MessageBoxButtons.OK, MessageBoxIcon.Error)
                        pass_ok = False             'Do not close the login form

                    End If
                Case 2
                    ' Same check as level 1, against the "administrator" key.
                    If PasswordMatches(txtPassword.Text, GetSetting(app_name, "admin", "administrator")) Then
                        MessageBox.Show(msg(183), msg(181), MessageBoxButtons.OK)
                        user = 2
                    Else
                        MessageBox.Show(msg(180), msg(179), MessageBoxButtons.OK, MessageBoxIcon.Error)
                        pass_ok = False             'Do not close the login form

                    End If
            End Select
        End If
        '*************************************************
        'The user has not selected a new level of access
        'Everything fine
        '*************************************************

        SaveSetting(app_name, "admin", "last_selected", Str(cmbUserLevel.SelectedIndex))

        ' The selection was saved just above even if the password failed, so the next load reopens
        ' on the level that was tried; Str gives " 1" with a leading space, which Val ignores at
        ' load.
        If pass_ok Then
            Me.Close()
        End If

    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub frmLogin_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ChangeLanguage(Me)
        ' The three items are added in level order, so each item's index is the level number
        ' stored in user.
        cmbUserLevel.Items.AddRange(New Object() {msg(176), msg(177), msg(178)})
        ' The saved index defaults to "0", and Val returns 0 for non-numeric text; setting
        ' SelectedIndex here fires cmbUserLevel_SelectedIndexChanged before the block below
        ' adjusts the controls again.
        cmbUserLevel.SelectedIndex = CInt(Val(GetSetting(app_name, "admin", "last_selected", "0")))

        ' With protection off, every level control is locked and cmdAdmin instead offers to switch
        ' protection on.
        If passEnabled Then
            lblUserLogged.Text = msg(190) & " " & user_s(user)

            cmdAdmin.Text = msg(175)
            If user = 0 Then
                cmdAdmin.Enabled = False
            End If
            cmbUserLevel.Enabled = True

            ' Same rule as cmbUserLevel_SelectedIndexChanged: no password box at level 0 or for
            ' the level already held.
            If cmbUserLevel.SelectedIndex = 0 Or cmbUserLevel.SelectedIndex = user Then
                txtPassword.Enabled = False
            End If

        Else
            lblUserLogged.Text = ""

            cmdAdmin.Text = msg(174)
            cmbUserLevel.Enabled = False
            txtPassword.Enabled = False
        End If

    End Sub

    Private Sub cmdAdmin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdmin.Click
        ' cmdAdmin has two roles: it opens the password manager when protection is on, or asks to
        ' enable protection when it is off.
        If passEnabled Then
            Dim manager As New frmManagePasswords
            manager.ShowDialog()
            ' The manager dialog can clear passEnabled; the form then closes instead of keeping
            ' controls set up for protected mode.
            If passEnabled = False Then     'Close this form to avoid errors.
                Me.Close()
            End If
        Else
            Dim user_reply As DialogResult
            user_reply = MessageBox.Show(msg(185), msg(174), MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If user_reply = Windows.Forms.DialogResult.Yes Then
                MessageBox.Show(System.Text.RegularExpressions.Regex.Unescape(msg(187)), msg(186), MessageBoxButtons.OK, MessageBoxIcon.Information)
                ' Enabling protection sets the flag and resets both level passwords to hashes of
                ' their level names, under the same keys OK_Click reads.
                SaveSetting(app_name, "admin", "password_enabled", "1")
                SaveSetting(app_name, "admin", "engineer", HashPassword("engineer"))
                SaveSetting(app_name, "admin", "administrator", HashPassword("administrator"))
                passEnabled = True

                cmbUserLevel.Enabled = True
                ' Selecting the level already held fires SelectedIndexChanged, which leaves the
                ' password box disabled.
                cmbUserLevel.SelectedIndex = user
                cmdAdmin.Text = msg(175)
                lblUserLogged.Text = "You are now logged as " & user_s(user)
            End If
        End If

    End Sub

    Private Sub cmbUserLevel_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbUserLevel.SelectedIndexChanged
        ' For example, at user 1 choosing 2 enables the box, while choosing 1 or 0 disables it.
        If cmbUserLevel.SelectedIndex = 0 Or cmbUserLevel.SelectedIndex = user Then
            txtPassword.Enabled = False
        Else
            txtPassword.Enabled = True
        End If
    End Sub
End Class
