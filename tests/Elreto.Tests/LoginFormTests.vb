''' <summary>
''' Drives the login form in process. A wrong password shows one message box, leaves LoginState
''' empty and clears the box. The right password sets LoginState to the user number, then
''' "&lt;~&gt;", then the stored encrypted password.
''' </summary>
Public Class LoginFormTests

    <Fact>
    Public Sub RefusesAWrongPasswordAndAcceptsTheRightOne()
        ' The stored value is what MainFrm.Encrypt makes of the right password, and the final
        ' LoginState must carry this same string.
        Dim stored As String = MainFrm.Encrypt("sifre1", "23032010")
        Using frm As New LoginForm
            frm.UsernameTextBox.Items.Add("12345678950")
            frm.UsernameTextBoxPass.Items.Add(stored)
            frm.UsernameTextBox.SelectedIndex = 0
            frm.Show()
            ' LoginState is cleared first, so the asserts see only what the clicks write.
            LoginState = ""
            frm.PasswordTextBox.Text = "yanlis"
            Dim shown As List(Of String) = MessageBoxes.Answer(Sub() frm.OK.PerformClick())
            Assert.Single(shown)
            Assert.Equal("", LoginState)
            Assert.Equal("", frm.PasswordTextBox.Text)
            frm.PasswordTextBox.Text = "sifre1"
            frm.OK.PerformClick()
            Assert.Equal("12345678950<~>" & stored, LoginState)
        End Using
    End Sub

End Class
