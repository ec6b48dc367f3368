''' <summary>
''' Signs a user in by comparing the typed password, after encryption, with the stored value in
''' UsernameTextBoxPass, whose items line up by index with the users in UsernameTextBox. On success
''' the shared LoginState becomes the username, "&lt;~&gt;" and the encrypted password, and the form
''' closes; Cancel sets it to an empty string. A confirmed e-Devlet check through the link sets
''' ResetPass, so the next OK stores the typed password instead of checking it.
''' </summary>
Public Class LoginForm
    Dim MyToolTip As New ToolTip With {.IsBalloon = True}
    ''' <summary>
    ''' Set only after a successful e-Devlet check; makes OK replace the stored password rather than
    ''' verify it.
    ''' </summary>
    Dim ResetPass As Boolean = False
    Private Sub OK_Click(sender As Object, e As EventArgs) Handles OK.Click
        If OK.Enabled Then
            Dim Message As Object = MainModule.CheckTC(UsernameTextBox.Text)
            If Message <> "" Then
                MsgBox(Message, MsgBoxStyle.Information)
                Exit Sub
            ElseIf PasswordTextBox.Text.Trim = "" And UsernameTextBoxPass.Items(UsernameTextBox.SelectedIndex).ToString.Trim = "" Then
                If MsgBox("Giriş parolasını boş bıraktınız. Uygulamayı parolasız olarak kullanmak istediğinizden emin misiniz?", MsgBoxStyle.Question + MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                    Exit Sub
                End If
            End If
            ' A non-blank stored value means a password exists, so the typed one must either
            ' replace it (reset) or match it once encrypted with the same key.
            If Not UsernameTextBoxPass.Items(UsernameTextBox.SelectedIndex).ToString.Trim = "" Then
                If ResetPass Then
                    UsernameTextBoxPass.Items(UsernameTextBox.SelectedIndex) = MainFrm.Encrypt(PasswordTextBox.Text, "23032010")
                    LoginState = UsernameTextBox.Text & "<~>" & UsernameTextBoxPass.Items(UsernameTextBox.SelectedIndex).ToString
                    Me.Close()
                Else
                    If MainFrm.Encrypt(PasswordTextBox.Text, "23032010") = UsernameTextBoxPass.Items(UsernameTextBox.SelectedIndex).ToString Then
                        LoginState = UsernameTextBox.Text & "<~>" & UsernameTextBoxPass.Items(UsernameTextBox.SelectedIndex).ToString
                        Me.Close()
                    Else
                        MsgBox("Hatalı parola girdiniz.", MsgBoxStyle.Information)
                        PasswordTextBox.Text = ""
                    End If
                End If
            Else
                ' With no stored password, whatever is typed, even a blank, is encrypted and
                ' becomes the user's password in LoginState.
                LoginState = UsernameTextBox.Text & "<~>" & MainFrm.Encrypt(PasswordTextBox.Text, "23032010")
                Me.Close()
            End If
        End If
    End Sub

    Private Sub Cancel_Click(sender As Object, e As EventArgs) Handles Cancel.Click
        If Cancel.Enabled Then
            LoginState = ""
            Me.Close()
        End If
    End Sub
    Private Sub LinkLabel1_LinkClicked(sender As Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        If Not MainModule.IsInternet("uzlastirmaci.uyap.gov.tr") Then
            MsgBox("Bu teyit işlemi için portal bağlantısı kullanılacaktır. Dolayısıyla internet bağlantınızın olması gerekir.", MsgBoxStyle.Information)
            Exit Sub
        End If
        Dim msg As String = MainFrm.CheckEDevlet(Me, UsernameTextBox.Text)
        ' The user counts as confirmed only when the check returns the typed username unchanged.
        If msg = UsernameTextBox.Text Then
            ResetPass = True
            ' Clears this user's saved password in the TC table, but the list item keeps its old
            ' value, so OK still takes the reset branch.
            Using Myc As New SQLite.SQLiteCommand With {.Connection = Connection, .CommandType = CommandType.Text, .CommandText = "update TC set parola='' where tcme=@tcme"}
                Myc.Parameters.AddWithValue("@tcme", UsernameTextBox.Text)
                Myc.ExecuteNonQuery()
            End Using
            MsgBox("Oturumunuz onaylandı. Şimdi yeni bir şifre belirleyebilirsiniz.", MsgBoxStyle.Information)
            PasswordTextBox.Focus()
        End If
    End Sub
    Private Sub PasswordTextBox_KeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles PasswordTextBox.KeyDown
        On Error Resume Next
        If e.KeyCode = Keys.Enter Then
            ' OK_Click does nothing while the OK button is disabled.
            e.SuppressKeyPress = True : OK_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Escape Then
            e.SuppressKeyPress = True : Cancel_Click(Nothing, Nothing)
        End If
    End Sub
    Private Sub LoginForm_KeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        On Error Resume Next
        If e.KeyCode = Keys.Escape Then
            e.SuppressKeyPress = True : Cancel_Click(Nothing, Nothing)
        End If
    End Sub
    Private Sub LoginForm_Activated(sender As System.Object, e As System.EventArgs) Handles Me.Activated
        MainModule.SetCueText(PasswordTextBox, "Giriş parolası")
        ' The last line of the label depends on whether the selected user already has a stored
        ' password.
        PasswordLabel.Text = "Parola" & vbNewLine & "(bu parola e-Devlet parolanızı kast etmez. Bu uygulamayı açabilmek için gerekli olan paroladır)" & vbNewLine &
            IIf(UsernameTextBoxPass.Items(UsernameTextBox.SelectedIndex).ToString.Trim = "", "Yeni bir parola belirleyin ya da boş bırakın", "Parolanızı giriniz")
        MyToolTip.SetToolTip(LinkLabel1, "Parolanızı sıfırlamak ve değiştirmek için e-devlet şifreniz ile teyit işlemi yapmalısınız.")
    End Sub
End Class
