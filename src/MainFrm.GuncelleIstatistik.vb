' Downloads one year's statistics for an ID number, pulls eight counters out of the reply, stores
' them in the SQLite Istatistik table and, if asked, lists them. While it runs it sets OnProcess,
' pauses the form's timers and shows a cancel caption on the update button, undoing these at the
' end. It shares ResponseTxt, bCancelLoad and the Command field with the rest of the form.
' CheckInStr is a separate helper that tests a text against groups of keywords, and the connect
' button goes to the portal only after a license check.
Imports System.Drawing.Drawing2D
Imports System.Reflection
Imports System.Security.Cryptography
Imports System.Threading.Thread
Imports System.Windows.Forms
Imports System.Windows.Forms.ListView
Imports FM
Imports OpenQA.Selenium
Imports OpenQA.Selenium.Chrome
Imports OpenQA.Selenium.Interactions
Imports OpenQA.Selenium.Support.UI

Imports System.Data.SQLite
Imports System.Web
Imports Spire.Pdf
Imports Spire.Pdf.Widget
Imports Spire.Pdf.Fields
Imports Spire.Pdf.General
Imports System.IO.Compression

Imports System.Management
Imports System.ComponentModel
Imports OpenQA.Selenium.DevTools
Imports OpenQA.Selenium.DevTools.V85.Debugger

Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

    Private Sub GüncelleIstatistik(ByVal gTC As String, Optional ByVal gYıl As Integer = 0, Optional ByVal gListing As Boolean = True)
        On Error Resume Next

        Dim sTimers As Object
        Dim sVal As Object
        Dim sCaption As Object
        Dim sCommand As SQLiteCommand
        Dim bSuccess As Boolean = False

        OnProcess = True
        ' A year of zero or below, including the default, becomes the current year, so passing -1
        ' asks for this year's data.
        If gYıl <= 0 Then gYıl = Now.Year

        ' The returned timer state is kept so StartTimers can restore exactly the timers that were
        ' running.
        sTimers = StopTimers()

        bCancelLoad = False
        btnGüncelle.Text = "İptal"

        If Not isConnected Or Not IsI Then
            GoTo Done
        End If

        GetDataFromWeb(GetDataType.Istatistik, "", "", gYıl.ToString)
        ' GetDataFromWeb leaves its reply in ResponseTxt; the markers NODATA and CANCEL mean there
        ' is nothing to parse.
        If ResponseTxt.ToString.Trim = "NODATA" Or ResponseTxt.ToString.Trim = "CANCEL" Then GoTo Done
        If bCancelLoad Then GoTo Done

        ' Double quotes are removed from the whole reply so the unquoted keys searched below can
        ' match it.
        ResponseTxt = ReplaceStr(ResponseTxt, Chr(34), "", 1, -1, CompareMethod.Text).Trim

        sVal = ""
        ' Each counter becomes one captioned line, and the eight lines are joined with CrLf into
        ' the single text stored in the veri column.
        sVal = DeğerBulIstatistik(ResponseTxt, "toplamDosyaSayisi:", "Toplam")
        sVal = sVal & ControlChars.CrLf & DeğerBulIstatistik(ResponseTxt, "kabulEttigiDosyaSayisi:", "Kabul Edilen")
        sVal = sVal & ControlChars.CrLf & DeğerBulIstatistik(ResponseTxt, "almadigiDosyaSayisi:", "Bürodan Alınmayan")
        sVal = sVal & ControlChars.CrLf & DeğerBulIstatistik(ResponseTxt, "gorevVazgecilenDosyaSayisi:", "Görevden Vazgeçilen")
        sVal = sVal & ControlChars.CrLf & DeğerBulIstatistik(ResponseTxt, "teslimEdilenDosyaSayisi:", "Teslim Edilen")
        sVal = sVal & ControlChars.CrLf & DeğerBulIstatistik(ResponseTxt, "aktifDosyaSayisi:", "Aktif")
        sVal = sVal & ControlChars.CrLf & DeğerBulIstatistik(ResponseTxt, "onayRedBekleyenDosyaSayisi:", "Onay/Red Bekleyen")
        sVal = sVal & ControlChars.CrLf & DeğerBulIstatistik(ResponseTxt, "onayAsamasindaDosyaSayisi:", "CBS Onay Aşamasında")

        If sVal <> "" Then
            sCommand = New SQLiteCommand
            sCommand.Connection = Connection
            sCommand.CommandType = CommandType.Text
            sCommand.Parameters.AddWithValue("@tcme", gTC)
            sCommand.Parameters.AddWithValue("@yil", gYıl)
            sCommand.Parameters.AddWithValue("@veri", sVal)
            ' The parameters are bound once and the command is shared through Command, so the
            ' update fallback reuses the same ID, year and text.
            Command = sCommand

            ' The insert is tried first; if it raises an error, that error is logged and the row
            ' for the same ID and year is updated instead.
            Command.CommandText = "insert into Istatistik (tcme, yıl, veri) values (@tcme, @yil, @veri)"

            Err.Clear()
            Dim recordsAffected As Object = Command.ExecuteNonQuery()

            If Err.Number Then
                sCaption = ""
                ' With an empty caption the log label is just the method name, with no brackets.
                WriteLog(Err, sCaption & IIf(sCaption <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(sCaption <> "", ")", ""), "")

                Command.CommandText = "update Istatistik set veri=@veri where tcme=@tcme and yıl=@yil"

                Err.Clear()
                recordsAffected = Command.ExecuteNonQuery()

                If Err.Number Then
                    sCaption = ""
                    WriteLog(Err, sCaption & IIf(sCaption <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(sCaption <> "", ")", ""), "")

                    ' The user is warned only when the update also fails; then bSuccess stays
                    ' False and nothing is listed.
                    MsgBox("Veriler yüklenirken bir hata oluştu." & ControlChars.CrLf & ControlChars.CrLf & Err.Description, MsgBoxStyle.OkOnly, "Elreto Uzlaştırmacı Uygulaması")
                Else
                    bSuccess = True
                End If
            Else
                bSuccess = True
            End If

            Command.Dispose()
        End If

Done:
        bCancelLoad = False
        btnGüncelle.Text = "Güncelle"

        If bCancel Then Exit Sub

        ' The stored data is shown only after a successful save and when the caller asked for
        ' listing.
        If bSuccess And gListing Then AddIstatistikData(gTC, gYıl)

EndSub:
        OnProcess = False
        StartTimers(sTimers)
    End Sub

    Private Function CheckInStr(ByVal checkStr As String, ByVal checkFind As String) As Boolean
        On Error Resume Next

        Dim sStr As String : sStr = ""
        Dim splt As Object

        Dim bCalis As Boolean : bCalis = False
        Dim bNotCalis As Boolean : bNotCalis = False
        Dim bDenemede As Boolean : bDenemede = False
        Dim bYasakGun As Boolean : bYasakGun = False

        splt = Nothing
        ' checkFind holds four groups split by "~", and each group holds terms split by "^". A
        ' group matches when every one of its terms occurs in checkStr, with case ignored.
        splt = Split(Split(checkFind, "~")(0), "^")
        If splt IsNot Nothing Then
            bCalis = True
            For Each sW In splt
                sStr = sW
                If InStr(1, checkStr, sStr, CompareMethod.Text) <= 0 Then
                    bCalis = False
                    Exit For
                End If
            Next
        End If

        splt = Nothing
        splt = Split(Split(checkFind, "~")(1), "^")
        If splt IsNot Nothing Then
            bNotCalis = True
            For Each sW In splt
                sStr = sW
                If InStr(1, checkStr, sStr, CompareMethod.Text) <= 0 Then
                    bNotCalis = False
                    Exit For
                End If
            Next
        End If

        splt = Nothing
        splt = Split(Split(checkFind, "~")(2), "^")
        If splt IsNot Nothing Then
            bDenemede = True
            For Each sW In splt
                sStr = sW
                If InStr(1, checkStr, sStr, CompareMethod.Text) <= 0 Then
                    bDenemede = False
                    Exit For
                End If
            Next
        End If

        splt = Nothing
        splt = Split(Split(checkFind, "~")(3), "^")
        If splt IsNot Nothing Then
            bYasakGun = True
            For Each sW In splt
                sStr = sW
                If InStr(1, checkStr, sStr, CompareMethod.Text) <= 0 Then
                    bYasakGun = False
                    Exit For
                End If
            Next
        End If

        ' The result is True when any group matches. For example, "ab^cd~x~y~z" tested against
        ' "abXcd" matches through the first group alone.
        CheckInStr = bCalis Or bNotCalis Or bDenemede Or bYasakGun

    End Function

    Private Sub BtnConnect_Click(sender As Object, e As EventArgs) Handles btnConnect.Click
        On Error Resume Next
        ' ConnectPortal runs only when CheckLisansAlarm returns True.
        If Not CheckLisansAlarm() Then GoTo EndSub
        ConnectPortal()
EndSub:
    End Sub
End Class
