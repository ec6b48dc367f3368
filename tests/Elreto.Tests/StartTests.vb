''' <summary>
''' Checks the three results of CheckTC (valid, wrong rule, wrong length), and the users window's
''' error text and empty grid when the central server can't be reached.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub CheckTC_AcceptsValidNumberAndNamesTheBrokenRule()
        Assert.Equal("", MainModule.CheckTC("12345678950"))
        ' Only the last digit differs from the valid number, so the length passes and the rule
        ' message comes back.
        Assert.Equal("T.C. Kimlik numarası gerekli kurallara uymuyor.", MainModule.CheckTC("12345678951"))
        Assert.Equal("T.C. Kimlik numarası 11 haneli olmalıdır.", MainModule.CheckTC("1234567895"))
    End Sub

    <Fact>
    Public Sub UsersFrm_SaysWhyWhenTheCentralServerCannotBeReached()
        Using frm As New UsersFrm
            frm.Show()
            frm.Button3.PerformClick()
            Assert.StartsWith("Kullanıcılar alınamadı: ", frm.Label1.Text)
            ' The text must be longer than the prefix, so a reason follows it.
            Assert.True(frm.Label1.Text.Length > "Kullanıcılar alınamadı: ".Length)
            Assert.Equal(0, frm.DataGridView1.Rows.Count)
        End Using
    End Sub

End Class
