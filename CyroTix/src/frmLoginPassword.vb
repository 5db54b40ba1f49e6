' Prompts for the password of one mySite node, picked by controller_to_load, which the caller must
' set before the form loads because every handler indexes mySite.Node with it. OK compares the
' typed text with the node's user-level entry, then entry 6. On a match it stores the access level
' and main password on the node, copies the checkbox into the shared SamePassword setting, and
' closes. However the form closes, mySite.Password_Cancel is set from whether MainPassword is
' zero.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms

Public Class frmLoginPassword
    Public controller_to_load As Byte

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        ' Non-numeric text, including an empty box, gets the same message as a wrong password,
        ' before any node lookup.
        If Not (IsNumeric(txtPassword.Text)) Then
            MessageBox.Show(Language("COMMON_Password_Mesage"), My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If
        ' With Option Strict Off this comparison converts late-bound; the user entry is tried
        ' first, so text matching both entries gets user level.
        If mySite.Node(Me.controller_to_load).Value(GenericAccess_GFM.ACCESS_LEVEL_USER) = txtPassword.Text Then
            If CheckBox1.CheckState = CheckState.Checked Then
                config_set.global_set.SamePassword = True
            Else
                config_set.global_set.SamePassword = False
            End If
            mySite.Node(Me.controller_to_load).Value.PasswordLevel = GenericAccess_GFM.ACCESS_LEVEL_USER
            mySite.Node(Me.controller_to_load).Value.MainPassword = mySite.Node(Me.controller_to_load).Value(GenericAccess_GFM.ACCESS_LEVEL_USER)
            Me.Close()
        ElseIf mySite.Node(Me.controller_to_load).Value(6) = txtPassword.Text Then
            If CheckBox1.CheckState = CheckState.Checked Then
                config_set.global_set.SamePassword = True
            Else
                config_set.global_set.SamePassword = False
            End If

            mySite.Node(Me.controller_to_load).Value.PasswordLevel = GenericAccess_GFM.ACCESS_LEVEL_FACTORY
            mySite.Node(Me.controller_to_load).Value.MainPassword = mySite.Node(Me.controller_to_load).Value(GenericAccess_GFM.ACCESS_LEVEL_FACTORY)

            Me.Close()
        Else
            MessageBox.Show(Language("COMMON_Password_Mesage"), My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return

        End If

    End Sub


    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub frmLoginPassword_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' This runs after OK, Close or the title-bar button alike, so a zero MainPassword counts
        ' as a cancelled login.
        If mySite.Node(Me.controller_to_load).Value.MainPassword = 0 Then
            mySite.Password_Cancel = True
        Else
            mySite.Password_Cancel = False
        End If
    End Sub

    Private Sub frmLoginPassword_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblHouse.Text = Language("COMMON_house") & " " & Me.controller_to_load
        Me.Text = Language("COMMON_Password")
        lblPassword.Text = Language("COMMON_Password")
        CheckBox1.Text = Language("COMMON_Same_Password_Mesage")
        If config_set.global_set.SamePassword = True Then
            CheckBox1.CheckState = CheckState.Checked
        Else
            CheckBox1.CheckState = CheckState.Unchecked
        End If
        btnCancel.Text = Language("COMMON_Close")
    End Sub
End Class
