''' <summary>
''' Gathers new-user details in a dialog: OK hands the five text boxes and SyncOrders.YunAppCon to
''' SyncOrders.NewUser and closes with OK only when that call returns True, otherwise the dialog
''' stays open; Cancel closes with Cancel.
''' </summary>
Public Class DialogNewUser

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        If SyncOrders.NewUser(TextBoxUserName.Text, TextBoxPassword.Text, TextBoxPhone.Text, TextBoxName.Text, TextBoxEmail.Text, SyncOrders.YunAppCon) Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

End Class
