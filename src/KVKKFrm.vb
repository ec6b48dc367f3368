''' <summary>
''' Serves two modes chosen by Tag, which must be set before Load runs. In consent mode, Load shows
''' the RTF text KVKKmetni and locks the checkbox when the kvkk file already starts with "yes".
''' Button1 then writes or deletes that file and sets KVKKOnay. With Tag "MyChanges", the form shows
''' the MyChanges text, and the checkbox writes a nonew marker file. Errors are ignored and the form
''' still closes.
''' </summary>
Public Class KVKKFrm
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        On Error Resume Next
        If Me.Tag <> "MyChanges" Then
            ' A disabled checkbox means consent was already read from the file, so the file is
            ' left untouched.
            If CheckBox1.Enabled Then
                If CheckBox1.CheckState = CheckState.Checked Then
                    ' The leading "YES" is what Load checks later; the timestamp and shown text
                    ' follow.
                    IO.File.WriteAllText(AppPath & "\kvkk", "YES" & vbCrLf & vbCrLf & Now.ToString & vbCrLf & vbCrLf & RichTextBox1.Text)
                    KVKKOnay = True
                    Me.DialogResult = DialogResult.Yes
                Else
                    ' Unchecking withdraws consent by deleting the saved file.
                    IO.File.Delete(AppPath & "\kvkk")
                    KVKKOnay = False
                    Me.DialogResult = DialogResult.No
                End If
            Else
                KVKKOnay = True
            End If
        Else
            ' An empty file is written; only its existence is recorded here.
            If CheckBox1.CheckState = CheckState.Checked Then IO.File.WriteAllText(AppPath & "\nonew", "")
        End If

        Me.Close()
    End Sub

    Private Sub KVKKFrm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        On Error Resume Next
        If Me.Tag <> "MyChanges" Then
            RichTextBox1.ForeColor = Color.DarkBlue
            CheckBox1.Text = "Kişisel Verilerin Korunması Kanunu uyarınca" & vbCrLf & "aydınlatma metnini okudum, anladım ve onaylıyorum."
            CheckBox1.CheckState = CheckState.Unchecked
            CheckBox1.Enabled = True
            If IO.File.Exists(AppPath & "\kvkk") Then
                Dim filetext As Object = ""
                filetext = IO.File.ReadAllText(AppPath & "\kvkk").Trim
                ' The comparison ignores case and looks only at the first three characters after
                ' trimming, so "YES" or "yes" both lock the checkbox as checked.
                If StrComp(Strings.Left(CStr(filetext), 3), "yes", CompareMethod.Text) = 0 Then
                    CheckBox1.CheckState = CheckState.Checked
                    CheckBox1.Enabled = False
                End If
            End If

            RichTextBox1.Rtf = InitModule.KVKKmetni
        Else
            Me.Text = "Yenilikler..."

            RichTextBox1.ForeColor = Color.DarkBlue
            RichTextBox1.Text = MyChanges

            CheckBox1.Text = "Bir daha gösterme."
            CheckBox1.CheckState = CheckState.Unchecked
            CheckBox1.Enabled = True
            CheckBox1.Visible = True
        End If
    End Sub


End Class
