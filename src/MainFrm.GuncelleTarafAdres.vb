' Refreshes the stored address of one Taraf row for an open file. It finds the list row matching
' the given tcme and dosyaId, fetches address records from the web, and drops any record that
' mentions "Elektronik Tebligat Adresi". It turns the remaining JSON into "~"-separated lines,
' joins them into one address string and writes that string to Taraf.adres. Timers are stopped at
' the start, and every exit jumps to GM, which disposes the command and resets the button text.
Imports System.ComponentModel
Imports System.Data.SQLite
Imports System.Reflection
Imports Elreto.MainModule
Partial Class MainFrm
    Inherits System.Windows.Forms.Form


    Private Sub GüncelleTarafAdres(gTC As String, gDosyaID As String, gGuncelKisiKurumNo As String, Optional gListing As Boolean = True)
        ' Errors do not stop execution. Err is cleared just before ExecuteNonQuery, so only a
        ' failure of the update is reported.
        On Error Resume Next
        Dim isd As Boolean = False
        OnProcess = True
        Dim mTm As Object
        mTm = StopTimers()
        bCancelLoad = False
        btnGüncelle.Text = "İptal"
        Dim gIndx As Integer = -1
        If Not isConnected Or Not IsI Then GoTo GM

        ' Linear search needing both tcme and dosyaId to match. DoEvents keeps the UI responsive
        ' so the cancel flags can be seen mid-loop.
        For mLop = 0 To DosyaList.ListObject.Rows.Count - 1
            Application.DoEvents()
            If bCancel Or CancelSelectedIndex Then
                GoTo GM
            End If
            If Convert.ToString(DosyaList.ListObject.Rows(mLop).Cells("tcme").Value) = gTC And Convert.ToString(DosyaList.ListObject.Rows(mLop).Cells("dosyaId").Value) = gDosyaID Then
                gIndx = mLop
                Exit For
            End If
        Next
        If gIndx < 0 Then
            GoTo GM
        End If


        ' Only files whose upper-cased status is "AÇIK" are updated.
        If UCase(DosyaList.ListObject.Rows(CInt(gIndx)).Cells("dosyaDurumu").Value) <> "AÇIK" Then
            GoTo GM
        End If

        Dim newCommand As New SQLiteCommand()
        newCommand.Connection = Connection
        newCommand.CommandType = CommandType.Text
        Command = newCommand


        GetDataFromWeb(GetDataType.TarafAdres, gDosyaID, gGuncelKisiKurumNo, "")
        If ResponseTxt.ToString.Trim = "NODATA" Or ResponseTxt.ToString.Trim = "CANCEL" Then GoTo GM
        If bCancelLoad Then GoTo GM
        Dim VR As String = ""
        ' Brackets are removed and the text is split on "}". For example, "[{a},{b}]" splits into
        ' "{a", ",{b" and "". The loop skips the empty last piece and rebuilds "{a}" and "{b}".
        Dim objS() As String = Split(Replace(Replace(ResponseTxt, "[", ""), "]", ""), "}")
        For mLop = objS.GetLowerBound(0) To objS.GetUpperBound(0) - 1
            Dim Obj As String = ""
            Obj = Replace(Replace(objS(mLop), ",{", "{"), "},", "}") + "}"
            If Obj <> "" And InStr(1, Obj, "Elektronik Tebligat Adresi", vbTextCompare) <= 0 Then
                VR = VR & IIf(VR <> "", ",", "") & Obj
            End If
        Next
        ' If every object was filtered out, ResponseTxt keeps the unfiltered text.
        If VR.ToString.Trim <> "" Then
            VR = "[" & VR & "]"
            ResponseTxt = VR.ToString()
        End If

        Dim jsn() = JSonToCSV(ResponseTxt, "~").Split(vbCrLf)
        VR = ""
        ' Index 0 holds the CSV header, so data lines start at 1. Fields 1 to 6 are read by
        ' position.
        For i = 1 To jsn.GetUpperBound(0)
            Dim il As Integer = 0
            Dim ilce As Integer = 0
            Dim ilceAdi As String = ""
            Dim CariAdres As String = ""
            CariAdres = jsn(i).Split("~")(1).Trim
            Dim mAdres As String = ""
            mAdres = UpperText(jsn(i).Split("~")(2).Trim, True)
            Dim mIl As String = jsn(i).Split("~")(3).Trim
            il = CInt(mIl)
            Dim mIlceKod As String = ""
            mIlceKod = jsn(i).Split("~")(4).Trim
            ilce = CInt(mIlceKod)
            Dim mAdresKimlik As String = jsn(i).Split("~")(5).Trim
            Dim mIlceKimlik As String = jsn(i).Split("~")(6).Trim
            If CariAdres <> "" And mAdres <> "" Then
                ' Resolves the district name from the numeric il and ilce codes. When there is no
                ' match, fields 6 and 5 are joined with "/" instead.
                For Each mzI As ILILCE In IlIlceler
                    If mzI.ilkod = il And mzI.ilcekod = ilce Then
                        ilceAdi = mzI.ilceil
                        Exit For
                    End If
                Next
                If ilceAdi = "" Then
                    ilceAdi = mIlceKimlik & "/" & mAdresKimlik
                End If
                ' "<~>" separates addresses and "<#>" separates CariAdres from the address text.
                ' Apostrophes become spaces.
                VR = VR & IIf(VR <> "", "<~>", "") & CariAdres & "<#>" & ReplaceStr(mAdres, "'", " ", 1, -1, CompareMethod.Text) & IIf(ilceAdi <> "", " " & ilceAdi, "")
            End If
        Next
        If VR <> "" Then
            ' Repeats until no doubled separator remains, since a single pass can leave new pairs,
            ' or until bCancel is set.
            While (InStr(1, VR, "<#><#>") > 0 Or InStr(1, VR, "<~><~>") > 0) And Not bCancel
                Application.DoEvents()
                VR = ReplaceStr(ReplaceStr(VR, "<#><#>", "<#>", 1, -1, CompareMethod.Text), "<~><~>", "<~>", 1, -1, CompareMethod.Text)
            End While
            Command.Cancel()

            ' The update is keyed on tcme, dosyaId and guncelKisiKurumNo together.
            Command.CommandText = "update Taraf set adres=@adres where tcme=@tcme and dosyaId=@dosyaId and guncelKisiKurumNo=@guncelKisiKurumNo"
            Command.Parameters.AddWithValue("@adres", VR)
            Command.Parameters.AddWithValue("@tcme", gTC)
            Command.Parameters.AddWithValue("@dosyaId", gDosyaID)
            Command.Parameters.AddWithValue("@guncelKisiKurumNo", gGuncelKisiKurumNo)
            Err.Clear()
            Dim nn = Command.ExecuteNonQuery()
            If Err.Number <> 0 Then
                Dim mErrDtl As String = ""
                WriteLog(Err, mErrDtl & IIf(mErrDtl <> "", "(", "") & MethodBase.GetCurrentMethod.Name & IIf(mErrDtl <> "", ")", ""), "")
                MsgBox("Veriler yüklenirken bir hata oluştu." & vbCrLf & vbCrLf & Err.Description, MsgBoxStyle.OkOnly, "Elreto Uzlaştırmacı Uygulaması")
            Else
                isd = True
            End If
        End If

GM:
        If newCommand IsNot Nothing Then newCommand.Dispose()
        bCancelLoad = False
        btnGüncelle.Text = "Güncelle"
        ' On cancel, OnProcess stays True and the timers are not restarted.
        If bCancel Then Exit Sub
        ' SelectedRow is treated as 1-based. The party data is reloaded only after a successful
        ' update while that same dosyaId is still selected.
        If isd And gListing And DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("dosyaId").Value.ToString.Trim = gDosyaID Then
            AddTarafData(gTC, gDosyaID)
        End If
        OnProcess = False

        StartTimers(mTm)
    End Sub

End Class
