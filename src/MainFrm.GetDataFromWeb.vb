' Fetches one kind of record from the remote service through Chrome_Response and leaves the
' classified reply in the shared ResponseTxt field, where callers read it. The GetDataType value
' picks the request, and the optional file id, person number or year fill in its query string.
' Timers are paused first and restored by StartTimers on every exit path. Nothing is requested
' when cancellation, connection or Chrome checks fail. Each request gets at most two attempts, and
' a reply is kept as data only when it contains a key expected for that record kind; otherwise it
' is reduced to CANCEL or NODATA.
Imports Elreto.MainModule

Partial Public Class MainFrm
    Inherits Form

#Region "WEB BANKO"



    ''' <summary>
    ''' Optional arguments are used only by the cases that put them into a query string, so callers
    ''' of the parameterless kinds can omit them.
    ''' </summary>
    Private Function GetDataFromWeb(gType As GetDataType, Optional gDosyaId As String = "", Optional gKisiNo As String = "", Optional gYıl As String = "") As String

        ' With Resume Next, a failing line is skipped instead of raising, so StartTimers still
        ' runs at the end and ResponseTxt keeps whatever it last held.
        On Error Resume Next
        Dim st

        ' The value returned by StopTimers is handed back to StartTimers on each exit, so the
        ' timers are resumed in the state they were paused from.
        st = StopTimers()

        ' ResponseTxt is cleared before any check. A guard exit, or two failed attempts, therefore
        ' leaves it empty rather than holding a previous call's reply.
        ResponseTxt = ""
        ' All three conditions are evaluated because of Or. Any cancel flag, a False IsI or a lost
        ' connection aborts before a request is sent.
        If bCancel Or IsI = False Or isConnected = False Then
            StartTimers(st) : Exit Function
        End If

        ' CheckChrome must succeed before Chrome_Response is used; on failure the timers are
        ' restored and ResponseTxt stays empty.
        If CheckChrome(False, False) = False Then
            StartTimers(st) : Exit Function
        End If

        ' Only the id and person number are trimmed. gYıl is used exactly as passed.
        gDosyaId = gDosyaId.Trim() : gKisiNo = gKisiNo.Trim()

        Dim outPut

        ' Every case below follows one pattern: request, skip an attempt whose reply contains the
        ' server error phrase, classify the reply, and stop early only on real data.
        Select Case gType

            Case GetDataType.Dosyalar

                ' A second attempt runs after an error reply, CANCEL or NODATA. For example,
                ' CANCEL on try one followed by a reply containing the key leaves that reply in
                ' ResponseTxt.
                For i = 1 To 2

                    outPut = ""
                    outPut = Chrome_Response("https://uzlastirmaci.uyap.gov.tr/getUzlTumDosyalar.ajx") : Application.DoEvents()

                    ' Text comparison makes the match case-insensitive. An error reply on both
                    ' attempts never assigns ResponseTxt, so it stays empty.
                    If InStr(1, outPut, "hata oluştu", CompareMethod.Text) > 0 Then Continue For

                    ' The nested IIf evaluates every branch. A reply containing the quoted key is
                    ' kept whole; a reply of exactly CANCEL after trimming stays CANCEL; anything
                    ' else becomes NODATA.
                    ResponseTxt = IIf(InStr(1, outPut.ToString(), """gorevlendirmeTarihi""", CompareMethod.Text) > 0, outPut, IIf(outPut.ToString().Trim() = "CANCEL", "CANCEL", "NODATA"))
                    ' Only a kept reply ends the loop, because CANCEL and NODATA are the two
                    ' sentinel values that allow a retry.
                    If ResponseTxt.Trim() <> "" And ResponseTxt.Trim() <> "CANCEL" And ResponseTxt.Trim() <> "NODATA" Then Exit For

                Next

            Case GetDataType.TümDosyalar

                For i = 1 To 2

                    outPut = ""
                    ' The end date is today with day and month padded to two digits, so day 5 of
                    ' month 3 becomes 05.03. followed by the four-digit year.
                    outPut = Chrome_Response("https://uzlastirmaci.uyap.gov.tr/uzl_rapor_getir.ajx?baslangicTarihi=01.01.2018&bitisTarihi=" & Now.Day.ToString().PadLeft(2, "0") & "." & Now.Month.ToString().PadLeft(2, "0") & "." & Now.Year.ToString()) : Application.DoEvents()

                    If InStr(1, outPut, "hata oluştu", CompareMethod.Text) > 0 Then Continue For

                    ResponseTxt = IIf(InStr(1, outPut.ToString(), """gorevlendirmeTarihi""", CompareMethod.Text) > 0, outPut, IIf(outPut.ToString().Trim() = "CANCEL", "CANCEL", "NODATA"))
                    If ResponseTxt.Trim() <> "" And ResponseTxt.Trim() <> "CANCEL" And ResponseTxt.Trim() <> "NODATA" Then Exit For

                Next

            Case GetDataType.Durum

                For i = 1 To 2

                    outPut = ""
                    outPut = Chrome_Response("https://uzlastirmaci.uyap.gov.tr/getUzlastirmaciDurumveKomisyonBilgileri.ajx") : Application.DoEvents()

                    If InStr(1, outPut, "hata oluştu", CompareMethod.Text) > 0 Then Continue For

                    ResponseTxt = IIf(InStr(1, outPut, """dosyaAlmaDurumu""", CompareMethod.Text) > 0, outPut, IIf(outPut.ToString().Trim() = "CANCEL", "CANCEL", "NODATA"))
                    If ResponseTxt.Trim() <> "" And ResponseTxt.Trim() <> "CANCEL" And ResponseTxt.Trim() <> "NODATA" Then Exit For

                Next

            Case GetDataType.Ozet

                For i = 1 To 2

                    outPut = ""
                    outPut = Chrome_Response("https://uzlastirmaci.uyap.gov.tr/uzl_dosya_islem_ozeti.ajx") : Application.DoEvents()

                    If InStr(1, outPut, "hata oluştu", CompareMethod.Text) > 0 Then Continue For

                    ResponseTxt = IIf(InStr(1, outPut.ToString(), """gorevlendirmeTarihi""", CompareMethod.Text) > 0, outPut, IIf(outPut.ToString().Trim() = "CANCEL", "CANCEL", "NODATA"))
                    If ResponseTxt.Trim() <> "" And ResponseTxt.Trim() <> "CANCEL" And ResponseTxt.Trim() <> "NODATA" Then Exit For

                Next

            Case GetDataType.Istatistik

                For i = 1 To 2

                    outPut = ""
                    ' Both bounds use gYıl, giving the whole calendar year; an empty gYıl leaves
                    ' the year blank in both dates.
                    outPut = Chrome_Response("https://uzlastirmaci.uyap.gov.tr/uzl_dosya_istatistikleri.ajx?secimTuru=1&baslangicTarihi=01.01." & gYıl & "&bitisTarihi=31.12." & gYıl) : Application.DoEvents()

                    If InStr(1, outPut, "hata oluştu", CompareMethod.Text) > 0 Then Continue For

                    ResponseTxt = IIf(InStr(1, outPut.ToString(), """uzlastirmaciId""", CompareMethod.Text) > 0, outPut, IIf(outPut.ToString().Trim() = "CANCEL", "CANCEL", "NODATA"))
                    If ResponseTxt.Trim() <> "" And ResponseTxt.Trim() <> "CANCEL" And ResponseTxt.Trim() <> "NODATA" Then Exit For

                Next

            Case GetDataType.Reddiyat

                For i = 1 To 2

                    outPut = ""
                    outPut = Chrome_Response("https://uzlastirmaci.uyap.gov.tr/getUzlDosyaReddiyatlariGetir.ajx") : Application.DoEvents()

                    If InStr(1, outPut, "hata oluştu", CompareMethod.Text) > 0 Then Continue For

                    ResponseTxt = IIf(InStr(1, outPut.ToString(), """birimAdi""", CompareMethod.Text) > 0, outPut, IIf(outPut.ToString().Trim() = "CANCEL", "CANCEL", "NODATA"))
                    If ResponseTxt.Trim() <> "" And ResponseTxt.Trim() <> "CANCEL" And ResponseTxt.Trim() <> "NODATA" Then Exit For

                Next

            Case GetDataType.DosyaEvrak

                For i = 1 To 2
                    outPut = ""
                    ' File-specific requests pass gDosyaId through ToUrl before appending it to
                    ' the query string.
                    outPut = Chrome_Response("https://uzlastirmaci.uyap.gov.tr/dosya_evrak_bilgileriWith20Evrak.ajx?dosyaId=" & ToUrl(gDosyaId)) : Application.DoEvents()
                    If InStr(1, outPut, "hata oluştu", CompareMethod.Text) > 0 Then Continue For
                    ResponseTxt = IIf(InStr(1, outPut.ToString(), """tumEvraklar""", CompareMethod.Text) > 0, outPut, IIf(outPut.ToString().Trim() = "CANCEL", "CANCEL", "NODATA"))
                    If ResponseTxt.Trim() <> "" And ResponseTxt.Trim() <> "CANCEL" And ResponseTxt.Trim() <> "NODATA" Then Exit For
                Next

            Case GetDataType.DosyaTalepleri

                For i = 1 To 2
                    outPut = ""
                    outPut = Chrome_Response("https://uzlastirmaci.uyap.gov.tr/uzl_dosya_talep_sonuc_brd.ajx?dosyaId=" & ToUrl(gDosyaId)) : Application.DoEvents()
                    If InStr(1, outPut, "hata oluştu", CompareMethod.Text) > 0 Then Continue For
                    ResponseTxt = IIf(InStr(1, outPut.ToString(), """isinAdi""", CompareMethod.Text) > 0, outPut, IIf(outPut.ToString().Trim() = "CANCEL", "CANCEL", "NODATA"))
                    If ResponseTxt.Trim() <> "" And ResponseTxt.Trim() <> "CANCEL" And ResponseTxt.Trim() <> "NODATA" Then Exit For
                Next

            Case GetDataType.DosyaTaraflari

                For i = 1 To 2
                    outPut = ""
                    outPut = Chrome_Response("https://uzlastirmaci.uyap.gov.tr/uzl_dosya_taraflari_getir_brd.ajx?dosyaId=" & ToUrl(gDosyaId)) : Application.DoEvents()
                    If InStr(1, outPut, "hata oluştu", CompareMethod.Text) > 0 Then Continue For
                    ResponseTxt = IIf(InStr(1, outPut.ToString(), """ilkKisiKurumNo""", CompareMethod.Text) > 0, outPut, IIf(outPut.ToString().Trim() = "CANCEL", "CANCEL", "NODATA"))
                    If ResponseTxt.Trim() <> "" And ResponseTxt.Trim() <> "CANCEL" And ResponseTxt.Trim() <> "NODATA" Then Exit For
                Next

            Case GetDataType.TarafDetay

                For i = 1 To 2
                    outPut = ""
                    ' Party requests need both the file id and the person number, each passed
                    ' through ToUrl.
                    outPut = Chrome_Response("https://uzlastirmaci.uyap.gov.tr/uzl_taraf_detaylari_getir.ajx?dosyaId=" & ToUrl(gDosyaId) & "&guncelKisiKurumNo=" & ToUrl(gKisiNo)) : Application.DoEvents()
                    If InStr(1, outPut, "hata oluştu", CompareMethod.Text) > 0 Then Continue For
                    ResponseTxt = IIf(InStr(1, outPut, """cepTelefon""", CompareMethod.Text) > 0, outPut, IIf(outPut.ToString().Trim() = "CANCEL", "CANCEL", "NODATA"))
                    If ResponseTxt.Trim() <> "" And ResponseTxt.Trim() <> "CANCEL" And ResponseTxt.Trim() <> "NODATA" Then Exit For
                Next

            Case GetDataType.TarafAdres

                For i = 1 To 2
                    outPut = ""
                    outPut = Chrome_Response("https://uzlastirmaci.uyap.gov.tr/uzl_taraf_adresleri_bilgileri.ajx?dosyaId=" & ToUrl(gDosyaId) & "&guncelKisiKurumNo=" & ToUrl(gKisiNo)) : Application.DoEvents()
                    If InStr(1, outPut, "hata oluştu", CompareMethod.Text) > 0 Then Continue For
                    ResponseTxt = IIf(InStr(1, outPut, """adresTuru""", CompareMethod.Text) > 0, outPut, IIf(outPut.ToString().Trim() = "CANCEL", "CANCEL", "NODATA"))
                    If ResponseTxt.Trim() <> "" And ResponseTxt.Trim() <> "CANCEL" And ResponseTxt.Trim() <> "NODATA" Then Exit For
                Next

            Case GetDataType.TarafGSM

                For i = 1 To 2
                    outPut = ""
                    outPut = Chrome_Response("https://uzlastirmaci.uyap.gov.tr/uzl_taraf_cep_telefonu_bilgileri.ajx?dosyaId=" & ToUrl(gDosyaId) & "&guncelKisiKurumNo=" & ToUrl(gKisiNo)) : Application.DoEvents()
                    If InStr(1, outPut, "hata oluştu", CompareMethod.Text) > 0 Then Continue For
                    ' Either of two keys is accepted here, so a reply with only oparty still
                    ' counts as data.
                    ResponseTxt = IIf(InStr(1, outPut, """gsmNo""", CompareMethod.Text) > 0 Or InStr(1, outPut, """oparty""", CompareMethod.Text) > 0, outPut, IIf(outPut.ToString().Trim() = "CANCEL", "CANCEL", "NODATA"))
                    If ResponseTxt.Trim() <> "" And ResponseTxt.Trim() <> "CANCEL" And ResponseTxt.Trim() <> "NODATA" Then Exit For
                Next

            Case GetDataType.TarafTebligat

                For i = 1 To 2
                    outPut = ""
                    outPut = Chrome_Response("https://uzlastirmaci.uyap.gov.tr/uzl_tebligat_safahat_bilgileri.ajx?dosyaId=" & ToUrl(gDosyaId) & "&guncelKisiKurumNo=" & ToUrl(gKisiNo)) : Application.DoEvents()
                    If InStr(1, outPut, "hata oluştu", CompareMethod.Text) > 0 Then Continue For
                    ' This reply is detected by a root tag rather than a quoted JSON key.
                    ResponseTxt = IIf(InStr(1, outPut, "<root>", CompareMethod.Text) > 0, outPut, IIf(outPut.ToString().Trim() = "CANCEL", "CANCEL", "NODATA"))
                    If ResponseTxt.Trim() <> "" And ResponseTxt.Trim() <> "CANCEL" And ResponseTxt.Trim() <> "NODATA" Then Exit For
                Next

            Case GetDataType.TarafCezaevi

                For i = 1 To 2
                    outPut = ""
                    outPut = Chrome_Response("https://uzlastirmaci.uyap.gov.tr/uzl_cezaevi_bilgileri.ajx?dosyaId=" & ToUrl(gDosyaId) & "&guncelKisiKurumNo=" & ToUrl(gKisiNo)) : Application.DoEvents()
                    If InStr(1, outPut, "hata oluştu", CompareMethod.Text) > 0 Then Continue For
                    ' Unlike the earlier cases, an unrecognised reply becomes CANCEL here. NODATA
                    ' is used only when the reply with spaces removed is an empty array, so a
                    ' reply of [ ] gives NODATA.
                    ResponseTxt = IIf(InStr(1, outPut, """cezaevi""", CompareMethod.Text) > 0, outPut, IIf(outPut.ToString().Trim() = "CANCEL", "CANCEL", IIf(outPut.ToString().Replace(" ", "").Trim() = "[]", "NODATA", "CANCEL")))
                    If ResponseTxt.Trim() <> "" And ResponseTxt.Trim() <> "CANCEL" And ResponseTxt.Trim() <> "NODATA" Then Exit For
                Next

            Case GetDataType.TarafVasi

                For i = 1 To 2
                    outPut = ""
                    outPut = Chrome_Response("https://uzlastirmaci.uyap.gov.tr/uzl_vasiVeli_bilgileri.ajx?dosyaId=" & ToUrl(gDosyaId) & "&guncelKisiKurumNo=" & ToUrl(gKisiNo)) : Application.DoEvents()
                    If InStr(1, outPut, "hata oluştu", CompareMethod.Text) > 0 Then Continue For
                    ' Same classification as the prison case: an empty array is NODATA, and any
                    ' other reply without the key is CANCEL.
                    ResponseTxt = IIf(InStr(1, outPut, """TCKimlikNo""", CompareMethod.Text) > 0, outPut, IIf(outPut.ToString().Trim() = "CANCEL", "CANCEL", IIf(outPut.ToString().Replace(" ", "").Trim() = "[]", "NODATA", "CANCEL")))
                    If ResponseTxt.Trim() <> "" And ResponseTxt.Trim() <> "CANCEL" And ResponseTxt.Trim() <> "NODATA" Then Exit For
                Next

            Case GetDataType.Gelen

                ' CheckGelen must pass before incoming items are queried; otherwise the timers are
                ' restored and ResponseTxt stays empty.
                If CheckGelen() = False Then StartTimers(st) : Exit Function

                For i = 1 To 2
                    outPut = ""
                    outPut = Chrome_Response("https://uzlastirmaci.uyap.gov.tr/uzl_gelen_isleri_sorgula.ajx") : Application.DoEvents()
                    If InStr(1, outPut, "hata oluştu", CompareMethod.Text) > 0 Then Continue For
                    ResponseTxt = IIf(InStr(1, outPut, """gorevlendirmeTarihi""", CompareMethod.Text) > 0, outPut, IIf(outPut.ToString().Trim() = "CANCEL", "CANCEL", "NODATA"))
                    If ResponseTxt.Trim() <> "" And ResponseTxt.Trim() <> "CANCEL" And ResponseTxt.Trim() <> "NODATA" Then Exit For
                Next

        End Select

        ' Reached after every case, and also when gType matches none of them, so the timers resume
        ' even though no request was made.
        StartTimers(st)

    End Function


#End Region

End Class
