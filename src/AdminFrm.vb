''' <summary>
''' Edits the administrator credentials: the boxes are filled from the shared AdminUsername and
''' AdminPassword once per opening, and saving writes both to ugeneral, then updates those shared
''' values and closes.
''' </summary>
Public Class AdminFrm

    Private CredentialsShown As Boolean

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click

        Me.Close()

    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click

        On Error Resume Next

        Dim MyResultvar As New RESULTAREO

        ' Doubling single quotes keeps an apostrophe in either value from ending the SQL string
        ' literal.
        MyResultvar = GetResultFromElreto("set", "update ugeneral set adminusername='" & Replace(Me.TextBox1.Text, "'", "''") & "', adminpassword='" & Replace(Me.TextBox2.Text, "'", "''") & "'", "csv", False)
        If MyResultvar.Status = False Then
            MsgBox("Yetkili kullanıcı adı kaydedilirken hata oluştu." + vbCrLf + vbCrLf + Err.Description, vbInformation + vbOKOnly, "Elreto Uzlaştırmacı Uygulaması")
            Me.TextBox1.Focus()
            Exit Sub
        End If

        ' The shared values change only after the database update reports success.
        AdminUsername = Me.TextBox1.Text
        AdminPassword = Me.TextBox2.Text

        Me.Close()

    End Sub

    Private Sub AdminFrm_Activated(sender As Object, e As EventArgs) Handles Me.Activated

        On Error Resume Next

        ' Activated fires on every refocus, so this flag, reset in FormClosed, keeps refocusing
        ' from overwriting typed edits.
        If Not CredentialsShown Then
            Me.TextBox1.Text = AdminUsername
            Me.TextBox2.Text = AdminPassword
            CredentialsShown = True
        End If
        Me.TextBox1.Focus()

    End Sub

    Private Sub AdminFrm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed

        CredentialsShown = False

    End Sub
End Class
