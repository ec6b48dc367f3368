' Refreshes the cezaevi column of one party row in the SQLite Taraf table from data fetched by
' GetDataFromWeb, but only for a file that is listed in DosyaList and marked open. The file's row
' is found by tcme and dosyaId. The reply is left in ResponseTxt, its fields are read with
' DeğerBulCezaevi, and they are written back as one combined string. Timers are stopped at the
' start, and the Bitis label restarts them and clears OnProcess unless bCancel is set.
Imports System.ComponentModel
Imports System.Data.SQLite
Imports System.Runtime.InteropServices

Imports System.Web.HttpUtility

Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form


    Private Sub GüncelleTarafCezaevi(gTC As String, gDosyaID As String, gGuncelKisiKurumNo As String, Optional gListing As Boolean = True)
        ' Failing statements, such as CDate on an unparsable date, are skipped instead of raising,
        ' so Err.Clear before each query makes Err.Number describe that query alone.
        On Error Resume Next
        Dim ControlOK As Boolean = False
        OnProcess = True
        Dim timerState = StopTimers()
        bCancelLoad = False
        btnGüncelle.Text = "İptal"
        Dim RowIndex = -1
        If isConnected = False Or IsI = False Then
            GoTo Bitis
        End If

        ' DoEvents inside the search lets the UI set bCancel or CancelSelectedIndex, which
        ' abandons the search mid-loop.
        For i As Integer = 0 To DosyaList.ListObject.Rows.Count - 1
            Application.DoEvents()
            If bCancel Or CancelSelectedIndex Then GoTo Bitis
            If (Convert.ToString(DosyaList.ListObject.Rows(i).Cells("tcme").Value) = gTC) And (Convert.ToString(DosyaList.ListObject.Rows(i).Cells("dosyaId").Value) = gDosyaID) Then
                RowIndex = i
                Exit For
            End If
        Next
        If RowIndex < 0 Then GoTo Bitis
        ' UCase makes the "AÇIK" check ignore the case of dosyaDurumu.
        If Not UCase(DosyaList.ListObject.Rows(RowIndex).Cells("dosyaDurumu").Value) = "AÇIK" Then GoTo Bitis
        GetDataFromWeb(GetDataType.TarafCezaevi, gDosyaID, gGuncelKisiKurumNo, "")
        ' A "NODATA" reply blanks cezaevi for the party and then leaves through Bitis.
        If ResponseTxt.ToString.Trim = "NODATA" Then
            Dim Cmd As SQLiteCommand
            Cmd = New SQLiteCommand
            Cmd.Connection = Connection
            Cmd.CommandType = CommandType.Text
            Command = Cmd
            Command.CommandText = "update Taraf set cezaevi='' where tcme=@tcme and dosyaId=@dosyaId and guncelKisiKurumNo=@guncelKisiKurumNo"
            Command.Parameters.AddWithValue("@tcme", gTC)
            Command.Parameters.AddWithValue("@dosyaId", gDosyaID)
            Command.Parameters.AddWithValue("@guncelKisiKurumNo", gGuncelKisiKurumNo)
            Err.Clear()
            Dim SQLRdrGN = Command.ExecuteNonQuery()
            If Err.Number = 0 Then
                ControlOK = True
            End If
            Command.Dispose()
        End If
        If ResponseTxt.ToString.Trim = "NODATA" Or ResponseTxt.ToString.Trim = "CANCEL" Then GoTo Bitis
        If bCancelLoad Then GoTo Bitis
        ' Double quotes are removed so DeğerBulCezaevi sees bare key: value text.
        ResponseTxt = ReplaceStr(ResponseTxt, Chr(34), "", 1, -1, CompareMethod.Text)

        Dim cezaevi = "" 'cezaevi:
        cezaevi = DeğerBulCezaevi(ResponseTxt, "cezaevi:", "")

        Dim girisTarihiStr = "" 'girisTarihiStr:
        girisTarihiStr = DeğerBulCezaevi(ResponseTxt, "girisTarihiStr:", "")

        Dim a As Integer
        ' Each pass halves runs of spaces (4 spaces become 2, then 1), so ten passes collapse any
        ' run up to 1024 spaces before CDate parses the value.
        For a = 1 To 10
            girisTarihiStr = ReplaceStr(girisTarihiStr, "  ", " ", 1, -1, CompareMethod.Text).Trim

        Next
        Dim tarGun As String = CDate(girisTarihiStr).Day.ToString.PadLeft(2, "0")
        Dim tarAy As String = CDate(girisTarihiStr).Month.ToString.PadLeft(2, "0")
        Dim tarYil As String = CDate(girisTarihiStr).Year.ToString
        Dim tarSaat As String = CDate(girisTarihiStr).Hour.ToString.PadLeft(2, "0")
        Dim tarDakika As String = CDate(girisTarihiStr).Minute.ToString.PadLeft(2, "0")
        Dim tarSaniye As String = CDate(girisTarihiStr).Second.ToString.PadLeft(2, "0")
        Dim girisTarihi As String = ""
        ' Gives a dd.MM.yyyy string; day 5 of month 3 becomes "05.03." followed by the year.
        girisTarihi = tarGun & "." & tarAy & "." & tarYil
        Dim TumVeri = ""

        Dim kisiDurum = DeğerBulCezaevi(ResponseTxt, "kisiDurum:", "")

        ' If kisiDurum is empty, TumVeri stays "" and the update below blanks cezaevi.
        If Not kisiDurum = "" Then TumVeri = cezaevi & "<#>" & girisTarihi & "<#>" & kisiDurum




        Dim Cmd5 As SQLiteCommand
        Cmd5 = New SQLiteCommand
        Cmd5.Connection = Connection
        Cmd5.CommandType = CommandType.Text
        Command = Cmd5
        Command.CommandText = "update Taraf set cezaevi=@cezaevi where tcme=@tcme and dosyaId=@dosyaId and guncelKisiKurumNo=@guncelKisiKurumNo"
        Command.Parameters.AddWithValue("@cezaevi", TumVeri)
        Command.Parameters.AddWithValue("@tcme", gTC)
        Command.Parameters.AddWithValue("@dosyaId", gDosyaID)
        Command.Parameters.AddWithValue("@guncelKisiKurumNo", gGuncelKisiKurumNo)
        Err.Clear()
        Dim SQLRdrGN5 = Command.ExecuteNonQuery()
        If Err.Number = 0 Then
            ControlOK = True
        Else
            Dim ErrExist As String = ""
            WriteLog(Err, ErrExist & IIf(ErrExist <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(ErrExist <> "", ")", ""), "")
            MsgBox("Veriler yüklenirken bir hata oluştu." & vbCrLf & vbCrLf & Err.Description, vbOKOnly, "Elreto Uzlaştırmacı Uygulaması")
        End If
        Command.Dispose()
Bitis:
        bCancelLoad = False
        btnGüncelle.Text = "Güncelle"
        If bCancel Then Exit Sub
        ' SelectedRow is indexed minus one, so it is treated as one-based; party data reloads only
        ' if the selection still shows this dosyaId.
        If ControlOK And gListing And DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("dosyaId").Value.ToString.Trim = gDosyaID Then
            AddTarafData(gTC, gDosyaID)
        End If

        OnProcess = False
        StartTimers(timerState)
    End Sub

End Class
