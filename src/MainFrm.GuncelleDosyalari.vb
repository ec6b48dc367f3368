' Mirrors the portal's case lists for one user into the local SQLite Dosya table. GetDataFromWeb
' leaves each reply in the shared ResponseTxt, and JSonToCSV turns it into tilde-separated lines
' whose first line names the fields. Every later line is read into local values and written
' through the shared Connection and Command, with a lookup deciding between INSERT and UPDATE. The
' esasNo values of the second download then decide which stored cases are set to KAPALI. Timers
' are stopped on entry and restarted at the end, OnProcess and bCancelLoad mark the run, and
' AddDosyaData is called only when a row was written.
Imports System
Imports System.Data
Imports System.Data.DataTableExtensions
Imports System.Data.SQLite
Imports System.Xml
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Security.Cryptography
Imports System.Management
Imports OpenQA.Selenium
Imports OpenQA.Selenium.Support.UI
Imports OpenQA.Selenium.PhantomJS
Imports OpenQA.Selenium.Chrome
Imports OpenQA.Selenium.Support.Extensions
Imports OpenQA.Selenium.Interactions
Imports System.Data.OleDb
Imports Spire.Pdf
Imports System.Reflection
Imports System.Net.NetworkInformation
Imports System.ComponentModel.Design.ObjectSelectorEditor
Imports System.Web
Imports System.Threading.Thread
Imports System.Security
Imports Microsoft.Win32

Partial Public Class MainFrm
    Inherits Form

    ''' <summary>
    ''' Syncs the local Dosya table for gTC in two passes. The first pass covers all assigned cases,
    ''' matched by their dosyaNo, kept in esasNo. The second covers the open cases, matched by
    ''' dosyaId, and also stores the parties. Cases missing from the second list are then closed.
    ''' </summary>
    Private Sub GüncelleDosyaları(gTC As String, Optional gListing As Boolean = True)
        ' Errors resume at the next statement, so a failed date conversion, a short row or a
        ' failed SQL command does not stop the sync. The Err.Clear and Err.Number checks around
        ' each command are the only error handling, and any variable whose assigning statement
        ' failed keeps the content it already had.
        On Error Resume Next

        Dim xmlResponse As XmlDocument = Nothing

        ' Collects the quoted esasNo of each row of the open-cases download, joined by ", ", for
        ' the NOT IN list at endDosya. It stays empty when that download is skipped or returns no
        ' data line.
        Dim dosyalar As String = ""
        ' Turns True after the first successful INSERT or UPDATE in either pass and decides at the
        ' end whether AddDosyaData is called.
        Dim bAdd As Boolean = False

        ' OnProcess stays True for the whole run and is cleared only at the very end, after the
        ' bCancel check.
        OnProcess = True

        ' The object returned by StopTimers is kept and handed back to StartTimers at the end, so
        ' the timers are paused while the table is rewritten and restored afterwards.
        Dim enabledTimers As Object = StopTimers()

        ' A cancel flag left from an earlier run is cleared so it cannot end this one before the
        ' first download. While the sync runs the button reads "İptal", and it is set back to
        ' "Güncelle" at the end.
        bCancelLoad = False
        btnGüncelle.Text = "İptal"

        ' Or evaluates both flags. When either is False nothing is downloaded and dosyalar stays
        ' empty, and the ElseIf at endDosya repeats the same check, so no stored case is changed.
        If (isConnected = False Or IsI = False) Then
            'yetkiniz yok
        Else

            ResponseTxt = ""
            ' TümDosyalar is the first of two downloads, and its reply is read from ResponseTxt
            ' only after GetDataFromWeb returns, so the call must complete before the checks
            ' below.
            GetDataFromWeb(GetDataType.TümDosyalar, "", "", "")
            ' ResponseTxt is cleared before the call so a previous response is never parsed again.
            ' NODATA or CANCEL here jumps to endDosya with an empty list; after NODATA every case of
            ' this user is then marked KAPALI.
            If ResponseTxt.ToString.Trim = "NODATA" Or ResponseTxt.ToString.Trim = "CANCEL" Then
                GoTo endDosya
            End If
            ' bCancelLoad is checked after the download returns, so a cancel that arrived during
            ' it skips the parsing. At endDosya the same flag then keeps every stored case
            ' unchanged.
            If bCancelLoad = True Then
                GoTo endDosya
            End If
            Dim arrData() As String = Nothing
            arrData = JSonToCSV(ResponseTxt, "~").Split(vbNewLine)
            Dim arrFieldData() As String = Nothing
            ' Position j in this header gives the position j of the same field in each data line.
            arrFieldData = arrData(0).Split("~")
            ' Starting at 1 skips the header line, so a reply holding only the header writes
            ' nothing in this pass.
            For i As Integer = 1 To arrData.GetUpperBound(0)
                ' All values start empty for each row, so a field absent from the header is
                ' written as an empty string.
                Dim gorevlendirmeTarihi As String = ""
                Dim gorevOnayRedTarihi As String = ""
                Dim uzlastirmaciDosyaDurumu As String = ""
                Dim uzlastirmaciDosyaDurumKod As String = ""
                Dim cbsDosyaDurumu As String = ""
                Dim dosyaDurumu As String = ""
                Dim dosyaDurumuKod As String = ""
                Dim kayitNo As String = ""
                Dim ekSure As String = ""
                Dim gorevlendirmeSuresi As String = ""
                Dim isSarfKarariYazildi As String = ""
                Dim birimId As String = ""
                Dim birimAdi As String = ""
                Dim dosyaTurKod As String = ""
                Dim dosyaTurAd As String = ""
                Dim dosyaId As String = ""
                Dim dosyaAcilisTarihi As String = ""
                Dim birimIl As String = ""
                Dim esasNo As String = ""
                Dim dosyaYil As String = ""
                Dim uzlSavciId As String = ""
                Dim uzlSavciAdSoyad As String = ""
                ' Fields are matched by header name, so their order in the feed does not matter,
                ' except where one case reads a value set by another: dosyaDurumu here, and
                ' uzlCbsDosyaDurumu in the second pass. The data line is split again for each
                ' matched field.
                For j As Integer = arrFieldData.GetLowerBound(0) To arrFieldData.GetUpperBound(0)

                    Select Case arrFieldData(j).Trim
                        Case "gorevlendirmeTarihi"
                            Dim tarih As String = ""
                            tarih = arrData(i).Split("~")(j).Trim
                            ' The replacement of a double space by a single one is run ten times
                            ' and the result trimmed, which narrows runs of spaces in the date
                            ' text before the conversion.
                            For ik As Integer = 1 To 10
                                tarih = ReplaceStr(tarih, "  ", " ", 1, -1, CompareMethod.Text).Trim
                            Next
                            ' The string is converted with the implicit date conversion. A string
                            ' that cannot be converted raises an error that is skipped, and unlike
                            ' the approval date below no IsDate check guards this one, so whatever
                            ' dDate holds is still formatted and stored.
                            Dim dDate As DateTime = tarih
                            Dim mDay As String = dDate.Day.ToString.PadLeft(2, "0")
                            Dim mMonth As String = dDate.Month.ToString.PadLeft(2, "0")
                            Dim mYear As String = dDate.Year.ToString
                            Dim mHour As String = dDate.Hour.ToString.PadLeft(2, "0")
                            Dim mMinute As String = dDate.Minute.ToString.PadLeft(2, "0")
                            Dim mSecond As String = dDate.Second.ToString.PadLeft(2, "0")
                            ' Each part except the year is zero-padded to two digits, giving
                            ' dd.MM.yyyy HH:mm:ss. For example, day 5, month 3, hour 9, minute 7
                            ' and second 2 become "05.03.<year> 09:07:02".
                            tarih = mDay & "." & mMonth & "." & mYear & " " & mHour & ":" & mMinute & ":" & mSecond
                            gorevlendirmeTarihi = tarih
                        Case "gorevOnayRedTarihi"
                            Dim tarih As String = ""
                            tarih = arrData(i).Split("~")(j).Trim
                            For ik As Integer = 1 To 10
                                tarih = ReplaceStr(tarih, "  ", " ", 1, -1, CompareMethod.Text).Trim
                            Next
                            ' Uses the same narrowing and conversion as the assignment date; the
                            ' IsDate test below decides whether the formatted text is kept.
                            Dim dDate As DateTime = tarih
                            Dim mDay As String = dDate.Day.ToString.PadLeft(2, "0")
                            Dim mMonth As String = dDate.Month.ToString.PadLeft(2, "0")
                            Dim mYear As String = dDate.Year.ToString
                            Dim mHour As String = dDate.Hour.ToString.PadLeft(2, "0")
                            Dim mMinute As String = dDate.Minute.ToString.PadLeft(2, "0")
                            Dim mSecond As String = dDate.Second.ToString.PadLeft(2, "0")
                            ' A case not yet approved has no date here, and that stays empty
                            ' instead of the year-one date of the failed conversion.
                            tarih = IIf(IsDate(tarih), mDay & "." & mMonth & "." & mYear & " " & mHour & ":" & mMinute & ":" & mSecond, "")
                            gorevOnayRedTarihi = tarih
                        Case "uzlastirmaciDosyaDurumu"
                            uzlastirmaciDosyaDurumu = arrData(i).Split("~")(j).Trim
                        Case "uzlastirmaciDosyaDurumKod"
                            uzlastirmaciDosyaDurumKod = arrData(i).Split("~")(j).Trim
                        Case "uzlCbsDosyaDurumu"
                            ' In this pass the CBS status is taken exactly as served, and it is
                            ' the value later bound to the uzlastirmaciDosyaDurumu column.
                            cbsDosyaDurumu = arrData(i).Split("~")(j).Trim
                        Case "uzlCbsDosyaDurumuKod"
                            Dim cbsdosyaDurumuKod = arrData(i).Split("~")(j).Trim
                        Case "dosyaDurumu"
                            ' This works only when gorevOnayRedTarihi comes before dosyaDurumu in
                            ' the header; otherwise the date is still empty here and every case
                            ' becomes KAPALI. With a date present the served status is
                            ' upper-cased. IIf evaluates both branches, so the split runs either
                            ' way.
                            dosyaDurumu = IIf(gorevOnayRedTarihi <> "", UCase(arrData(i).Split("~")(j).Trim), "KAPALI")
                        Case "dosyaDurumuKod"
                            dosyaDurumuKod = arrData(i).Split("~")(j).Trim
                        Case "kayitNo"
                            kayitNo = arrData(i).Split("~")(j).Trim
                        Case "ekSure"
                            ekSure = arrData(i).Split("~")(j).Trim
                        Case "gorevlendirmeSuresi"
                            gorevlendirmeSuresi = arrData(i).Split("~")(j).Trim
                        Case "isSarfKarariYazildi"
                            isSarfKarariYazildi = arrData(i).Split("~")(j).Trim
                        Case "birimId"
                            birimId = arrData(i).Split("~")(j).Trim
                        Case "birimAdi"
                            birimAdi = arrData(i).Split("~")(j).Trim
                        Case "dosyaTurKod"
                            dosyaTurKod = arrData(i).Split("~")(j).Trim
                        Case "dosyaTurKodAciklama"
                            dosyaTurAd = arrData(i).Split("~")(j).Trim
                        Case "dosyaId"
                            dosyaId = arrData(i).Split("~")(j).Trim
                        Case "dosyaAcilisTarihi"
                            Dim tarih As String = ""
                            tarih = arrData(i).Split("~")(j).Trim
                            For ik As Integer = 1 To 10
                                tarih = ReplaceStr(tarih, "  ", " ", 1, -1, CompareMethod.Text).Trim
                            Next
                            ' Uses the same conversion as the assignment date, also without an
                            ' IsDate guard, so an opening date that cannot be converted is still
                            ' formatted from whatever dDate holds.
                            Dim dDate As DateTime = tarih
                            Dim mDay As String = dDate.Day.ToString.PadLeft(2, "0")
                            Dim mMonth As String = dDate.Month.ToString.PadLeft(2, "0")
                            Dim mYear As String = dDate.Year.ToString
                            Dim mHour As String = dDate.Hour.ToString.PadLeft(2, "0")
                            Dim mMinute As String = dDate.Minute.ToString.PadLeft(2, "0")
                            Dim mSecond As String = dDate.Second.ToString.PadLeft(2, "0")
                            tarih = mDay & "." & mMonth & "." & mYear & " " & mHour & ":" & mMinute & ":" & mSecond
                            dosyaAcilisTarihi = tarih
                        Case "birimIl"
                            birimIl = arrData(i).Split("~")(j).Trim
                        Case "dosyaNo"
                            esasNo = arrData(i).Split("~")(j).Trim
                        Case "dosyaYil"
                            dosyaYil = arrData(i).Split("~")(j).Trim
                        Case "uzlSavciId"
                            uzlSavciId = arrData(i).Split("~")(j).Trim
                        Case "uzlSavciAdSoyad"
                            uzlSavciAdSoyad = arrData(i).Split("~")(j).Trim
                    End Select
                Next
                Dim bRes As Boolean = False
                Dim tmpDosyaID As New SQLiteCommand
                tmpDosyaID.Connection = Connection
                tmpDosyaID.CommandType = CommandType.Text
                ' ifnull turns a missing row into an empty string, so ExecuteScalar never returns
                ' DBNull and the comparison below decides between insert and update. This pass
                ' looks the user's case up by esasNo, where the insert stores the served dosyaNo
                ' and which the update matches; the open-cases pass uses dosyaId.
                tmpDosyaID.CommandText = "select ifnull((select esasNo from Dosya where tcme=@tcme and esasNo=@dosyaNo LIMIT 1),'') as dosyaNo"
                tmpDosyaID.Parameters.AddWithValue("@dosyaNo", esasNo)
                tmpDosyaID.Parameters.AddWithValue("@tcme", gTC)
                ' The scalar is either the stored esasNo or an empty string. A non-empty result
                ' means the case already exists for this user, so it is updated instead of
                ' inserted.
                bRes = tmpDosyaID.ExecuteScalar <> ""
                If bRes = False Then
                    ' dosyaId is written twice, once as dosyaId and once as evrakQueryId, so a new
                    ' case starts with evrakQueryId equal to its dosyaId. No taraflar are written
                    ' in this pass.
                    Dim sQuery As String = "INSERT into Dosya " _
                                           & "(tcme, gorevlendirmeTarihi, gorevOnayRedTarihi, uzlastirmaciDosyaDurumu, uzlastirmaciDosyaDurumKod, " _
                                           & "dosyaDurumu, kayitNo, ekSure, gorevlendirmeSuresi, isSarfKarariYazildi, " _
                                           & "birimAdi, dosyaTurKod, dosyaTurAd, dosyaId, dosyaAcilisTarihi, esasNo, " _
                                           & "savcı, evrakQueryId) " _
                                           & "values (@tcme, @gorevlendirmeTarihi, @gorevOnayRedTarihi, @uzlastirmaciDosyaDurumu, @uzlastirmaciDosyaDurumKod, " _
                                           & "@dosyaDurumu, @kayitNo, @ekSure, @gorevlendirmeSuresi, @isSarfKarariYazildi, " _
                                           & "@birimAdi, @dosyaTurKod, @dosyaTurAd, @dosyaId, @dosyaAcilisTarihi, @esasNo, " _
                                           & "@savci, @dosyaId)"

                    Dim tmpDAdd As New SQLiteCommand
                    tmpDAdd.Connection = Connection
                    tmpDAdd.CommandType = CommandType.Text
                    tmpDAdd.Parameters.AddWithValue("@tcme", gTC)
                    tmpDAdd.Parameters.AddWithValue("@gorevlendirmeTarihi", gorevlendirmeTarihi)
                    tmpDAdd.Parameters.AddWithValue("@gorevOnayRedTarihi", gorevOnayRedTarihi)
                    ' The uzlastirmaciDosyaDurumu column receives the CBS status, not the value
                    ' read from the uzlastirmaciDosyaDurumu field.
                    tmpDAdd.Parameters.AddWithValue("@uzlastirmaciDosyaDurumu", cbsDosyaDurumu)
                    tmpDAdd.Parameters.AddWithValue("@uzlastirmaciDosyaDurumKod", uzlastirmaciDosyaDurumKod)
                    tmpDAdd.Parameters.AddWithValue("@dosyaDurumu", dosyaDurumu)
                    tmpDAdd.Parameters.AddWithValue("@kayitNo", kayitNo)
                    tmpDAdd.Parameters.AddWithValue("@ekSure", ekSure)
                    tmpDAdd.Parameters.AddWithValue("@gorevlendirmeSuresi", gorevlendirmeSuresi)
                    tmpDAdd.Parameters.AddWithValue("@isSarfKarariYazildi", isSarfKarariYazildi)
                    tmpDAdd.Parameters.AddWithValue("@birimAdi", birimAdi)
                    tmpDAdd.Parameters.AddWithValue("@dosyaTurKod", dosyaTurKod)
                    tmpDAdd.Parameters.AddWithValue("@dosyaTurAd", dosyaTurAd)
                    tmpDAdd.Parameters.AddWithValue("@dosyaId", dosyaId)
                    tmpDAdd.Parameters.AddWithValue("@dosyaAcilisTarihi", dosyaAcilisTarihi)
                    tmpDAdd.Parameters.AddWithValue("@esasNo", esasNo)
                    tmpDAdd.Parameters.AddWithValue("@savci", uzlSavciAdSoyad)
                    ' The shared Command field points at this command so it can be run and then
                    ' disposed after the row, whichever branch was taken.
                    Command = tmpDAdd
                    Command.CommandText = sQuery
                    Dim sQuerySer As String = ""
                    ' Err is cleared right before the statement because an error skipped earlier
                    ' in this row, such as a failed date conversion, would otherwise leave
                    ' Err.Number set and be logged as an insert failure.
                    Err.Clear()
                    Dim res As Object = Command.ExecuteNonQuery()
                    If Err.Number <> 0 Then
                        sQuerySer = ""
                        ' With sQuerySer empty, both IIf calls yield "", so the log context is
                        ' only the method name returned by MethodBase.GetCurrentMethod.
                        WriteLog(Err, sQuerySer & IIf(sQuerySer <> "", "(", "") & MethodBase.GetCurrentMethod().Name & IIf(sQuerySer <> "", ")", ""), "")
                    Else
                        bAdd = True
                    End If

                Else
                    ' Keys on tcme and esasNo and sets esasNo to its own value. It adds the savcı
                    ' column only when a name was served, so a blank value never clears a stored
                    ' name, and it replaces evrakQueryId only while that column is empty, keeping
                    ' any value already there.
                    Dim sQuery As String = "UPDATE Dosya SET " _
                                           & "gorevlendirmeTarihi=@gorevlendirmeTarihi, " _
                                           & "gorevOnayRedTarihi=@gorevOnayRedTarihi, " _
                                           & "uzlastirmaciDosyaDurumu=@uzlastirmaciDosyaDurumu, " _
                                           & "uzlastirmaciDosyaDurumKod=@uzlastirmaciDosyaDurumKod, " _
                                           & "dosyaDurumu=@dosyaDurumu, " _
                                           & "kayitNo=@kayitNo, " _
                                           & "ekSure=@ekSure, " _
                                           & "gorevlendirmeSuresi=@gorevlendirmeSuresi, " _
                                           & "isSarfKarariYazildi=@isSarfKarariYazildi, " _
                                           & "birimAdi=@birimAdi, " _
                                           & "dosyaTurKod=@dosyaTurKod, " _
                                           & "dosyaTurAd=@dosyaTurAd, " _
                                           & "dosyaAcilisTarihi=@dosyaAcilisTarihi, " _
                                           & "esasNo=@esasNo" _
                                           & IIf(uzlSavciAdSoyad <> "", " , savcı=@savci", "") _
                                           & ", evrakQueryId=case when evrakQueryId='' then @dosyaId else evrakQueryId end " _
                                           & "where tcme=@tcme and " _
                                           & "esasNo=@esasNo"
                    Dim tmpDAdd As New SQLiteCommand
                    tmpDAdd.Connection = Connection
                    tmpDAdd.CommandType = CommandType.Text
                    tmpDAdd.Parameters.AddWithValue("@gorevlendirmeTarihi", gorevlendirmeTarihi)
                    tmpDAdd.Parameters.AddWithValue("@gorevOnayRedTarihi", gorevOnayRedTarihi)
                    tmpDAdd.Parameters.AddWithValue("@uzlastirmaciDosyaDurumu", cbsDosyaDurumu)
                    tmpDAdd.Parameters.AddWithValue("@uzlastirmaciDosyaDurumKod", uzlastirmaciDosyaDurumKod)
                    tmpDAdd.Parameters.AddWithValue("@dosyaDurumu", dosyaDurumu)
                    tmpDAdd.Parameters.AddWithValue("@kayitNo", kayitNo)
                    tmpDAdd.Parameters.AddWithValue("@ekSure", ekSure)
                    tmpDAdd.Parameters.AddWithValue("@gorevlendirmeSuresi", gorevlendirmeSuresi)
                    tmpDAdd.Parameters.AddWithValue("@isSarfKarariYazildi", isSarfKarariYazildi)
                    tmpDAdd.Parameters.AddWithValue("@birimAdi", birimAdi)
                    tmpDAdd.Parameters.AddWithValue("@dosyaTurKod", dosyaTurKod)
                    tmpDAdd.Parameters.AddWithValue("@dosyaTurAd", dosyaTurAd)
                    tmpDAdd.Parameters.AddWithValue("@dosyaAcilisTarihi", dosyaAcilisTarihi)
                    tmpDAdd.Parameters.AddWithValue("@esasNo", esasNo)
                    ' The @savci parameter is added only when the SET clause names it, matching
                    ' the IIf in the query text.
                    If uzlSavciAdSoyad <> "" Then
                        tmpDAdd.Parameters.AddWithValue("@savci", uzlSavciAdSoyad)
                    End If
                    tmpDAdd.Parameters.AddWithValue("@dosyaId", dosyaId)
                    tmpDAdd.Parameters.AddWithValue("@tcme", gTC)
                    Command = tmpDAdd
                    Command.CommandText = sQuery
                    Dim sQuerySer As String = ""
                    Err.Clear()
                    Dim res As Object = Command.ExecuteNonQuery()
                    If Err.Number <> 0 Then
                        sQuerySer = ""
                        WriteLog(Err, sQuerySer & IIf(sQuerySer <> "", "(", "") & MethodBase.GetCurrentMethod().Name & IIf(sQuerySer <> "", ")", ""), "")
                        ' An update failure is logged and also shown to the user with the error
                        ' text, while an insert failure above is only logged.
                        MsgBox("Veriler yüklenirken bir hata oluştu." & vbNewLine & vbNewLine & Err.Description, MsgBoxStyle.OkOnly, "Elreto Uzlaştırmacı Uygulaması")
                    Else
                        bAdd = True
                    End If

                End If
                ' The command is disposed after each row, and the next row builds a new one.
                If Not Command Is Nothing Then
                    Command.Dispose()
                End If
            Next

            ' The open-cases download reuses ResponseTxt, which is cleared first for the same
            ' reason as before the first download.
            ResponseTxt = ""
            GetDataFromWeb(GetDataType.Dosyalar, "", "", "")
            ' These exits leave dosyalar empty, because it is filled only by the loop below, so
            ' the endDosya branches act exactly as they would after the first download.
            If ResponseTxt.ToString.Trim = "NODATA" Or ResponseTxt.ToString.Trim = "CANCEL" Then
                GoTo endDosya
            End If
            If bCancelLoad = True Then
                GoTo endDosya
            End If

            ' The arrays from the first pass are replaced by the header and data lines of the
            ' open-cases reply.
            arrData = Nothing
            arrData = JSonToCSV(ResponseTxt, "~").Split(vbNewLine)
            arrFieldData = Nothing
            arrFieldData = arrData(0).Split("~")
            For i As Integer = 1 To arrData.GetUpperBound(0)
                Dim gorevlendirmeTarihi As String = ""
                Dim gorevOnayRedTarihi As String = ""
                Dim uzlastirmaciDosyaDurumu As String = ""
                Dim uzlastirmaciDosyaDurumKod As String = ""
                Dim cbsDosyaDurumu As String = ""
                Dim dosyaDurumu As String = ""
                Dim dosyaDurumuKod As String = ""
                Dim kayitNo As String = ""
                Dim ekSure As String = ""
                Dim gorevlendirmeSuresi As String = ""
                Dim isSarfKarariYazildi As String = ""
                Dim taraflar As String = ""
                Dim birimId As String = ""
                Dim birimAdi As String = ""
                Dim dosyaTurKod As String = ""
                Dim dosyaTurAd As String = ""
                Dim dosyaId As String = ""
                Dim dosyaAcilisTarihi As String = ""
                Dim birimIl As String = ""
                Dim esasNo As String = ""
                Dim dosyaYil As String = ""
                Dim uzlSavciId As String = ""
                Dim uzlSavciAdSoyad As String = ""
                ' Matching works as in the first pass, but this reply also carries tarafListesi,
                ' which is parsed into taraflar.
                For j As Integer = arrFieldData.GetLowerBound(0) To arrFieldData.GetUpperBound(0)

                    Select Case arrFieldData(j).Trim
                        Case "gorevlendirmeTarihi"
                            Dim tarih As String = ""
                            tarih = arrData(i).Split("~")(j).Trim
                            For ik As Integer = 1 To 10
                                tarih = ReplaceStr(tarih, "  ", " ", 1, -1, CompareMethod.Text).Trim
                            Next
                            Dim dDate As DateTime = tarih
                            Dim mDay As String = dDate.Day.ToString.PadLeft(2, "0")
                            Dim mMonth As String = dDate.Month.ToString.PadLeft(2, "0")
                            Dim mYear As String = dDate.Year.ToString
                            Dim mHour As String = dDate.Hour.ToString.PadLeft(2, "0")
                            Dim mMinute As String = dDate.Minute.ToString.PadLeft(2, "0")
                            Dim mSecond As String = dDate.Second.ToString.PadLeft(2, "0")
                            tarih = mDay & "." & mMonth & "." & mYear & " " & mHour & ":" & mMinute & ":" & mSecond
                            gorevlendirmeTarihi = tarih
                        Case "gorevOnayRedTarihi"
                            Dim tarih As String = ""
                            tarih = arrData(i).Split("~")(j).Trim
                            For ik As Integer = 1 To 10
                                tarih = ReplaceStr(tarih, "  ", " ", 1, -1, CompareMethod.Text).Trim
                            Next
                            Dim dDate As DateTime = tarih
                            Dim mDay As String = dDate.Day.ToString.PadLeft(2, "0")
                            Dim mMonth As String = dDate.Month.ToString.PadLeft(2, "0")
                            Dim mYear As String = dDate.Year.ToString
                            Dim mHour As String = dDate.Hour.ToString.PadLeft(2, "0")
                            Dim mMinute As String = dDate.Minute.ToString.PadLeft(2, "0")
                            Dim mSecond As String = dDate.Second.ToString.PadLeft(2, "0")
                            ' A case not yet approved has no date here, and that stays empty
                            ' instead of the year-one date of the failed conversion.
                            tarih = IIf(IsDate(tarih), mDay & "." & mMonth & "." & mYear & " " & mHour & ":" & mMinute & ":" & mSecond, "")
                            gorevOnayRedTarihi = tarih
                        Case "uzlastirmaciDosyaDurumu"
                            uzlastirmaciDosyaDurumu = arrData(i).Split("~")(j).Trim
                        Case "uzlastirmaciDosyaDurumKod"
                            uzlastirmaciDosyaDurumKod = arrData(i).Split("~")(j).Trim
                        Case "uzlCbsDosyaDurumu"
                            ' Joins both statuses when they differ. If the mediator status is
                            ' non-empty and differs from the CBS status ignoring case, it goes
                            ' before the CBS status with a space: "A" and "B" give "A B", while
                            ' "X" and "x" give only the CBS value. This needs
                            ' uzlastirmaciDosyaDurumu earlier in the header; otherwise it is still
                            ' empty here.
                            cbsDosyaDurumu = IIf(uzlastirmaciDosyaDurumu <> "" And StrComp(uzlastirmaciDosyaDurumu, arrData(i).Split("~")(j).Trim, CompareMethod.Text) <> 0, uzlastirmaciDosyaDurumu & " ", "") & arrData(i).Split("~")(j).Trim
                        Case "uzlCbsDosyaDurumuKod"
                            Dim cbsdosyaDurumuKod = arrData(i).Split("~")(j).Trim
                        Case "dosyaDurumu"
                            ' Every case in this list is stored as AÇIK whatever the field holds,
                            ' which also replaces the status the first pass wrote for a row with
                            ' the same dosyaId.
                            dosyaDurumu = "AÇIK"
                        Case "dosyaDurumuKod"
                            dosyaDurumuKod = arrData(i).Split("~")(j).Trim
                        Case "kayitNo"
                            kayitNo = arrData(i).Split("~")(j).Trim
                        Case "ekSure"
                            ekSure = arrData(i).Split("~")(j).Trim
                        Case "gorevlendirmeSuresi"
                            gorevlendirmeSuresi = arrData(i).Split("~")(j).Trim
                        Case "isSarfKarariYazildi"
                            isSarfKarariYazildi = arrData(i).Split("~")(j).Trim
                        Case "tarafListesi"
                            Dim tmpTaraflar() As String = Nothing
                            ' tarafListesi holds comma-separated parties. Each one is read as a
                            ' name before its first colon and an address after it.
                            tmpTaraflar = arrData(i).Split("~")(j).Trim.Split(",")
                            For ik As Integer = tmpTaraflar.GetLowerBound(0) To tmpTaraflar.GetUpperBound(0)
                                Dim tarafAdSoyad As String = ""
                                ' When an entry has no colon, InStr returns 0 and Left gets a
                                ' length of -1. That error is skipped, so the name stays empty,
                                ' while Mid from position 1 takes the whole entry as the address.
                                tarafAdSoyad = Strings.Left(tmpTaraflar(ik).Trim, InStr(1, tmpTaraflar(ik).Trim, ":") - 1).Trim
                                Dim tumAdres As String = ""
                                tumAdres = Mid(tmpTaraflar(ik).Trim, InStr(1, tmpTaraflar(ik).Trim, ":") + 1).Trim

                                Dim il As String = ""
                                Dim adres As String = ""
                                Dim L As Integer = tumAdres.ToString.Length
                                ' The address is scanned from its end for the last space. The text
                                ' before that space becomes il and the last word becomes adres;
                                ' with no space, both stay empty. For "X Y: P Q R" the name is "X
                                ' Y", il is "P Q" and adres is "R".
                                For k As Integer = L To 1 Step -1
                                    If Mid(tumAdres, k, 1) = " " Then
                                        il = ""
                                        il = Strings.Left(tumAdres, k).Trim
                                        adres = ""
                                        adres = Mid(tumAdres, k).Trim
                                        Exit For
                                    End If
                                Next
                                ' Each party becomes one line "il,adres,name,false", and the lines
                                ' are joined with line breaks, so the example above yields "P
                                ' Q,R,X Y,false".
                                taraflar = taraflar & IIf(taraflar <> "", vbNewLine, "") & il & "," & adres & "," & tarafAdSoyad & ",false"
                            Next
                        Case "birimId"
                            birimId = arrData(i).Split("~")(j).Trim
                        Case "birimAdi"
                            birimAdi = arrData(i).Split("~")(j).Trim
                        Case "dosyaTurKod"
                            dosyaTurKod = arrData(i).Split("~")(j).Trim
                        Case "dosyaTurKodAciklama"
                            dosyaTurAd = arrData(i).Split("~")(j).Trim
                        Case "dosyaId"
                            dosyaId = arrData(i).Split("~")(j).Trim
                        Case "dosyaAcilisTarihi"
                            Dim tarih As String = ""
                            tarih = arrData(i).Split("~")(j).Trim
                            For ik As Integer = 1 To 10
                                tarih = ReplaceStr(tarih, "  ", " ", 1, -1, CompareMethod.Text).Trim
                            Next
                            Dim dDate As DateTime = tarih
                            Dim mDay As String = dDate.Day.ToString.PadLeft(2, "0")
                            Dim mMonth As String = dDate.Month.ToString.PadLeft(2, "0")
                            Dim mYear As String = dDate.Year.ToString
                            Dim mHour As String = dDate.Hour.ToString.PadLeft(2, "0")
                            Dim mMinute As String = dDate.Minute.ToString.PadLeft(2, "0")
                            Dim mSecond As String = dDate.Second.ToString.PadLeft(2, "0")
                            tarih = mDay & "." & mMonth & "." & mYear & " " & mHour & ":" & mMinute & ":" & mSecond
                            dosyaAcilisTarihi = tarih
                        Case "birimIl"
                            birimIl = arrData(i).Split("~")(j).Trim
                        Case "dosyaNo"
                            esasNo = arrData(i).Split("~")(j).Trim
                        Case "dosyaYil"
                            dosyaYil = arrData(i).Split("~")(j).Trim
                        Case "uzlSavciId"
                            uzlSavciId = arrData(i).Split("~")(j).Trim
                        Case "uzlSavciAdSoyad"
                            uzlSavciAdSoyad = arrData(i).Split("~")(j).Trim
                    End Select
                Next
                ' Each esasNo is quoted, with any single quote doubled, before it joins the list,
                ' so the values 12 and O'N give "'12', 'O''N'". The value is added before the
                ' lookup, so a row whose write later fails still keeps its case out of the closing
                ' update.
                dosyalar = dosyalar & IIf(dosyalar <> "", ", ", "") & "'" & esasNo.Replace("'", "''") & "'"
                Dim bRes As Boolean = False
                Dim tmpDosyaID As New SQLiteCommand
                tmpDosyaID.Connection = Connection
                tmpDosyaID.CommandType = CommandType.Text
                ' This lookup matches on dosyaId alone, unlike the first pass. A row found here
                ' leads to the update below, which finds it by tcme and dosyaId and sets esasNo
                ' from this feed.
                tmpDosyaID.CommandText = "select ifnull((select dosyaId from Dosya where dosyaId=@dosyaId LIMIT 1),'') as dosyaId"
                tmpDosyaID.Parameters.AddWithValue("@dosyaId", dosyaId)
                bRes = tmpDosyaID.ExecuteScalar <> ""
                If bRes = False Then
                    ' Unlike the first-pass insert, this one also stores the parsed parties in
                    ' taraflar.
                    Dim sQuery As String = "INSERT into Dosya " _
                                           & "(tcme, gorevlendirmeTarihi, gorevOnayRedTarihi, uzlastirmaciDosyaDurumu, uzlastirmaciDosyaDurumKod, " _
                                           & "dosyaDurumu, kayitNo, ekSure, gorevlendirmeSuresi, isSarfKarariYazildi, taraflar, " _
                                           & "birimAdi, dosyaTurKod, dosyaTurAd, dosyaId, dosyaAcilisTarihi, esasNo, " _
                                           & "savcı, evrakQueryId) " _
                                           & "values (@tcme, @gorevlendirmeTarihi, @gorevOnayRedTarihi, @uzlastirmaciDosyaDurumu, @uzlastirmaciDosyaDurumKod, " _
                                           & "@dosyaDurumu, @kayitNo, @ekSure, @gorevlendirmeSuresi, @isSarfKarariYazildi, @taraflar, " _
                                           & "@birimAdi, @dosyaTurKod, @dosyaTurAd, @dosyaId, @dosyaAcilisTarihi, @esasNo, " _
                                           & "@savci, @dosyaId)"

                    Dim tmpDAdd As New SQLiteCommand
                    tmpDAdd.Connection = Connection
                    tmpDAdd.CommandType = CommandType.Text
                    tmpDAdd.Parameters.AddWithValue("@tcme", gTC)
                    tmpDAdd.Parameters.AddWithValue("@gorevlendirmeTarihi", gorevlendirmeTarihi)
                    tmpDAdd.Parameters.AddWithValue("@gorevOnayRedTarihi", gorevOnayRedTarihi)
                    tmpDAdd.Parameters.AddWithValue("@uzlastirmaciDosyaDurumu", cbsDosyaDurumu)
                    tmpDAdd.Parameters.AddWithValue("@uzlastirmaciDosyaDurumKod", uzlastirmaciDosyaDurumKod)
                    tmpDAdd.Parameters.AddWithValue("@dosyaDurumu", dosyaDurumu)
                    tmpDAdd.Parameters.AddWithValue("@kayitNo", kayitNo)
                    tmpDAdd.Parameters.AddWithValue("@ekSure", ekSure)
                    tmpDAdd.Parameters.AddWithValue("@gorevlendirmeSuresi", gorevlendirmeSuresi)
                    tmpDAdd.Parameters.AddWithValue("@isSarfKarariYazildi", isSarfKarariYazildi)
                    tmpDAdd.Parameters.AddWithValue("@taraflar", taraflar)
                    tmpDAdd.Parameters.AddWithValue("@birimAdi", birimAdi)
                    tmpDAdd.Parameters.AddWithValue("@dosyaTurKod", dosyaTurKod)
                    tmpDAdd.Parameters.AddWithValue("@dosyaTurAd", dosyaTurAd)
                    tmpDAdd.Parameters.AddWithValue("@dosyaId", dosyaId)
                    tmpDAdd.Parameters.AddWithValue("@dosyaAcilisTarihi", dosyaAcilisTarihi)
                    tmpDAdd.Parameters.AddWithValue("@esasNo", esasNo)
                    tmpDAdd.Parameters.AddWithValue("@savci", uzlSavciAdSoyad)
                    Command = tmpDAdd
                    Command.CommandText = sQuery
                    Dim sQuerySer As String = ""
                    Err.Clear()
                    Dim res As Object = Command.ExecuteNonQuery()
                    If Err.Number <> 0 Then
                        sQuerySer = ""
                        WriteLog(Err, sQuerySer & IIf(sQuerySer <> "", "(", "") & MethodBase.GetCurrentMethod().Name & IIf(sQuerySer <> "", ")", ""), "")
                    Else
                        bAdd = True
                    End If

                Else
                    ' Applies the same rules as the first-pass update for savcı and evrakQueryId,
                    ' but finds the row by tcme and dosyaId and replaces taraflar with the parties
                    ' parsed above.
                    Dim sQuery As String = "UPDATE Dosya SET " _
                                           & "gorevlendirmeTarihi=@gorevlendirmeTarihi, " _
                                           & "gorevOnayRedTarihi=@gorevOnayRedTarihi, " _
                                           & "uzlastirmaciDosyaDurumu=@uzlastirmaciDosyaDurumu, " _
                                           & "uzlastirmaciDosyaDurumKod=@uzlastirmaciDosyaDurumKod, " _
                                           & "dosyaDurumu=@dosyaDurumu, " _
                                           & "kayitNo=@kayitNo, " _
                                           & "ekSure=@ekSure, " _
                                           & "gorevlendirmeSuresi=@gorevlendirmeSuresi, " _
                                           & "isSarfKarariYazildi=@isSarfKarariYazildi, " _
                                           & "taraflar=@taraflar, " _
                                           & "birimAdi=@birimAdi, " _
                                           & "dosyaTurKod=@dosyaTurKod, " _
                                           & "dosyaTurAd=@dosyaTurAd, " _
                                           & "dosyaAcilisTarihi=@dosyaAcilisTarihi, " _
                                           & "esasNo=@esasNo" _
                                           & IIf(uzlSavciAdSoyad <> "", " , savcı=@savci", "") _
                                           & ", evrakQueryId=case when evrakQueryId='' then @dosyaId else evrakQueryId end " _
                                           & "where tcme=@tcme and " _
                                           & "dosyaId=@dosyaId"
                    Dim tmpDAdd As New SQLiteCommand
                    tmpDAdd.Connection = Connection
                    tmpDAdd.CommandType = CommandType.Text
                    tmpDAdd.Parameters.AddWithValue("@gorevlendirmeTarihi", gorevlendirmeTarihi)
                    tmpDAdd.Parameters.AddWithValue("@gorevOnayRedTarihi", gorevOnayRedTarihi)
                    tmpDAdd.Parameters.AddWithValue("@uzlastirmaciDosyaDurumu", cbsDosyaDurumu)
                    tmpDAdd.Parameters.AddWithValue("@uzlastirmaciDosyaDurumKod", uzlastirmaciDosyaDurumKod)
                    tmpDAdd.Parameters.AddWithValue("@dosyaDurumu", dosyaDurumu)
                    tmpDAdd.Parameters.AddWithValue("@kayitNo", kayitNo)
                    tmpDAdd.Parameters.AddWithValue("@ekSure", ekSure)
                    tmpDAdd.Parameters.AddWithValue("@gorevlendirmeSuresi", gorevlendirmeSuresi)
                    tmpDAdd.Parameters.AddWithValue("@isSarfKarariYazildi", isSarfKarariYazildi)
                    tmpDAdd.Parameters.AddWithValue("@taraflar", taraflar)
                    tmpDAdd.Parameters.AddWithValue("@birimAdi", birimAdi)
                    tmpDAdd.Parameters.AddWithValue("@dosyaTurKod", dosyaTurKod)
                    tmpDAdd.Parameters.AddWithValue("@dosyaTurAd", dosyaTurAd)
                    tmpDAdd.Parameters.AddWithValue("@dosyaAcilisTarihi", dosyaAcilisTarihi)
                    tmpDAdd.Parameters.AddWithValue("@esasNo", esasNo)
                    If uzlSavciAdSoyad <> "" Then
                        tmpDAdd.Parameters.AddWithValue("@savci", uzlSavciAdSoyad)
                    End If
                    tmpDAdd.Parameters.AddWithValue("@dosyaId", dosyaId)
                    tmpDAdd.Parameters.AddWithValue("@tcme", gTC)
                    Command = tmpDAdd
                    Command.CommandText = sQuery
                    Dim sQuerySer As String = ""
                    Err.Clear()
                    Dim res As Object = Command.ExecuteNonQuery()
                    If Err.Number <> 0 Then
                        sQuerySer = ""
                        WriteLog(Err, sQuerySer & IIf(sQuerySer <> "", "(", "") & MethodBase.GetCurrentMethod().Name & IIf(sQuerySer <> "", ")", ""), "")
                        MsgBox("Veriler yüklenirken bir hata oluştu." & vbNewLine & vbNewLine & Err.Description, MsgBoxStyle.OkOnly, "Elreto Uzlaştırmacı Uygulaması")
                    Else
                        bAdd = True
                    End If

                End If
                If Not Command Is Nothing Then
                    Command.Dispose()
                End If
            Next
            ' The marker is set only when both downloads finished, because every GoTo to endDosya
            ' jumps past it.
            TabMain.TabPages(0).AccessibleDescription = "INIT"
        End If

        ' update cases ended

endDosya:
        ' The list is pasted into the SQL text rather than bound as a parameter, which is why each
        ' esasNo was quoted and had its single quotes doubled when it was collected.
        If dosyalar.Trim <> "" Then
            Dim tmpComm As New SQLiteCommand
            tmpComm.Connection = Connection
            tmpComm.CommandType = CommandType.Text
            ' Closes every case of this user whose esasNo was not in the open-cases download.
            ' Cases that came only from the first download therefore end up KAPALI, even though
            ' the first pass stored another status.
            tmpComm.CommandText = "update Dosya set dosyaDurumu='KAPALI' where tcme=@tcme and esasNo not in (" + dosyalar + ")"
            tmpComm.Parameters.AddWithValue("@tcme", gTC)
            ' Using disposes the command when the block ends, including when ExecuteNonQuery
            ' failed and the error was skipped.
            Using updateCommand As SQLiteCommand = tmpComm
                Dim sQuerySer As String = ""
                Err.Clear()
                updateCommand.ExecuteNonQuery()
                If Err.Number <> 0 Then
                    sQuerySer = ""
                    WriteLog(Err, sQuerySer & IIf(sQuerySer <> "", "(", "") & MethodBase.GetCurrentMethod().Name & IIf(sQuerySer <> "", ")", ""), "")
                    MsgBox("Veriler yüklenirken bir hata oluştu." & vbNewLine & vbNewLine & Err.Description, MsgBoxStyle.OkOnly, "Elreto Uzlaştırmacı Uygulaması")
                End If
            End Using
        ElseIf isConnected AndAlso IsI AndAlso Trim(ResponseTxt) <> "CANCEL" AndAlso Not bCancelLoad Then
            Dim tmpComm As New SQLiteCommand
            tmpComm.Connection = Connection
            tmpComm.CommandType = CommandType.Text
            ' The portal sent no open case (NODATA), so every case of this user is set to KAPALI.
            ' Without a connection, or after a cancel, the cases are left as they are.
            tmpComm.CommandText = "update Dosya set dosyaDurumu='KAPALI' where tcme=@tcme"
            tmpComm.Parameters.AddWithValue("@tcme", gTC)
            Using updateCommand As SQLiteCommand = tmpComm
                Dim sQuerySer As String = ""
                Err.Clear()
                updateCommand.ExecuteNonQuery()
                If Err.Number <> 0 Then
                    sQuerySer = ""
                    WriteLog(Err, sQuerySer & IIf(sQuerySer <> "", "(", "") & MethodBase.GetCurrentMethod().Name & IIf(sQuerySer <> "", ")", ""), "")
                    MsgBox("Veriler yüklenirken bir hata oluştu." & vbNewLine & vbNewLine & Err.Description, MsgBoxStyle.OkOnly, "Elreto Uzlaştırmacı Uygulaması")
                End If
            End Using
        End If

        If Not xmlResponse Is Nothing Then
            xmlResponse.RemoveAll()
            xmlResponse = Nothing
        End If

        ' The cancel flag and the button text are reset on every path that reaches endDosya,
        ' before the bCancel check.
        bCancelLoad = False
        btnGüncelle.Text = "Güncelle"

        ' When bCancel is set, the method returns here before OnProcess is cleared and before
        ' StartTimers runs, so the timers paused at the start stay stopped and AddDosyaData is not
        ' called.
        If bCancel Then Exit Sub

        ' AddDosyaData runs only when at least one row was written and the caller did not pass
        ' gListing as False.
        If bAdd And gListing = True Then
            AddDosyaData(gTC)
        End If

        ' OnProcess is cleared and the saved timers are restarted last, after AddDosyaData has
        ' run.
        OnProcess = False
        StartTimers(enabledTimers)

    End Sub

End Class
