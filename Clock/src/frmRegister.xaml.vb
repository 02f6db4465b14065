' Collects a first name, last name and serial number, checks that each is non-empty, passes them
' to Register.Save and then closes; the Close button dismisses the form without saving.
Partial Public Class frmRegister

    Private Sub btnRegister_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnRegister.Click
        ' The checks run in this order and stop at the first empty field with one error box;
        ' whitespace-only text passes.
        If txtFirstName.Text = "" Then
            MessageBox.Show("Need First Name!", "Register", MessageBoxButton.OK, MessageBoxImage.Error)
            Exit Sub
        End If
        If txtLastName.Text = "" Then
            MessageBox.Show("Need Last Name!", "Register", MessageBoxButton.OK, MessageBoxImage.Error)
            Exit Sub
        End If
        If txtSerialNumber.Text = "" Then
            MessageBox.Show("Need Serial Number!", "Register", MessageBoxButton.OK, MessageBoxImage.Error)
            Exit Sub
        End If

        Register.Save(txtFirstName.Text, txtLastName.Text, txtSerialNumber.Text)
        ' The form closes only after all three fields are non-empty and Register.Save returns.
        Me.Close()
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnClose.Click
        Me.Close()
    End Sub
End Class
