' Turns text the user selects in TxtBilgi into field values for the selected party row of
' TarafList, and handles refreshing and removing files in DosyaList. Each Save function follows
' the same path: it cleans and checks the text, asks before overwriting a different stored value,
' and writes the cell in the grid. It then updates the matching Taraf record through the shared
' Connection and redraws the row. The context-menu handlers pass the trimmed selection and
' TarafList.SelectedRow into these functions, and BilgiMenu_Opening decides whether the menu may
' open. Removing a file deletes its Dosya, Talep and Taraf records and then reloads the list for
' the same tcme.
Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Cleans a mother's name, then checks it, confirms it, stores it and returns it. It returns
    ''' Nothing if a character is rejected or the user declines. lRow counts from 1, since the grid
    ''' is indexed with lRow - 1.
    ''' </summary>
    Private Function SaveAna(bilgi As String, lRow As String, Optional IsShowMessage As Boolean = True) As String
        ' On Error Resume Next skips any failing step and runs the next one. If the database
        ' update fails, the grid still keeps the new value and ReDraw still runs.
        On Error Resume Next
        While InStr(1, bilgi, "  ") > 0 Or InStr(1, bilgi, "'den", vbTextCompare) > 0 Or InStr(1, bilgi, "'dan", vbTextCompare) > 0 Or InStr(1, bilgi, "' den", vbTextCompare) > 0 Or InStr(1, bilgi, "' dan", vbTextCompare) > 0 Or InStr(1, bilgi, "oğlu", vbTextCompare) > 0 Or InStr(1, bilgi, "kızı", vbTextCompare) > 0 Or InStr(1, bilgi, "<apos>", vbTextCompare) > 0
            ' The loop is needed because "<apos>" is replaced last in each pass. "Ali<apos>den"
            ' becomes "Ali'den" on the first pass, and the second pass strips "'den" to leave
            ' "Ali". Suffixes such as "oğlu" and "kızı" are removed the same way.
            bilgi = ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(bilgi, "  ", " ", 1, -1, vbTextCompare), "' den", "", 1, -1, vbTextCompare), "' dan", "", 1, -1, vbTextCompare), "'den", "", 1, -1, vbTextCompare), "'dan", "", 1, -1, vbTextCompare), "oğlu", "", 1, -1, vbTextCompare), "kızı", "", 1, -1, vbTextCompare), "<apos>", "'", 1, -1, vbTextCompare).Trim
        End While
        ' An apostrophe that survives the loop cuts the name at that point. For example,
        ' "Ayşe'nin" keeps only "Ayşe".
        If InStr(1, bilgi, "'") > 0 Then bilgi = ReplaceStr(Strings.Left(bilgi, InStr(1, bilgi, "'") - 1), "'", "", 1, -1, vbTextCompare).Trim
        bilgi = UpperText(bilgi, False)
        bilgi = bilgi.Trim

        ' Every character must be in HarflerTR and not in Rakamlar. One bad character rejects the
        ' whole value before anything is written.
        For i As Integer = 1 To Len(bilgi)
            If InStr(1, HarflerTR, Mid(bilgi, i, 1)) <= 0 Or InStr(1, Rakamlar, Mid(bilgi, i, 1)) > 0 Then
                If IsShowMessage Then MsgBox("Geçersiz isim.", vbOKOnly, "Elreto Uzlaştırmacı Uygulaması")
                Exit Function
            End If
        Next

        ' The stored name also goes through UpperText, so a difference only in letter case does
        ' not prompt. A blank cell is overwritten silently, and when IsShowMessage is False no
        ' question is asked.
        If TarafList.ListObject.Rows(lRow - 1).Cells("ana").Value.ToString.Trim <> "" And UpperText(TarafList.ListObject.Rows(lRow - 1).Cells("ana").Value.ToString, False) <> bilgi Then
            If IsShowMessage Then
                Dim Result = MsgBox("Seçili tarafın Ana Adı '" & bilgi & "' olarak değiştirilecek. Emin misiniz?", vbYesNo + vbQuestion, "Elreto Uzlaştırmacı Uygulaması")
                If Result <> vbYes Then Exit Function
            End If
        End If
        ' The grid cell is set before the update. The tcme, dosyaId and guncelKisiKurumNo key
        ' cells of this same row then pick the single Taraf record to change.
        TarafList.ListObject.Rows(lRow - 1).Cells("ana").Value = bilgi

        Using Command As SQLite.SQLiteCommand = New SQLite.SQLiteCommand
            Command.Connection = Connection
            Command.CommandType = CommandType.Text
            ' The values are passed as parameters, so the selected text never becomes part of the
            ' SQL text. Each key value is trimmed as it is read from the grid.
            Command.CommandText = "update Taraf set ana=@value where tcme=@tcme and dosyaId=@dosyaId and guncelKisiKurumNo=@kurumNo"
            Command.Parameters.AddWithValue("@value", bilgi)
            Command.Parameters.AddWithValue("@tcme", TarafList.ListObject.Rows(lRow - 1).Cells("tcme").Value.ToString.Trim)
            Command.Parameters.AddWithValue("@dosyaId", TarafList.ListObject.Rows(lRow - 1).Cells("dosyaId").Value.ToString.Trim)
            Command.Parameters.AddWithValue("@kurumNo", TarafList.ListObject.Rows(lRow - 1).Cells("guncelKisiKurumNo").Value.ToString.Trim)
            Command.ExecuteNonQuery()
        End Using

        TarafList.ReDraw(lRow, True)
        Return bilgi
    End Function
    ''' <summary>
    ''' Takes a birth date from free text, using the same confirm, grid, database and redraw steps
    ''' as SaveAna. It returns Nothing when the text is rejected or declined.
    ''' </summary>
    Private Function SaveDoğumTarihi(bilgi As String, lRow As String, Optional IsShowMessage As Boolean = True) As String
        On Error Resume Next
        Dim NewBilgi = ""

        For i As Integer = 1 To Len(bilgi)
            If InStr(1, Rakamlar, Mid(bilgi, i, 1), vbTextCompare) > 0 Or Mid(bilgi, i, 1) = "." Or Mid(bilgi, i, 1) = "-" Or Mid(bilgi, i, 1) = "/" Then
                NewBilgi += Mid(bilgi, i, 1)
            End If
        Next
        ' Words or a label around the date are dropped: the text from the first to the last digit
        ' is kept, so letters inside the date are still rejected below.
        If bilgi.IndexOfAny(Rakamlar.ToCharArray) >= 0 Then bilgi = bilgi.Substring(bilgi.IndexOfAny(Rakamlar.ToCharArray), bilgi.LastIndexOfAny(Rakamlar.ToCharArray) - bilgi.IndexOfAny(Rakamlar.ToCharArray) + 1)

        ' Slashes and dashes become dots and double spaces shrink, repeating until none remain.
        ' For example, "01/02-1990" becomes "01.02.1990".
        While InStr(1, bilgi, "  ") > 0 Or InStr(1, bilgi, "/") > 0 Or InStr(1, bilgi, "-") > 0 Or InStr(1, bilgi, "<apos>", vbTextCompare) > 0
            bilgi = ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(bilgi, "  ", " ", 1, -1, vbTextCompare), "/", ".", 1, -1, vbTextCompare), "-", ".", 1, -1, vbTextCompare), "<apos>", "'", 1, -1, vbTextCompare).Trim
        End While

        ' Single spaces left after the loop also become dots, so "01  02 1990" ends as
        ' "01.02.1990".
        bilgi = ReplaceStr(bilgi, " ", ".", 1, -1, vbTextCompare).Trim
        bilgi = bilgi.Trim

        For i As Integer = 1 To Len(bilgi)
            ' Only digits and dots may remain. Any mix of them passes this check, for example
            ' "1990" or "1.2.3".
            If InStr(1, HarflerTR, Mid(bilgi, i, 1)) > 0 Or (InStr(1, Rakamlar, Mid(bilgi, i, 1)) <= 0 And Mid(bilgi, i, 1) <> ".") Then
                If IsShowMessage Then MsgBox("Geçersiz tarih.", vbOKOnly, "Elreto Uzlaştırmacı Uygulaması")
                Exit Function
            End If
        Next
        ' A stored date of "31.12.3000" is treated like a blank cell and is overwritten without
        ' asking. Any other non-blank, different date prompts when messages are on.
        If TarafList.ListObject.Rows(lRow - 1).Cells("doğumtarihi").Value.ToString.Trim <> "" And TarafList.ListObject.Rows(lRow - 1).Cells("doğumtarihi").Value.ToString.Trim <> "31.12.3000" And TarafList.ListObject.Rows(lRow - 1).Cells("doğumtarihi").Value <> bilgi Then
            If IsShowMessage Then
                Dim result = MsgBox("Seçili tarafın Doğum Tarihi '" & bilgi & "' olarak değiştirilecek. Emin misiniz?", vbYesNo + vbQuestion, "Elreto Uzlaştırmacı Uygulaması")
                If result <> vbYes Then Exit Function
            End If
        End If
        TarafList.ListObject.Rows(lRow - 1).Cells("doğumtarihi").Value = bilgi

        Using Command As SQLite.SQLiteCommand = New SQLite.SQLiteCommand
            Command.Connection = Connection
            Command.CommandType = CommandType.Text
            Command.CommandText = "update Taraf set doğumtarihi=@value where tcme=@tcme and dosyaId=@dosyaId and guncelKisiKurumNo=@kurumNo"
            Command.Parameters.AddWithValue("@value", bilgi)
            Command.Parameters.AddWithValue("@tcme", TarafList.ListObject.Rows(lRow - 1).Cells("tcme").Value.ToString.Trim)
            Command.Parameters.AddWithValue("@dosyaId", TarafList.ListObject.Rows(lRow - 1).Cells("dosyaId").Value.ToString.Trim)
            Command.Parameters.AddWithValue("@kurumNo", TarafList.ListObject.Rows(lRow - 1).Cells("guncelKisiKurumNo").Value.ToString.Trim)
            Command.ExecuteNonQuery()
        End Using

        TarafList.ReDraw(lRow, True)
        Return bilgi
    End Function
    ''' <summary>
    ''' Cleans and stores a birthplace with the same checks as a name. It does not remove "'den" or
    ''' "oğlu"-type suffixes and does not cut at an apostrophe.
    ''' </summary>
    Private Function SaveDoğumYeri(bilgi As String, lRow As String, Optional IsShowMessage As Boolean = True) As String
        On Error Resume Next
        While InStr(1, bilgi, "  ") > 0 Or InStr(1, bilgi, "<apos>", vbTextCompare) > 0
            bilgi = ReplaceStr(ReplaceStr(bilgi, "  ", " ", 1, -1, vbTextCompare), "<apos>", "'", 1, -1, vbTextCompare).Trim
        End While

        bilgi = UpperText(bilgi, False)
        bilgi = bilgi.Trim

        For i As Integer = 1 To Len(bilgi)
            If InStr(1, HarflerTR, Mid(bilgi, i, 1)) <= 0 Or InStr(1, Rakamlar, Mid(bilgi, i, 1)) > 0 Then
                If IsShowMessage Then MsgBox("Geçersiz isim.", vbOKOnly, "Elreto Uzlaştırmacı Uygulaması")
                Exit Function
            End If
        Next
        ' Unlike SaveAna, the stored place is compared only after trimming, not after UpperText. A
        ' stored value that differs from the input only in letter case still prompts.
        If TarafList.ListObject.Rows(lRow - 1).Cells("doğumyeri").Value.ToString.Trim <> "" And TarafList.ListObject.Rows(lRow - 1).Cells("doğumyeri").Value.ToString.Trim <> bilgi Then
            If IsShowMessage Then
                Dim result = MsgBox("Seçili tarafın Doğum Yeri '" & bilgi & "' olarak değiştirilecek. Emin misiniz?", vbYesNo + vbQuestion, "Elreto Uzlaştırmacı Uygulaması")
                If result <> vbYes Then Exit Function
            End If
        End If
        TarafList.ListObject.Rows(lRow - 1).Cells("doğumyeri").Value = bilgi

        Using Command As SQLite.SQLiteCommand = New SQLite.SQLiteCommand
            Command.Connection = Connection
            Command.CommandType = CommandType.Text
            Command.CommandText = "update Taraf set doğumyeri=@value where tcme=@tcme and dosyaId=@dosyaId and guncelKisiKurumNo=@kurumNo"
            Command.Parameters.AddWithValue("@value", bilgi)
            Command.Parameters.AddWithValue("@tcme", TarafList.ListObject.Rows(lRow - 1).Cells("tcme").Value.ToString.Trim)
            Command.Parameters.AddWithValue("@dosyaId", TarafList.ListObject.Rows(lRow - 1).Cells("dosyaId").Value.ToString.Trim)
            Command.Parameters.AddWithValue("@kurumNo", TarafList.ListObject.Rows(lRow - 1).Cells("guncelKisiKurumNo").Value.ToString.Trim)
            Command.ExecuteNonQuery()
        End Using

        TarafList.ReDraw(lRow, True)
        Return bilgi
    End Function
    ''' <summary>
    ''' Adds the selection as the newest entry of the address history in adresyeni. It has no
    ''' character check and no confirmation, and it returns the whole combined history string.
    ''' </summary>
    Private Function SaveAdres(bilgi As String, lRow As String, Optional IsShowMessage As Boolean = True) As String
        On Error Resume Next
        While InStr(1, bilgi, "  ") > 0 Or InStr(1, bilgi, " / ") > 0 Or InStr(1, bilgi, "/ ") > 0 Or InStr(1, bilgi, " /") > 0 Or InStr(1, bilgi, "<apos>", vbTextCompare) > 0
            ' Spaces around slashes are removed, so "No: 5 / 3" becomes "No: 5/3".
            bilgi = ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(bilgi, "  ", " ", 1, -1, vbTextCompare), " / ", "/", 1, -1, vbTextCompare), "/ ", "/", 1, -1, vbTextCompare), " /", "/", 1, -1, vbTextCompare), "<apos>", "'", 1, -1, vbTextCompare).Trim
        End While
        Dim xAdres = TarafList.ListObject.Rows(lRow - 1).Cells("adresyeni").Value.ToString.Trim
        ' An entry is a label and an address joined by "<#>", and entries are joined by "<~>" with
        ' the newest first. With an existing "X<#>Y", the result is "Eklenen Adres<#>No:
        ' 5/3<~>X<#>Y".
        xAdres = "Eklenen Adres<#>" & bilgi.Trim & IIf(xAdres <> "", "<~>", "") & xAdres
        ' The loop collapses doubled markers and turns every apostrophe into a space, including
        ' one just made from "<apos>". It yields to the UI on each pass and stops early once
        ' bCancel is True.
        While (InStr(1, xAdres, "<#><#>") > 0 Or InStr(1, xAdres, "<~><~>") > 0 Or InStr(1, xAdres, "'") > 0) And bCancel = False
            System.Windows.Forms.Application.DoEvents()
            xAdres = ReplaceStr(ReplaceStr(ReplaceStr(xAdres, "<#><#>", "<#>", 1, -1, vbTextCompare), "<~><~>", "<~>", 1, -1, vbTextCompare), "'", " ", 1, -1, vbTextCompare)

        End While
        TarafList.ListObject.Rows(lRow - 1).Cells("adresyeni").Value = xAdres
        Using Command As SQLite.SQLiteCommand = New SQLite.SQLiteCommand
            Command.Connection = Connection
            Command.CommandType = CommandType.Text
            Command.CommandText = "update Taraf set adresyeni=@value where tcme=@tcme and dosyaId=@dosyaId and guncelKisiKurumNo=@kurumNo"
            Command.Parameters.AddWithValue("@value", CStr(xAdres))
            Command.Parameters.AddWithValue("@tcme", TarafList.ListObject.Rows(lRow - 1).Cells("tcme").Value.ToString.Trim)
            Command.Parameters.AddWithValue("@dosyaId", TarafList.ListObject.Rows(lRow - 1).Cells("dosyaId").Value.ToString.Trim)
            Command.Parameters.AddWithValue("@kurumNo", TarafList.ListObject.Rows(lRow - 1).Cells("guncelKisiKurumNo").Value.ToString.Trim)
            Command.ExecuteNonQuery()
        End Using

        TarafList.ReDraw(lRow, True)
        Return xAdres
    End Function

    ''' <summary>
    ''' Each Bilgi menu handler sends the trimmed selection and the 1-based selected row, with
    ''' messages on. The return value is ignored.
    ''' </summary>
    Private Sub Mn_BilgiTC_Click(sender As Object, e As EventArgs) Handles Mn_BilgiTC.Click
        On Error Resume Next
        SaveTC(TxtBilgi.SelectedText.Trim, TarafList.SelectedRow, True)
    End Sub

    Private Sub Mn_BilgiBaba_Click(sender As Object, e As EventArgs) Handles Mn_BilgiBaba.Click
        On Error Resume Next
        SaveBaba(TxtBilgi.SelectedText.Trim, TarafList.SelectedRow, True)
    End Sub

    Private Sub Mn_BilgiAna_Click(sender As Object, e As EventArgs) Handles Mn_BilgiAna.Click
        On Error Resume Next
        SaveAna(TxtBilgi.SelectedText.Trim, TarafList.SelectedRow, True)
    End Sub

    Private Sub Mn_BilgiTarih_Click(sender As Object, e As EventArgs) Handles Mn_BilgiTarih.Click
        On Error Resume Next
        SaveDoğumTarihi(TxtBilgi.SelectedText.Trim, TarafList.SelectedRow, True)
    End Sub

    Private Sub Mn_BilgiYer_Click(sender As Object, e As EventArgs) Handles Mn_BilgiYer.Click
        On Error Resume Next
        SaveDoğumYeri(TxtBilgi.SelectedText.Trim, TarafList.SelectedRow, True)
    End Sub

    Private Sub Mn_BilgiAdres_Click(sender As Object, e As EventArgs) Handles Mn_BilgiAdres.Click
        On Error Resume Next
        SaveAdres(TxtBilgi.SelectedText.Trim, TarafList.SelectedRow, True)
    End Sub

    Private Sub Mn_BilgiCopy_Click(sender As Object, e As EventArgs) Handles Mn_BilgiCopy.Click
        On Error Resume Next
        Clipboard.Clear()
        ' Clipboard.SetText rejects an empty string. BilgiMenu_Opening enables this item only when
        ' the trimmed selection is non-blank.
        Clipboard.SetText(TxtBilgi.SelectedText.Trim)
    End Sub
    Private Sub BilgiMenu_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles BilgiMenu.Opening
        On Error Resume Next
        ' Six items share this test; Mn_BilgiTC is not changed by this handler and keeps whatever
        ' state it already has.
        Mn_BilgiBaba.Enabled = TxtBilgi.SelectedText.Trim <> ""
        Mn_BilgiAna.Enabled = TxtBilgi.SelectedText.Trim <> ""
        Mn_BilgiTarih.Enabled = TxtBilgi.SelectedText.Trim <> ""
        Mn_BilgiYer.Enabled = TxtBilgi.SelectedText.Trim <> ""
        Mn_BilgiAdres.Enabled = TxtBilgi.SelectedText.Trim <> ""
        Mn_BilgiCopy.Enabled = TxtBilgi.SelectedText.Trim <> ""
        ' Because the six items use the same test, the menu is cancelled exactly when the trimmed
        ' selection is blank.
        If Not (Mn_BilgiBaba.Enabled Or Mn_BilgiAna.Enabled Or Mn_BilgiTarih.Enabled Or Mn_BilgiYer.Enabled Or Mn_BilgiAdres.Enabled Or Mn_BilgiCopy.Enabled) Then
            e.Cancel = True
        End If
    End Sub
    Private Sub Mn_DosyaRefresh_Click(sender As Object, e As EventArgs) Handles Mn_DosyaRefresh.Click

        ' This handler has no On Error Resume Next, so an exception from AddDosyaData is not
        ' suppressed here.
        AddDosyaData(txtTC.Text)

    End Sub

    Private Sub Mn_DosyaRemove_Click(sender As Object, e As EventArgs) Handles Mn_DosyaRemove.Click
        On Error Resume Next
        ' Only a file whose status reads exactly "İptal Edildi" can be removed. For any other
        ' status the handler returns with nothing deleted.
        If DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("uzlastirmaciDosyaDurumu").Value.ToString <> "İptal Edildi" Then
            Exit Sub
        End If

        ' The Dosya, Talep and Taraf records of this dosyaId are deleted by three separate
        ' commands. Under Resume Next, a failing delete is skipped and the rest still run.
        Using Command As SQLite.SQLiteCommand = New SQLite.SQLiteCommand
            Command.Connection = Connection
            Command.CommandType = CommandType.Text
            Command.CommandText = "DELETE FROM Dosya WHERE dosyaId = @dosyaId"
            Command.Parameters.AddWithValue("@dosyaId", DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("dosyaId").Value.ToString)
            Command.ExecuteNonQuery()
        End Using

        Using Command As SQLite.SQLiteCommand = New SQLite.SQLiteCommand
            Command.Connection = Connection
            Command.CommandType = CommandType.Text
            Command.CommandText = "DELETE FROM Talep WHERE dosyaId = @dosyaId"
            Command.Parameters.AddWithValue("@dosyaId", DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("dosyaId").Value.ToString)
            Command.ExecuteNonQuery()
        End Using

        Using Command As SQLite.SQLiteCommand = New SQLite.SQLiteCommand
            Command.Connection = Connection
            Command.CommandType = CommandType.Text
            Command.CommandText = "DELETE FROM Taraf WHERE dosyaId = @dosyaId"
            Command.Parameters.AddWithValue("@dosyaId", DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("dosyaId").Value.ToString)
            Command.ExecuteNonQuery()
        End Using

        ' The tcme is read from the grid after the deletes. The row still holds it because the
        ' grid changes only when AddDosyaData reloads the list.
        AddDosyaData(DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("tcme").Value.ToString)

    End Sub
End Class
