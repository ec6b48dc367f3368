' Builds a mediation report or an information record as a zipped document package. A template
' package from the form's resources is written to disk, and then its document.xml is replaced with
' XML assembled from text fragments held by the form. WriteRapor reads the case fields from a grid
' row and the party rows from a SQLite reader. It fills the Ø-delimited placeholders in each
' fragment and appends the fragments in page order: heading, case numbers, mediator, parties,
' result, costs, narrative paragraphs, signatures and approval. The outcome code lTip chooses the
' heading, the result wording, the narrative sentences and the signature layout. A trapped runtime
' error comes back as text; every other path returns an empty string.
#Region "Imports"

Imports System
Imports System.IO
Imports System.IO.Compression
Imports System.Xml
Imports System.Web
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Security.Permissions
Imports System.Collections.Specialized.StringCollection
Imports System.ComponentModel
Imports Microsoft.VisualBasic.Devices
Imports System.Management

Imports System.Data.SQLite                              'System.Data.SQLite named references
Imports System.Data

#End Region
Partial Public Class MainFrm
    Inherits Form


    ''' <summary>
    ''' Writes the report package to docfile. The case data comes from the grid cells Dosya, and the
    ''' parties come from the open reader rdw, which this method consumes and closes. lTip is the
    ''' outcome code: 11 and 12 are full settlement with or without an obligation, 2 is no
    ''' settlement, 31 and 32 are partial settlement, and 4 and 5 are negative at the offer stage.
    ''' lMasraf is placed into the cost section after XML escaping. An empty return means no error
    ''' was trapped. This includes a missing resource and a user cancel.
    ''' </summary>
    Private Function WriteRapor(docfile As String, Dosya As DataGridViewCellCollection, ByVal rdw As SQLiteDataReader, Optional lTip As Integer = 11, Optional lMasraf As String = "") As String
        ' Any runtime error from here on jumps to ErrHandle, including index errors from the Split
        ' calls on malformed party data. The caller then receives the error text instead of an
        ' exception.
        On Error GoTo ErrHandle
        ' These are declared as Object, so the later comparisons and string joins on them are
        ' late-bound.
        Dim i, l, o, s, x, y, as1, bg, by, cx, cy, do1, if1, in1, is1, ll, lm, ln, lo, lp, lq, lr, ls, lt, lu As Object
        Dim lMakam As Boolean = False
        Err.Clear()
        ' The template package bytes are written to docfile before any content is built. Every
        ' early exit after this point therefore leaves the unmodified template at that path.
        Dim fileBytes = CType(ResourceSet.GetObject("rapor"), Byte())
        If fileBytes Is Nothing Then GoTo ExitSend
        File.WriteAllBytes(docfile, fileBytes)

        ' Collects the complete document.xml text. Each section appends its filled fragment in the
        ' order it must appear in the document.
        Dim DocContent As String = ""

        'F:RAPOR BAŞLIK
        i = rapor_content1
        ' Placeholder values that come from data go through SecurityElement.Escape, so characters
        ' such as <, & and quotes cannot break the XML of the fragment.
        i = ReplaceStr(i, "ØsavcılıkØ", System.Security.SecurityElement.Escape(UpperText(Dosya("birimAdi").Value.ToString)), 1, -1, CompareMethod.Text)
        ' Only lTip 5 gets the information-record title. Every other code gets the
        ' mediation-report title.
        i = ReplaceStr(i, "ØbaşlıkØ", IIf(lTip = 5, "BİLGİLENDİRME TUTANAĞI", "UZLAŞTIRMA RAPORU"), 1, -1, CompareMethod.Text)
        DocContent &= i
        'F:SORUŞTURMA NO VEYA MAHKEME BİLGİSİ (HAKİM İŞE KARIŞTIRILACAKSA)
        If Dosya("mahkeme").Value = "" And Dosya("mahkemeNo").Value = "" Then
            ' When the case has neither a court name nor a court number, it is treated as an
            ' investigation. Only the investigation number and the mediation number are written.
            l = ReplaceStr(rapor_contentsoruşturmano, "ØsoruşturmanoØ", System.Security.SecurityElement.Escape(Dosya("sorusturmaNo").Value.ToString), 1, -1, CompareMethod.Text)
            o = ReplaceStr(rapor_contentuzlaştırmano, "ØuzlaştırmanoØ", System.Security.SecurityElement.Escape(Dosya("esasNo").Value.ToString), 1, -1, CompareMethod.Text)
            DocContent &= l
            DocContent &= o
        Else
            ' The two button styles add up to 2 + 1 = 3, which is the value of YesNoCancel, so the
            ' user sees Yes, No and Cancel. Yes selects judge approval, No keeps prosecutor
            ' approval, and Cancel abandons the build and returns an empty string.
            s = MsgBox("Dosyanız bir Mahkeme dosyası olduğu için, gerekiyorsa onay bölümünde HAKİM onayı kullanabilirsiniz. HAKİM onayı kullanmak istiyor musunuz?", MsgBoxStyle.AbortRetryIgnore + MsgBoxStyle.OkCancel + MsgBoxStyle.Question, "Elreto Uzlaştırmacı Uygulaması")
            If s = MsgBoxResult.Yes Then
                lMakam = True
            ElseIf s = MsgBoxResult.Cancel Then
                ' Leaves the untouched template at docfile and writes no content.
                GoTo ExitSend
            End If
            o = ReplaceStr(rapor_contentuzlaştırmano, "ØuzlaştırmanoØ", System.Security.SecurityElement.Escape(Dosya("esasNo").Value.ToString), 1, -1, CompareMethod.Text)
            x = ReplaceStr(rapor_contentmahkeme, "ØmahkemeØ", System.Security.SecurityElement.Escape(Dosya("mahkeme").Value.ToString), 1, -1, CompareMethod.Text)
            y = ReplaceStr(rapor_contentmahkemeno, "ØmahkemeNoØ", System.Security.SecurityElement.Escape(Dosya("mahkemeNo").Value.ToString), 1, -1, CompareMethod.Text)
            DocContent &= o
            DocContent &= x
            DocContent &= y
        End If
        'F:Uzlaştırmacı bilgileri
        as1 = rapor_content2
        ' Sicil, Isim and Adresim are form-level values. They are shared by every report this form
        ' writes.
        as1 = ReplaceStr(as1, "ØsicilØ", System.Security.SecurityElement.Escape(Sicil), 1, -1, CompareMethod.Text)
        as1 = ReplaceStr(as1, "ØisimØ", System.Security.SecurityElement.Escape(UpperText(Isim)), 1, -1, CompareMethod.Text)
        as1 = ReplaceStr(as1, "ØadresimØ", System.Security.SecurityElement.Escape(Adresim), 1, -1, CompareMethod.Text)
        ' The dates go through Tarihle and are inserted without XML escaping.
        as1 = ReplaceStr(as1, "ØgörevtarihiØ", Tarihle(Dosya("gorevlendirmeTarihi").Value), 1, -1, CompareMethod.Text)
        as1 = ReplaceStr(as1, "ØuzatmatarihiØ", Tarihle(Dosya("ekSureTarihi").Value), 1, -1, CompareMethod.Text)
        DocContent &= as1

        'Taraf Bilgileri
        Dim dt As New DataTable
        ' Loads every remaining row from the reader into memory. The reader is then closed, so the
        ' caller cannot read from it again after this call.
        dt.Load(rdw)
        rdw.Close()

        Dim dtZ As DataTable
        ' The copy is scanned in the inner loop against each outer row, so every party is compared
        ' with every row, including its own.
        dtZ = dt.Copy()
        Dim lTarafList As Integer = 0
        Dim arrayList(0) As String
        Dim myRow As DataRow
        Dim lsira As Integer = 1
        For Each myRow In dt.Rows
            bg = False
            For Each mRow In dtZ.Rows()
                ' The match key is the upper-cased party name, then "<#>", then tcNo. It is
                ' compared without regard to case against the start of the temsilci or vekil value
                ' (name<#>tc<#>address<#>phone). A row that matches is not listed as a separate party.
                If mRow("temsilci").ToString.Trim <> "" AndAlso InStr(1, mRow("temsilci").ToString.Trim & "<#>", UpperText(myRow("kisiKurumAdi").ToString.Trim) & "<#>" & myRow("tcNo").ToString().Trim & "<#>", CompareMethod.Text) = 1 Then
                    ' A party found inside another row's temsilci or vekil value is a
                    ' representative, not a separate party. It gets no party block, no narrative
                    ' paragraph and no signature slot. Appending "<#>" to the stored value lets a
                    ' value that holds only a name and a tcNo still end with the separator that
                    ' the key requires.
                    bg = True
                    Exit For
                End If
                If mRow("vekil").ToString.Trim <> "" AndAlso InStr(1, mRow("vekil").ToString.Trim & "<#>", UpperText(myRow("kisiKurumAdi").ToString.Trim) & "<#>" & myRow("tcNo").ToString().Trim & "<#>", CompareMethod.Text) = 1 Then
                    bg = True
                    Exit For
                End If
            Next
            If bg = False Then

                'F:Taraf ve Tarafın Adresi
                'Taraf
                If lTip <> 5 Then
                    by = rapor_contenttaraf
                    Dim lAdres As String = ""
                    If myRow("belgeadres").ToString.Trim <> "" Then
                        lAdres = myRow("belgeadres").ToString.Trim
                    Else
                        ' The stored document address is preferred. Otherwise SeçAdres is asked
                        ' with lsira, the 1-based position of the row among all rows, counting the
                        ' excluded representative rows too. A "CANCEL" answer is treated as no
                        ' address.
                        lAdres = SeçAdres(lsira)
                        If lAdres.ToString = "CANCEL" Then
                            lAdres = ""
                        End If
                    End If
                    Dim lTel As String = ""
                    If myRow("belgetelefon").ToString.Trim <> "" Then
                        lTel = myRow("belgetelefon").ToString.Trim
                    Else
                        ' Uses the same fallback as the address. The stored phone is used when
                        ' present; otherwise SeçTel is asked, and "CANCEL" becomes an empty phone.
                        lTel = SeçTel(lsira)
                        If lTel = "CANCEL" Then
                            lTel = ""
                        End If
                    End If
                    by = ReplaceStr(by, "ØtarafsıfatØ", System.Security.SecurityElement.Escape(UpperText(myRow("tarafSifati").ToString.Trim, True)), 1, -1, CompareMethod.Text)
                    by = ReplaceStr(by, "ØtarafØ", System.Security.SecurityElement.Escape(UpperText(myRow("kisiKurumAdi").ToString.Trim)), 1, -1, CompareMethod.Text)
                    by = ReplaceStr(by, "ØtcnoØ", System.Security.SecurityElement.Escape(UpperText(myRow("tcNo").ToString.Trim)), 1, -1, CompareMethod.Text)
                    ' The phone is appended with " - " only when both parts are present. For
                    ' example, address "X SOK. 5" with phone "555" gives "X SOK. 5 - 555". An
                    ' empty address drops the phone entirely.
                    by = ReplaceStr(by, "ØadresØ", System.Security.SecurityElement.Escape(UpperText(lAdres & IIf(lAdres <> "" And lTel <> "", " - " & lTel, ""), True)), 1, -1, CompareMethod.Text)
                    DocContent &= by
                    'Kanuni Temsilci varsa
                    If myRow("temsilci").ToString.Trim <> "" Then
                        by = rapor_contenttaraf
                        by = ReplaceStr(by, "ØtarafsıfatØ", "Kanuni Temsilcisi (Velisi)", 1, -1, CompareMethod.Text)
                        ' The temsilci value must hold at least four "<#>"-separated fields: name,
                        ' tcNo, address and phone. With fewer fields, the index lookups fail and
                        ' control goes to ErrHandle. The address and phone are joined with a
                        ' single space.
                        by = ReplaceStr(by, "ØtarafØ", System.Security.SecurityElement.Escape(UpperText(Split(myRow("temsilci").ToString.Trim, "<#>", , CompareMethod.Binary)(0).Trim)), 1, -1, CompareMethod.Text)
                        by = ReplaceStr(by, "ØtcnoØ", System.Security.SecurityElement.Escape(Split(myRow("temsilci").ToString.Trim, "<#>", , CompareMethod.Binary)(1).Trim), 1, -1, CompareMethod.Text)
                        by = ReplaceStr(by, "ØadresØ", System.Security.SecurityElement.Escape(UpperText(Split(myRow("temsilci").ToString.Trim, "<#>", , CompareMethod.Binary)(2).Trim & " " & Split(myRow("temsilci").ToString.Trim, "<#>", , CompareMethod.Binary)(3).Trim, True).Trim), 1, -1, CompareMethod.Text)
                        DocContent &= by
                    End If
                    'Vekil varsa
                    If myRow("vekil").ToString.Trim <> "" Then
                        by = rapor_contenttaraf
                        by = ReplaceStr(by, "ØtarafsıfatØ", "Vekili", 1, -1, CompareMethod.Text)
                        ' Reads the same four-field layout as the temsilci value, and the same
                        ' failure applies when fields are missing.
                        by = ReplaceStr(by, "ØtarafØ", System.Security.SecurityElement.Escape(UpperText(Split(myRow("vekil").ToString.Trim, "<#>", , CompareMethod.Binary)(0).Trim)), 1, -1, CompareMethod.Text)
                        by = ReplaceStr(by, "ØtcnoØ", System.Security.SecurityElement.Escape(Split(myRow("vekil").ToString.Trim, "<#>", , CompareMethod.Binary)(1).Trim), 1, -1, CompareMethod.Text)
                        by = ReplaceStr(by, "ØadresØ", System.Security.SecurityElement.Escape(UpperText(Split(myRow("vekil").ToString.Trim, "<#>", , CompareMethod.Binary)(2).Trim & " " & Split(myRow("vekil").ToString.Trim, "<#>", , CompareMethod.Binary)(3).Trim, True).Trim), 1, -1, CompareMethod.Text)
                        DocContent &= by
                    End If
                End If
                'Taraf Listesi
                ReDim Preserve arrayList(lTarafList)
                ' Each listed party becomes one pipe-separated entry:
                ' name|role|vasi|vekil|temsilci. The later sections read field 0 (name), field 1
                ' (role) and field 4 (temsilci). The array starts with one empty element, so if no
                ' party is added, element 0 stays empty.
                arrayList(lTarafList) = UpperText(myRow("kisiKurumAdi").ToString.Trim) & "|" & UpperText(myRow("tarafSifati").ToString.Trim, True) & "|" & UpperText(myRow("vasi").ToString.Trim, True) & "|" & UpperText(myRow("vekil").ToString.Trim, True) & "|" & UpperText(myRow("temsilci").ToString.Trim, True)
                lTarafList = lTarafList + 1
            End If
            ' The counter advances for every row, including excluded ones, so lsira always matches
            ' the row's position in the reader result.
            lsira += 1
        Next
        'F:Raporlama tarihi, suç ve Uzlaştırma sonucu
        cx = rapor_content3
        ' The report date is inserted exactly as stored in the grid, without escaping.
        cx = ReplaceStr(cx, "ØraportarihiØ", Dosya("raporTarihi").Value, 1, -1, CompareMethod.Text)
        cx = ReplaceStr(cx, "ØsuçØ", System.Security.SecurityElement.Escape(Dosya("suç").Value), 1, -1, CompareMethod.Text)
        cy = ""
        ' Maps the outcome code to the result line in the header section. Codes 4 and 5 share the
        ' same text. Any code not listed leaves the result placeholder empty.
        If lTip = 11 Then cy = "UZLAŞMA GERÇEKLEŞTİ (Edimli)"
        If lTip = 12 Then cy = "UZLAŞMA GERÇEKLEŞTİ (Edimsiz)"
        If lTip = 2 Then cy = "UZLAŞMA GERÇEKLEŞMEDİ"
        If lTip = 31 Then cy = "KISMİ UZLAŞMA GERÇEKLEŞTİ (Edimli)"
        If lTip = 32 Then cy = "KISMİ UZLAŞMA GERÇEKLEŞTİ (Edimsiz)"
        If lTip = 4 Then cy = "TEKLİF AŞAMASINDA OLUMSUZ OLARAK SONUÇLANDI"
        If lTip = 5 Then cy = "TEKLİF AŞAMASINDA OLUMSUZ OLARAK SONUÇLANDI"
        cx = ReplaceStr(cx, "ØsonuçØ", cy, 1, -1, CompareMethod.Text)
        DocContent &= cx

        'F:Yapılan Masraf
        do1 = rapor_contentmasraf
        do1 = ReplaceStr(do1, "ØmasrafØ", System.Security.SecurityElement.Escape(lMasraf), 1, -1, CompareMethod.Text)
        DocContent &= do1

        'F:Gelismeler
        if1 = ""
        ' The narrative section starts with the fixed opening paragraph. One paragraph per party
        ' follows, then a closing paragraph.
        if1 = ReplaceStr(rapor_content4ilk, "ØgirişmetniØ", "İfade tutanakları ve olayın genel hatları incelendikten sonra, uzlaştırma süreci başlatılmış olup, hazırlık çalışmaları sonucunda;", 1, -1, CompareMethod.Text)

        ' Each case walks arrayList in order and skips empty entries. It puts an empty paragraph
        ' between consecutive party paragraphs and writes one sentence per party. The cases differ
        ' only in the sentence wording.
        Select Case lTip
            Case 11
                Dim s1 As String = ""
                For i1 = arrayList.GetLowerBound(0) To arrayList.GetUpperBound(0)
                    If arrayList(i1).Trim <> "" Then
                        If i1 > arrayList.GetLowerBound(0) Then
                            ' The check uses the array index, not whether an earlier entry was
                            ' written. The first element never gets a separator in front of it.
                            if1 &= ReplaceStr(rapor_content4parag, "ØgelişmemetniØ", "", 1, -1, CompareMethod.Text)
                        End If
                        ' The name is rendered with UpperText's second argument set to True. Its
                        ' last space-separated word is then re-rendered with UpperText's default
                        ' form. For "ahmet yılmaz", the surname "yılmaz" is the word re-rendered.
                        in1 = UpperText(Split(arrayList(i1), "|")(0), True)
                        is1 = Split(Split(arrayList(i1), "|")(0), " ")(Split(Split(arrayList(i1), "|")(0), " ").GetUpperBound(0)).Trim
                        in1 = ReplaceStr(in1, " " & is1, " " & UpperText(is1), 1, -1, CompareMethod.Text)
                        ll = UpperText(Split(arrayList(i1), "|")(1), True)
                        ' lm is the role, then the name, then, when field 4 is set, the legal
                        ' representative's name, which is the part of the temsilci value before
                        ' its first "<#>".
                        lm = ll & " " & in1 & IIf(Split(arrayList(i1), "|")(4).Trim <> "", " (Kanuni Temsilcisi: " & UpperText(Split(Split(arrayList(i1), "|")(4), "<#>")(0).Trim, True) & ")", "")

                        s1 = ""
                        ' Roles on the complainant side (müşteki, şikayetçi, katılan, mağdur,
                        ' zarar gören) are compared case-insensitively. These roles get the
                        ' wording in which the obligation is received; every other role gets the
                        ' wording in which it is performed.
                        If StrComp(ll, "müşteki", CompareMethod.Text) = 0 Or StrComp(ll, "şikayetçi", CompareMethod.Text) = 0 Or StrComp(ll, "katılan", CompareMethod.Text) = 0 Or StrComp(ll, "mağdur", CompareMethod.Text) = 0 Or StrComp(ll, "zarar gören", CompareMethod.Text) = 0 Then
                            ' "taraf(lar)" is used instead of "taraf" only when more than two
                            ' parties were listed.
                            s1 = lm & " ile yukarıda belirtilen iletişim bilgileri aracılığı ile görüşme sağlanmıştır. Kendisi, adına tanzim edilmiş olan Uzlaşma Teklif Formunu KABUL EDİYORUM ibaresi ile imza altına almış olup, .................... uzlaşma ediminin yerine getirilmesi karşılığı ve neticesinde, işbu uzlaştırma dosyası kapsamında bulunan karşı " & IIf(lTarafList > 2, "taraf(lar)", "taraf") & " ile uzlaşmayı kabul ettiğini beyan etmiştir."
                        Else
                            s1 = lm & " ile yukarıda belirtilen iletişim bilgileri aracılığı ile görüşme sağlanmıştır. Kendisi, adına tanzim edilmiş olan Uzlaşma Teklif Formunu KABUL EDİYORUM ibaresi ile imza altına almış olup, .................... uzlaşma edimini yerine getirmeyi kabul etmiş, işbu uzlaştırma dosyası kapsamında bulunan karşı " & IIf(lTarafList > 2, "taraf(lar)", "taraf") & " ile uzlaşmayı kabul ettiğini beyan etmiştir."
                        End If
                        if1 &= ReplaceStr(rapor_content4parag, "ØgelişmemetniØ", System.Security.SecurityElement.Escape(s1), 1, -1, CompareMethod.Text)
                    End If
                Next

            Case 12
                Dim s1 As String = ""
                For i1 = arrayList.GetLowerBound(0) To arrayList.GetUpperBound(0)
                    If arrayList(i1).Trim <> "" Then
                        If i1 > arrayList.GetLowerBound(0) Then
                            if1 &= ReplaceStr(rapor_content4parag, "ØgelişmemetniØ", "", 1, -1, CompareMethod.Text)
                        End If
                        in1 = UpperText(Split(arrayList(i1), "|")(0), True)
                        is1 = Split(Split(arrayList(i1), "|")(0), " ")(Split(Split(arrayList(i1), "|")(0), " ").GetUpperBound(0)).Trim
                        in1 = ReplaceStr(in1, " " & is1, " " & UpperText(is1), 1, -1, CompareMethod.Text)
                        ll = UpperText(Split(arrayList(i1), "|")(1), True)
                        lm = ll & " " & in1 & IIf(Split(arrayList(i1), "|")(4).Trim <> "", " (Kanuni Temsilcisi: " & UpperText(Split(Split(arrayList(i1), "|")(4), "<#>")(0).Trim, True) & ")", "")
                        s1 = ""
                        ' Code 12 uses one sentence for every role, because no obligation is
                        ' involved.
                        s1 = lm & " ile yukarıda belirtilen iletişim bilgileri aracılığı ile görüşme sağlanmıştır. Kendisi, adına tanzim edilmiş olan Uzlaşma Teklif Formunu KABUL EDİYORUM ibaresi ile imza altına almış olup, işbu uzlaştırma dosyası kapsamında bulunan karşı " & IIf(lTarafList > 2, "taraf(lar)", "taraf") & " ile herhangi bir edim talep etmeksizin uzlaşmayı kabul ettiğini beyan etmiştir."

                        if1 &= ReplaceStr(rapor_content4parag, "ØgelişmemetniØ", System.Security.SecurityElement.Escape(s1), 1, -1, CompareMethod.Text)
                    End If
                Next
            Case 2
                Dim s1 As String = ""
                For i1 = arrayList.GetLowerBound(0) To arrayList.GetUpperBound(0)
                    If arrayList(i1).Trim <> "" Then
                        If i1 > arrayList.GetLowerBound(0) Then
                            if1 &= ReplaceStr(rapor_content4parag, "ØgelişmemetniØ", "", 1, -1, CompareMethod.Text)
                        End If
                        in1 = UpperText(Split(arrayList(i1), "|")(0), True)
                        is1 = Split(Split(arrayList(i1), "|")(0), " ")(Split(Split(arrayList(i1), "|")(0), " ").GetUpperBound(0)).Trim
                        in1 = ReplaceStr(in1, " " & is1, " " & UpperText(is1), 1, -1, CompareMethod.Text)
                        ll = UpperText(Split(arrayList(i1), "|")(1), True)
                        lm = ll & " " & in1 & IIf(Split(arrayList(i1), "|")(4).Trim <> "", " (Kanuni Temsilcisi: " & UpperText(Split(Split(arrayList(i1), "|")(4), "<#>")(0).Trim, True) & ")", "")
                        s1 = ""
                        ' For a failed settlement, complainant-side roles get a refusal sentence.
                        ' Other roles get a sentence whose reason and statement are left as dotted
                        ' blanks to be filled in by hand.
                        If StrComp(ll, "müşteki", CompareMethod.Text) = 0 Or StrComp(ll, "şikayetçi", CompareMethod.Text) = 0 Or StrComp(ll, "katılan", CompareMethod.Text) = 0 Or StrComp(ll, "mağdur", CompareMethod.Text) = 0 Or StrComp(ll, "zarar gören", CompareMethod.Text) = 0 Then
                            s1 = lm & " ile yukarıda belirtilen iletişim bilgileri aracılığı ile görüşme sağlanmıştır. Kendisi, adına tanzim edilmiş olan Uzlaşma Teklif Formunu KABUL EDİYORUM ibaresi ile imza altına almış ise de, ................... sebebiyle, işbu uzlaştırma dosyası kapsamında bulunan karşı " & IIf(lTarafList > 2, "taraf(lar)", "taraf") & " ile uzlaşmayı kabul etmediğini beyan etmiştir."
                        Else
                            s1 = lm & " ile yukarıda belirtilen iletişim bilgileri aracılığı ile görüşme sağlanmıştır. Kendisi, adına tanzim edilmiş olan Uzlaşma Teklif Formunu KABUL EDİYORUM ibaresi ile imza altına almış ise de, ................... sebebiyle ................... beyan etmiştir."
                        End If
                        if1 &= ReplaceStr(rapor_content4parag, "ØgelişmemetniØ", System.Security.SecurityElement.Escape(s1), 1, -1, CompareMethod.Text)
                    End If
                Next
            Case 31
                Dim s1 As String = ""
                For i1 = arrayList.GetLowerBound(0) To arrayList.GetUpperBound(0)
                    If arrayList(i1).Trim <> "" Then
                        If i1 > arrayList.GetLowerBound(0) Then
                            if1 &= ReplaceStr(rapor_content4parag, "ØgelişmemetniØ", "", 1, -1, CompareMethod.Text)
                        End If
                        in1 = UpperText(Split(arrayList(i1), "|")(0), True)
                        is1 = Split(Split(arrayList(i1), "|")(0), " ")(Split(Split(arrayList(i1), "|")(0), " ").GetUpperBound(0)).Trim
                        in1 = ReplaceStr(in1, " " & is1, " " & UpperText(is1), 1, -1, CompareMethod.Text)
                        ll = UpperText(Split(arrayList(i1), "|")(1), True)
                        lm = ll & " " & in1 & IIf(Split(arrayList(i1), "|")(4).Trim <> "", " (Kanuni Temsilcisi: " & UpperText(Split(Split(arrayList(i1), "|")(4), "<#>")(0).Trim, True) & ")", "")

                        s1 = ""
                        ' The partial-settlement wording leaves the settling counterpart and the
                        ' obligation as dotted blanks for every role.
                        s1 = lm & " ile yukarıda belirtilen iletişim bilgileri aracılığı ile görüşme sağlanmıştır. Kendisi, adına tanzim edilmiş olan Uzlaşma Teklif Formunu KABUL EDİYORUM ibaresi ile imza altına almış olup, .................... uzlaşma ediminin yerine getirilmesi karşılığı ve neticesinde, .................... ile uzlaşmayı kabul ettiğini, diğer " & IIf(lTarafList > 2, "taraf(lar)", "taraf") & " ile uzlaşmayı kabul etmediğini beyan etmiştir."
                        if1 &= ReplaceStr(rapor_content4parag, "ØgelişmemetniØ", System.Security.SecurityElement.Escape(s1), 1, -1, CompareMethod.Text)
                    End If
                Next
            Case 32
                Dim s1 As String = ""
                For i1 = arrayList.GetLowerBound(0) To arrayList.GetUpperBound(0)
                    If arrayList(i1).Trim <> "" Then
                        If i1 > arrayList.GetLowerBound(0) Then
                            if1 &= ReplaceStr(rapor_content4parag, "ØgelişmemetniØ", "", 1, -1, CompareMethod.Text)
                        End If
                        in1 = UpperText(Split(arrayList(i1), "|")(0), True)
                        is1 = Split(Split(arrayList(i1), "|")(0), " ")(Split(Split(arrayList(i1), "|")(0), " ").GetUpperBound(0)).Trim
                        in1 = ReplaceStr(in1, " " & is1, " " & UpperText(is1), 1, -1, CompareMethod.Text)
                        ll = UpperText(Split(arrayList(i1), "|")(1), True)
                        lm = ll & " " & in1 & IIf(Split(arrayList(i1), "|")(4).Trim <> "", " (Kanuni Temsilcisi: " & UpperText(Split(Split(arrayList(i1), "|")(4), "<#>")(0).Trim, True) & ")", "")
                        s1 = ""
                        s1 = lm & " ile yukarıda belirtilen iletişim bilgileri aracılığı ile görüşme sağlanmıştır. Kendisi, adına tanzim edilmiş olan Uzlaşma Teklif Formunu KABUL EDİYORUM ibaresi ile imza altına almış olup, .................... ile herhangi bir edim talep etmeksizin uzlaşmayı kabul ettiğini, diğer " & IIf(lTarafList > 2, "taraf(lar)", "taraf") & " ile uzlaşmayı kabul etmediğini beyan etmiştir."
                        if1 &= ReplaceStr(rapor_content4parag, "ØgelişmemetniØ", System.Security.SecurityElement.Escape(s1), 1, -1, CompareMethod.Text)
                    End If
                Next
            Case 4, 5
                Dim s1 As String = ""
                For i1 = arrayList.GetLowerBound(0) To arrayList.GetUpperBound(0)
                    If arrayList(i1).Trim <> "" Then
                        If i1 > arrayList.GetLowerBound(0) Then
                            if1 &= ReplaceStr(rapor_content4parag, "ØgelişmemetniØ", "", 1, -1, CompareMethod.Text)
                        End If
                        in1 = UpperText(Split(arrayList(i1), "|")(0), True)
                        is1 = Split(Split(arrayList(i1), "|")(0), " ")(Split(Split(arrayList(i1), "|")(0), " ").GetUpperBound(0)).Trim
                        in1 = ReplaceStr(in1, " " & is1, " " & UpperText(is1), 1, -1, CompareMethod.Text)
                        ll = UpperText(Split(arrayList(i1), "|")(1), True)
                        lm = ll & " " & in1 & IIf(Split(arrayList(i1), "|")(4).Trim <> "", " (Kanuni Temsilcisi: " & UpperText(Split(Split(arrayList(i1), "|")(4), "<#>")(0).Trim, True) & ")", "")
                        s1 = ""
                        ' Codes 4 and 5 leave both the acceptance word and the statement as
                        ' blanks. No role is distinguished.
                        s1 = lm & " ile yukarıda belirtilen iletişim bilgileri aracılığı ile görüşme sağlanmıştır. Kendisi, adına tanzim edilmiş olan Uzlaşma Teklif Formunu KABUL ............. ibaresi ile imza altına almış olup, .................... beyan etmiştir."

                        if1 &= ReplaceStr(rapor_content4parag, "ØgelişmemetniØ", System.Security.SecurityElement.Escape(s1), 1, -1, CompareMethod.Text)
                    End If
                Next
        End Select
        ' Adds a final empty paragraph after the last party paragraph, before the conclusion.
        if1 &= ReplaceStr(rapor_content4parag, "ØgelişmemetniØ", "", 1, -1, CompareMethod.Text)

        'F:Sonuç
        cy = ""
        ' The conclusion wording for each code. As in the header, codes 4 and 5 share a sentence.
        If lTip = 11 Then cy = "EDİM KARŞILIĞINDA UZLAŞMA GERÇEKLEŞMİŞTİR"
        If lTip = 12 Then cy = "EDİMSİZ OLARAK UZLAŞMA GERÇEKLEŞMİŞTİR"
        If lTip = 2 Then cy = "UZLAŞMA GERÇEKLEŞMEMİŞTİR"
        If lTip = 31 Then cy = "EDİM KARŞILIĞINDA KISMİ UZLAŞMA GERÇEKLEŞMİŞTİR"
        If lTip = 32 Then cy = "EDİMSİZ OLARAK KISMİ UZLAŞMA GERÇEKLEŞMİŞTİR"
        If lTip = 4 Then cy = "UZLAŞTIRMA SÜRECİ TEKLİF AŞAMASINDA OLUMSUZ OLARAK SONUÇLANMIŞTIR"
        If lTip = 5 Then cy = "UZLAŞTIRMA SÜRECİ TEKLİF AŞAMASINDA OLUMSUZ OLARAK SONUÇLANMIŞTIR"
        ln = 1
        ' The page count ln is fixed at 1. The number of copies is 2 for lTip 4 and lTarafList + 1
        ' for every other code. For example, three listed parties give "4 (" followed by
        ' NumberToText(4) and ")".
        if1 &= ReplaceStr(rapor_content4son, "ØsonuçmetniØ", "Tarafların beyan ve eylemleri doğrultusunda " & UpperText(cy) & ". İşbu uzlaştırma raporu " & ln & " (" & NumberToText(CInt(Val(ln))) & ") sayfadan ibaret olup, " & IIf(lTip = 4, 2, lTarafList + 1) & " (" & IIf(lTip = 4, "iki", NumberToText(lTarafList + 1)) & ") suret olarak imza altına alınmıştır.", 1, -1, CompareMethod.Text)
        DocContent &= if1
        'F:İmzalar
        lo = rapor_contentimza

        ' Codes 4 and 5 produce one signature block. Only the mediator appears in it, in slot 4,
        ' and lp is set so that the fallback block below is skipped.
        If lTip = 4 Or lTip = 5 Then
            lp = True
            lq = UpperText(Isim, True)
            ' The mediator's name gets the same treatment as party names: the whole name with the
            ' True form, then its last word with the default form.
            lr = Split(Isim, " ")(Split(Isim, " ").GetUpperBound(0)).Trim
            lq = ReplaceStr(lq, " " & lr, " " & UpperText(lr), 1, -1, CompareMethod.Text)
            lo = ReplaceStr(lo, "Øtaraf1Ø", "", 1, -1, CompareMethod.Text)
            lo = ReplaceStr(lo, "Øsıfat1Ø", "", 1, -1, CompareMethod.Text)
            lo = ReplaceStr(lo, "Øtaraf2Ø", "", 1, -1, CompareMethod.Text)
            lo = ReplaceStr(lo, "Øsıfat2Ø", "", 1, -1, CompareMethod.Text)
            lo = ReplaceStr(lo, "Øtaraf3Ø", "", 1, -1, CompareMethod.Text)
            lo = ReplaceStr(lo, "Øsıfat3Ø", "", 1, -1, CompareMethod.Text)
            lo = ReplaceStr(lo, "Øtaraf4Ø", System.Security.SecurityElement.Escape(lq), 1, -1, CompareMethod.Text)
            lo = ReplaceStr(lo, "Øsıfat4Ø", "Uzlaştırmacı", 1, -1, CompareMethod.Text)
            DocContent &= lo
            lo = rapor_contentimza
        Else
            lp = False
            ' Each signature fragment has four slots. ls counts the next free slot, and parties
            ' fill slots 1 to 4 in order.
            ls = 1
            For i1 = arrayList.GetLowerBound(0) To arrayList.GetUpperBound(0)
                in1 = UpperText(Split(arrayList(i1), "|")(0), True)
                is1 = Split(Split(arrayList(i1), "|")(0), " ")(Split(Split(arrayList(i1), "|")(0), " ").GetUpperBound(0)).Trim
                in1 = ReplaceStr(in1, " " & is1, " " & UpperText(is1), 1, -1, CompareMethod.Text)
                ll = UpperText(Split(arrayList(i1), "|")(1), True)
                If Split(arrayList(i1), "|")(4).Trim <> "" Then
                    ll = ll & StrDup(30, " ") & UpperText(Split(Split(arrayList(i1), "|")(4), "<#>")(0).Trim, True) & StrDup(30, " ") & "Kanuni Temsilcisi"
                End If
                lo = ReplaceStr(lo, "Øtaraf" & ls.ToString.Trim & "Ø", System.Security.SecurityElement.Escape(in1), 1, -1, CompareMethod.Text)
                lo = ReplaceStr(lo, "Øsıfat" & ls.ToString.Trim & "Ø", System.Security.SecurityElement.Escape(ll), 1, -1, CompareMethod.Text)
                ' A block is flushed when its fourth slot is filled or the last entry is reached.
                ' Unused slots 1 to 3 are blanked. If slot 4 is still free, the mediator goes
                ' there. For example, two parties fill slots 1 and 2 and the mediator takes slot
                ' 4. Five parties fill one full block and then a second block with party 5 in slot
                ' 1 and the mediator in slot 4.
                If ls >= 4 Or i1 = arrayList.GetUpperBound(0) Then
                    lo = ReplaceStr(lo, "Øtaraf1Ø", "", 1, -1, CompareMethod.Text)
                    lo = ReplaceStr(lo, "Øsıfat1Ø", "", 1, -1, CompareMethod.Text)
                    lo = ReplaceStr(lo, "Øtaraf2Ø", "", 1, -1, CompareMethod.Text)
                    lo = ReplaceStr(lo, "Øsıfat2Ø", "", 1, -1, CompareMethod.Text)
                    lo = ReplaceStr(lo, "Øtaraf3Ø", "", 1, -1, CompareMethod.Text)
                    lo = ReplaceStr(lo, "Øsıfat3Ø", "", 1, -1, CompareMethod.Text)
                    If InStr(1, lo, "Øtaraf4Ø", CompareMethod.Text) > 0 Then
                        lp = True
                        lq = UpperText(Isim, True)
                        lr = Split(Isim, " ")(Split(Isim, " ").GetUpperBound(0)).Trim
                        lq = ReplaceStr(lq, " " & lr, " " & UpperText(lr), 1, -1, CompareMethod.Text)
                        lo = ReplaceStr(lo, "Øtaraf4Ø", System.Security.SecurityElement.Escape(lq), 1, -1, CompareMethod.Text)
                        lo = ReplaceStr(lo, "Øsıfat4Ø", "Uzlaştırmacı", 1, -1, CompareMethod.Text)
                    Else
                        lo = ReplaceStr(lo, "Øtaraf4Ø", "", 1, -1, CompareMethod.Text)
                        lo = ReplaceStr(lo, "Øsıfat4Ø", "", 1, -1, CompareMethod.Text)
                    End If
                    DocContent &= lo
                    lo = rapor_contentimza
                    ' A fresh template is taken after each flush, and the slot counter restarts at
                    ' 1 for the next block.
                    ls = 1
                Else
                    ls = ls + 1
                End If
            Next
        End If
        ' This runs when the last block had all four slots taken by parties, as with exactly four
        ' parties. It appends an extra block that holds only the mediator.
        If lp = False Then
            lo = rapor_contentimza
            lo = ReplaceStr(lo, "Øtaraf1Ø", "", 1, -1, CompareMethod.Text)
            lo = ReplaceStr(lo, "Øsıfat1Ø", "", 1, -1, CompareMethod.Text)
            lo = ReplaceStr(lo, "Øtaraf2Ø", "", 1, -1, CompareMethod.Text)
            lo = ReplaceStr(lo, "Øsıfat2Ø", "", 1, -1, CompareMethod.Text)
            lo = ReplaceStr(lo, "Øtaraf3Ø", "", 1, -1, CompareMethod.Text)
            lo = ReplaceStr(lo, "Øsıfat3Ø", "", 1, -1, CompareMethod.Text)
            lp = True
            lq = UpperText(Isim, True)
            lr = Split(Isim, " ")(Split(Isim, " ").GetUpperBound(0)).Trim
            lq = ReplaceStr(lq, " " & lr, " " & UpperText(lr), 1, -1, CompareMethod.Text)
            lo = ReplaceStr(lo, "Øtaraf4Ø", System.Security.SecurityElement.Escape(lq), 1, -1, CompareMethod.Text)
            lo = ReplaceStr(lo, "Øsıfat4Ø", "Uzlaştırmacı", 1, -1, CompareMethod.Text)
            DocContent &= lo
        End If
        lt = rapor_contentson
        ' When the user chose judge approval, the prosecutor's name is blanked and the approving
        ' office becomes "Hakim". Otherwise the prosecutor from the grid row and the prosecutor
        ' title are used.
        If lMakam Then
            lt = ReplaceStr(lt, "ØsavcıØ", "", 1, -1, CompareMethod.Text)
            lt = ReplaceStr(lt, "ØmakamØ", "Hakim", 1, -1, CompareMethod.Text)
        Else
            lt = ReplaceStr(lt, "ØsavcıØ", System.Security.SecurityElement.Escape(Dosya("savcı").Value.ToString), 1, -1, CompareMethod.Text)
            lt = ReplaceStr(lt, "ØmakamØ", "Cumhuriyet Savcısı", 1, -1, CompareMethod.Text)
        End If

        DocContent &= lt

        If DocContent = "" Then GoTo ExitSend

        ' The package written at the start is reopened for update. Every entry whose file name,
        ' rendered by UpperText, equals "DOCUMENT.XML" gets the assembled content. The match uses
        ' the file name alone, so its folder does not matter.
        Using archive As ZipArchive = ZipFile.Open(docfile, ZipArchiveMode.Update)
            For Each entry As ZipArchiveEntry In archive.Entries
                If UpperText(entry.Name, False) = "DOCUMENT.XML" Then
                    If entry IsNot Nothing Then
                        ' Clear the file contents
                        Using writer As New StreamWriter(entry.Open())
                            ' Truncating first ensures that no bytes from the template's longer
                            ' XML remain after the new content.
                            writer.BaseStream.SetLength(0)
                            writer.Flush()
                        End Using

                        ' Write new content to the file
                        Using writer As New StreamWriter(entry.Open())
                            ' The content is written through a StreamWriter created without an
                            ' explicit encoding, which means UTF-8 in .NET.
                            writer.BaseStream.Seek(0, SeekOrigin.Begin)
                            writer.Write(DocContent)
                            writer.Flush()
                        End Using

                    End If
                End If
            Next

        End Using

        GoTo ExitSend
ErrHandle:
        ' Puts the error description on the clipboard and logs it under this method's name.
        ' Because lu is empty, no prefix or parentheses are added. The method returns "description
        ' (number)".
        Clipboard.Clear()
        Clipboard.SetText(Err.Description)
        Dim lHata As String = Err.Description & " (" & Err.Number & ")"
        lu = ""
        WriteLog(Err, lu & IIf(lu <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(lu <> "", ")", ""), "")
        Return lHata
ExitSend:
        Return ""
    End Function

End Class
