''' <summary>
''' The administrator's list of the users (kod rows) that the central server holds. Tag may name
''' one kod, whose row is then selected; FirstOpen is cleared to make the next activation reload.
''' </summary>
Public Class UsersFrm

    Public FirstOpen As Boolean = False

    Private Sub UsersFrm_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        If FirstOpen Then Exit Sub
        FirstOpen = True
        Button3.PerformClick()
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        On Error Resume Next
        Dim MyResultvar As RESULTAREO = GetResultFromElreto("get", "select * from kod order by isim, sicil, kod", "csv", False)
        DataGridView1.Rows.Clear()
        DataGridView1.Columns.Clear()
        If MyResultvar.Status = False Then
            Label1.Text = "Kullanıcılar alınamadı: " & MyResultvar.ErrDescription
            Exit Sub
        End If
        m_rdRows = Split(MyResultvar.Result, vbCrLf)
        For Each field As String In Split(m_rdRows(0), ";")
            DataGridView1.Columns.Add(field.Trim, field.Trim)
        Next
        For i As Integer = 1 To m_rdRows.GetUpperBound(0)
            If m_rdRows(i).Trim = "" Then Continue For
            Dim n As Integer = DataGridView1.Rows.Add(Split(m_rdRows(i), ";"))
            If Me.Tag IsNot Nothing AndAlso rdElreto(i, "kod").Trim = Me.Tag.ToString.Trim Then DataGridView1.CurrentCell = DataGridView1.Rows(n).Cells(0)
        Next
        Label1.Text = (DataGridView1.Rows.Count) & " kullanıcı"
    End Sub

End Class
