' Builds a mediation offer form for one case row and one party row and either saves it as a UDF
' document or fills a DOCX template and opens it in Word or LibreOffice Writer. InitForm reads the
' case and the party from the DosyaList and TarafList grids. Address and phone come from the party
' row, or from a picker when blank. It fills bracketed placeholders in a markup string for the UDF
' route and Ø-delimited placeholders in an XML template for the DOCX route. When the party has a
' representative, both routes add a fourth table column and fill the representative's fields. The
' preferred editor can be stored per user in the SQLite table tc through the shared Connection.
Imports System.IO
Imports System.IO.Compression
Imports System.Runtime.InteropServices.ComTypes
Imports Elreto.DBOperations
Imports System.Xml
Imports Elreto.SMS
Imports System.Management
Imports System.Data.SQLite

Partial Public Class MainFrm
    Inherits Form

    ''' <summary>
    ''' lRowDosya and lRowTaraf are 1-based row numbers, and every grid access subtracts one.
    ''' lMethod chooses the output: 0 writes a UDF file, 1 (the default) writes a DOCX and opens it,
    ''' and any other value produces no document. Every path that stops early jumps to
    ''' RestoreCursor, so the wait cursor is always put back.
    ''' </summary>
    Private Sub InitForm(lRowDosya As Long, lRowTaraf As Long, Optional lMethod As Integer = 1)

        ' Each failing statement is skipped and execution goes on at the next line. The only error
        ' check is Err.Number after the DOCX zip step, so errors anywhere else produce no message.
        On Error Resume Next

        ' The current cursor is saved here so that RestoreCursor can put it back on every exit
        ' path.
        Dim curCursor As Cursor = Cursor
        Cursor = Cursors.WaitCursor

        ' Inside this With, a bare .Item(...) reads from the case row. Party fields are always
        ' read through TarafList with lRowTaraf - 1.
        With DosyaList.ListObject.Rows(lRowDosya - 1).Cells

                ' The case number becomes the folder name. A slash cannot appear in a Windows path
                ' segment, so "12/345" becomes "12-345".
                Dim esasNoText = ReplaceStr(.Item("esasNo").Value, "/", "-", 1, -1, CompareMethod.Text)
                ' The base folder is created first and then the per-case subfolder. Both calls run
                ' even when the folders already exist, and these folders stay on disk even if the
                ' user cancels later.
                My.Computer.FileSystem.CreateDirectory(MyDocumentsPath)
                My.Computer.FileSystem.CreateDirectory(MyDocumentsPath & "\" & esasNoText)
                ' The UDF and DOCX paths share one base name, made of the party name passed
                ' through FixPath and the text from Tarihle. They differ only in extension, and
                ' both sit in the case folder.
                Dim savePath As String = MyDocumentsPath & "\" & esasNoText & "\" & "teklif_formu " & FixPath(TarafList.ListObject.Rows(lRowTaraf - 1).Cells.Item("kisiKurumAdi").Value & "") & " " & Tarihle(Now.ToString, False) & ".udf"
                Dim docxPath As String = MyDocumentsPath & "\" & esasNoText & "\" & "teklif_formu " & FixPath(TarafList.ListObject.Rows(lRowTaraf - 1).Cells.Item("kisiKurumAdi").Value & "") & " " & Tarihle(Now.ToString, False) & ".docx"

                Dim soruşturma, Sorgu
                ' The investigation number is used only when both the court name and the court
                ' number are empty. If either one has a value, the court and its number are joined
                ' and the label changes to match.
                If .Item("mahkemeNo").Value = "" And .Item("mahkeme").Value = "" Then
                    soruşturma = .Item("sorusturmaNo").Value.ToString
                    Sorgu = "Soruşturma No"
                Else
                    soruşturma = .Item("mahkeme").Value.ToString & " " & .Item("mahkemeNo").Value.ToString
                    Sorgu = "Mahkeme/Esas No"
                End If

                Dim adrestelefon As String = ""
                ' An address stored on the party row wins. Otherwise SeçAdres supplies one, and a
                ' returned "CANCEL" ends the method before any document is written.
                If Not TarafList.ListObject.Rows(lRowTaraf - 1).Cells.Item("belgeadres").Value.ToString.Trim = "" Then
                    adrestelefon = TarafList.ListObject.Rows(lRowTaraf - 1).Cells.Item("belgeadres").Value.ToString.Trim
                Else
                    adrestelefon = SeçAdres(lRowTaraf)
                    If adrestelefon.ToString = "CANCEL" Then GoTo RestoreCursor
                End If

                Dim Phone As String = ""
                ' The phone is chosen the same way as the address: the stored value first, then
                ' SeçTel, with "CANCEL" aborting.
                If Not TarafList.ListObject.Rows(lRowTaraf - 1).Cells.Item("belgetelefon").Value.ToString.Trim = "" Then
                    Phone = TarafList.ListObject.Rows(lRowTaraf - 1).Cells.Item("belgetelefon").Value.ToString.Trim
                Else
                    Phone = SeçTel(lRowTaraf)
                    If Phone = "CANCEL" Then GoTo RestoreCursor
                End If

                ' sContent is built first with bracketed placeholders such as [taraf]. Those are
                ' all replaced after the whole string exists, so new fixed text must not contain a
                ' bracketed token that matches a placeholder name.
                Dim sContent As String
                sContent = "<pageFormat mediaSizeName=" & Chr(34) & "1" & Chr(34) & " leftMargin=" & Chr(34) & "56.69291305541992" & Chr(34) & " rightMargin=" & Chr(34) & "56.69291305541992" & Chr(34) & " topMargin=" & Chr(34) & "34.17322826385498" & Chr(34) & " bottomMargin=" & Chr(34) & "14.17322826385498" & Chr(34) & " paperOrientation=" & Chr(34) & "1" & Chr(34) & " headerFOffset=" & Chr(34) & "20.0" & Chr(34) & " footerFOffset=" & Chr(34) & "20.0" & Chr(34) & " />" & vbCrLf
                sContent = sContent & "<paragraph size=" & Chr(34) & "9" & Chr(34) & " Alignment=" & Chr(34) & "1" & Chr(34) & "><structure>T.C.<bold=" & Chr(34) & "true" & Chr(34) & "></structure></paragraph>" & vbCrLf
                sContent = sContent & "<paragraph size=" & Chr(34) & "9" & Chr(34) & " Alignment=" & Chr(34) & "1" & Chr(34) & "><structure>[savcılık]<bold=" & Chr(34) & "true" & Chr(34) & "></structure></paragraph>" & vbCrLf & vbCrLf
                sContent = sContent & "<paragraph size=" & Chr(34) & "9" & Chr(34) & " Alignment=" & Chr(34) & "1" & Chr(34) & ">[soruşturmamahkeme]: [soruşturmano]</paragraph>" & vbCrLf
                sContent = sContent & "<paragraph size=" & Chr(34) & "9" & Chr(34) & " Alignment=" & Chr(34) & "1" & Chr(34) & ">Uzlaştırma No: [uzlaştırmano]</paragraph>" & vbCrLf
                sContent = sContent & "<paragraph size=" & Chr(34) & "9" & Chr(34) & " Alignment=" & Chr(34) & "1" & Chr(34) & "><structure>UZLAŞMA TEKLİF FORMU<bold=" & Chr(34) & "true" & Chr(34) & " underline=" & Chr(34) & "true" & Chr(34) & "></structure></paragraph>" & vbCrLf & vbCrLf
                sContent = sContent & "<paragraph size=" & Chr(34) & "9" & Chr(34) & " Alignment=" & Chr(34) & "3" & Chr(34) & "><structure>A.<bold=" & Chr(34) & "true" & Chr(34) & "></structure> 5271 sayılı Ceza Muhakemesi Kanunu’nun 253 ve 254’üncü maddesi çerçevesinde, soruşturma/kovuşturma konusu <structure>[suç]<bold=" & Chr(34) & "true" & Chr(34) & "></structure> [suçlar] uzlaşmaya tabi olması nedeniyle aşağıda açık kimliği belirtilen kişiye bu formun (C) bölümünde yer alan uzlaşmanın mahiyeti ile uzlaşmayı kabul veya reddetmenin hukukî sonuçları anlatılarak uzlaşma teklifinde bulunulmuştur. ...../...../..........</paragraph>" & vbCrLf & vbCrLf
                sContent = sContent & "<paragraph size=" & Chr(34) & "9" & Chr(34) & " Alignment=" & Chr(34) & "1" & Chr(34) & " FirstLineIndent=" & Chr(34) & "180.0" & Chr(34) & ">[uzlaştırmacı]</paragraph>" & vbCrLf
                sContent = sContent & "<paragraph size=" & Chr(34) & "9" & Chr(34) & " Alignment=" & Chr(34) & "1" & Chr(34) & " FirstLineIndent=" & Chr(34) & "180.0" & Chr(34) & ">[sicil]</paragraph>" & vbCrLf
                sContent = sContent & "<paragraph size=" & Chr(34) & "9" & Chr(34) & " Alignment=" & Chr(34) & "1" & Chr(34) & " FirstLineIndent=" & Chr(34) & "180.0" & Chr(34) & ">Uzlaştırmacı</paragraph>" & vbCrLf
                sContent = sContent & "<paragraph size=" & Chr(34) & "9" & Chr(34) & " Alignment=" & Chr(34) & "3" & Chr(34) & "><structure>B. UZLAŞMA TEKLİFİ YAPILAN KİŞİNİN:<bold=" & Chr(34) & "true" & Chr(34) & " underline=" & Chr(34) & "true" & Chr(34) & "></structure></paragraph>" & vbCrLf & vbCrLf
                ' Every row of the party table repeats this test. With no representative the table
                ' has 3 columns spanning 90+9+312 = 411. With one, the value column is split into
                ' 156+156, which keeps the same 411 width. Each row must add its fourth cell under
                ' the same test, or the row will not match columnCount.
                If TarafList.ListObject.Rows(lRowTaraf - 1).Cells.Item("temsilci").Value.ToString.Trim = "" Then
                    sContent = sContent & "<table tableName=" & Chr(34) & "Sabit" & Chr(34) & " columnCount=" & Chr(34) & "3" & Chr(34) & " columnSpans=" & Chr(34) & "90,9,312" & Chr(34) & " border=" & Chr(34) & "borderCell" & Chr(34) & ">" & vbCrLf
                Else
                    sContent = sContent & "<table tableName=" & Chr(34) & "Sabit" & Chr(34) & " columnCount=" & Chr(34) & "4" & Chr(34) & " columnSpans=" & Chr(34) & "90,9,156,156" & Chr(34) & " border=" & Chr(34) & "borderCell" & Chr(34) & ">" & vbCrLf
                End If
                ' Each row holds three cells: a bold label, a lone colon, and the placeholder for
                ' the party's value.
                sContent = sContent & "<row rowName=" & Chr(34) & "row1" & Chr(34) & " rowType=" & Chr(34) & "dataRow" & Chr(34) & ">" & vbCrLf
                sContent = sContent & "<cell>" & vbCrLf
                sContent = sContent & "<paragraph size=" & Chr(34) & "9" & Chr(34) & " Alignment=" & Chr(34) & "0" & Chr(34) & " LeftIndent=" & Chr(34) & "1.0" & Chr(34) & "><structure>T.C. Kimlik Numarası<bold=" & Chr(34) & "true" & Chr(34) & "></structure></paragraph>" & vbCrLf
                sContent = sContent & "</cell>" & vbCrLf
                sContent = sContent & "<cell>" & vbCrLf
                sContent = sContent & "<paragraph size=" & Chr(34) & "9" & Chr(34) & " Alignment=" & Chr(34) & "1" & Chr(34) & " LeftIndent=" & Chr(34) & "1.0" & Chr(34) & ">:</paragraph>" & vbCrLf
                sContent = sContent & "</cell>" & vbCrLf
                sContent = sContent & "<cell>" & vbCrLf
                sContent = sContent & "<paragraph size=" & Chr(34) & "9" & Chr(34) & " Alignment=" & Chr(34) & "0" & Chr(34) & " LeftIndent=" & Chr(34) & "1.0" & Chr(34) & ">[tc]</paragraph>" & vbCrLf
                sContent = sContent & "</cell>" & vbCrLf
                ' The empty Then branch means the representative's cell is appended only when
                ' temsilci has text. This keeps the row at 4 cells exactly when the table header
                ' declared 4.
                If TarafList.ListObject.Rows(lRowTaraf - 1).Cells.Item("temsilci").Value.ToString.Trim = "" Then
                Else
                    sContent = sContent & "<cell>" & vbCrLf
                    sContent = sContent & "<paragraph size=" & Chr(34) & "9" & Chr(34) & " Alignment=" & Chr(34) & "0" & Chr(34) & " LeftIndent=" & Chr(34) & "1.0" & Chr(34) & ">[vtc]</paragraph>" & vbCrLf
                    sContent = sContent & "</cell>" & vbCrLf
                End If
                sContent = sContent & "</row>" & vbCrLf
                sContent = sContent & "<row rowName=" & Chr(34) & "row2" & Chr(34) & " rowType=" & Chr(34) & "dataRow" & Chr(34) & ">" & vbCrLf
                sContent = sContent & "<cell>" & vbCrLf
                sContent = sContent & "<paragraph size=" & Chr(34) & "9" & Chr(34) & " Alignment=" & Chr(34) & "0" & Chr(34) & " LeftIndent=" & Chr(34) & "1.0" & Chr(34) & "><structure>Dosyadaki Sıfatı<bold=" & Chr(34) & "true" & Chr(34) & "></structure></paragraph>" & vbCrLf
                sContent = sContent & "</cell>" & vbCrLf
                sContent = sContent & "<cell>" & vbCrLf
                sContent = sContent & "<paragraph size=" & Chr(34) & "9" & Chr(34) & " Alignment=" & Chr(34) & "1" & Chr(34) & " LeftIndent=" & Chr(34) & "1.0" & Chr(34) & ">:</paragraph>" & vbCrLf
                sContent = sContent & "</cell>" & vbCrLf
                sContent = sContent & "<cell>" & vbCrLf
                ' [sıfat] is wrapped in bold structure here, unlike the plain placeholders in the
                ' other rows.
                sContent = sContent & "<paragraph size=" & Chr(34) & "9" & Chr(34) & " Alignment=" & Chr(34) & "0" & Chr(34) & " LeftIndent=" & Chr(34) & "1.0" & Chr(34) & "><structure>[sıfat]<bold=" & Chr(34) & "true" & Chr(34) & "></structure></paragraph>" & vbCrLf
                sContent = sContent & "</cell>" & vbCrLf
                If TarafList.ListObject.Rows(lRowTaraf - 1).Cells.Item("temsilci").Value.ToString.Trim = "" Then
                Else
                    sContent = sContent & "<cell>" & vbCrLf
                    sContent = sContent & "<paragraph size=" & Chr(34) & "9" & Chr(34) & " Alignment=" & Chr(34) & "0" & Chr(34) & " LeftIndent=" & Chr(34) & "1.0" & Chr(34) & "><structure>[vsıfat]<bold=" & Chr(34) & "true" & Chr(34) & "></structure></paragraph>" & vbCrLf
                    sContent = sContent & "</cell>" & vbCrLf
                End If
                sContent = sContent & "</row>" & vbCrLf
                sContent = sContent & "<row rowName=" & Chr(34) & "row3" & Chr(34) & " rowType=" & Chr(34) & "dataRow" & Chr(34) & ">" & vbCrLf
                sContent = sContent & "<cell>" & vbCrLf
                sContent = sContent & "<paragraph size=" & Chr(34) & "9" & Chr(34) & " Alignment=" & Chr(34) & "0" & Chr(34) & " LeftIndent=" & Chr(34) & "1.0" & Chr(34) & "><structure>Adı Soyadı<bold=" & Chr(34) & "true" & Chr(34) & "></structure></paragraph>" & vbCrLf
                sContent = sContent & "</cell>" & vbCrLf
                sContent = sContent & "<cell>" & vbCrLf
                sContent = sContent & "<paragraph size=" & Chr(34) & "9" & Chr(34) & " Alignment=" & Chr(34) & "1" & Chr(34) & " LeftIndent=" & Chr(34) & "1.0" & Chr(34) & ">:</paragraph>" & vbCrLf
                sContent = sContent & "</cell>" & vbCrLf
                sContent = sContent & "<cell>" & vbCrLf
                ' [taraf] does not match inside [vtaraf], because that token has "v" and not "["
                ' before "taraf". Both can therefore be replaced independently later.
                sContent = sContent & "<paragraph size=" & Chr(34) & "9" & Chr(34) & " Alignment=" & Chr(34) & "0" & Chr(34) & " LeftIndent=" & Chr(34) & "1.0" & Chr(34) & "><structure>[taraf]<bold=" & Chr(34) & "true" & Chr(34) & "></structure></paragraph>" & vbCrLf
                sContent = sContent & "</cell>" & vbCrLf
                If TarafList.ListObject.Rows(lRowTaraf - 1).Cells.Item("temsilci").Value.ToString.Trim = "" Then
                Else
                    sContent = sContent & "<cell>" & vbCrLf
                    sContent = sContent & "<paragraph size=" & Chr(34) & "9" & Chr(34) & " Alignment=" & Chr(34) & "0" & Chr(34) & " LeftIndent=" & Chr(34) & "1.0" & Chr(34) & "><structure>[vtaraf]<bold=" & Chr(34) & "true" & Chr(34) & "></structure></paragraph>" & vbCrLf
                    sContent = sContent & "</cell>" & vbCrLf
                End If
                sContent = sContent & "</row>" & vbCrLf
                sContent = sContent & "<row rowName=" & Chr(34) & "row4" & Chr(34) & " rowType=" & Chr(34) & "dataRow" & Chr(34) & ">" & vbCrLf
                sContent = sContent & "<cell>" & vbCrLf
                sContent = sContent & "<paragraph size=" & Chr(34) & "9" & Chr(34) & " Alignment=" & Chr(34) & "0" & Chr(34) & " LeftIndent=" & Chr(34) & "1.0" & Chr(34) & "><structure>Baba ve Anne Adı<bold=" & Chr(34) & "true" & Chr(34) & "></structure></paragraph>" & vbCrLf
                sContent = sContent & "</cell>" & vbCrLf
                sContent = sContent & "<cell>" & vbCrLf
                sContent = sContent & "<paragraph size=" & Chr(34) & "9" & Chr(34) & " Alignment=" & Chr(34) & "1" & Chr(34) & " LeftIndent=" & Chr(34) & "1.0" & Chr(34) & ">:</paragraph>" & vbCrLf
                sContent = sContent & "</cell>" & vbCrLf
                sContent = sContent & "<cell>" & vbCrLf
                sContent = sContent & "<paragraph size=" & Chr(34) & "9" & Chr(34) & " Alignment=" & Chr(34) & "0" & Chr(34) & " LeftIndent=" & Chr(34) & "1.0" & Chr(34) & ">[babaana]</paragraph>" & vbCrLf
                sContent = sContent & "</cell>" & vbCrLf
                If TarafList.ListObject.Rows(lRowTaraf - 1).Cells.Item("temsilci").Value.ToString.Trim = "" Then
                Else
                    sContent = sContent & "<cell>" & vbCrLf
                    sContent = sContent & "<paragraph size=" & Chr(34) & "9" & Chr(34) & " Alignment=" & Chr(34) & "0" & Chr(34) & " LeftIndent=" & Chr(34) & "1.0" & Chr(34) & ">[vbabaana]</paragraph>" & vbCrLf
                    sContent = sContent & "</cell>" & vbCrLf
                End If
                sContent = sContent & "</row>" & vbCrLf
                sContent = sContent & "<row rowName=" & Chr(34) & "row5" & Chr(34) & " rowType=" & Chr(34) & "dataRow" & Chr(34) & ">" & vbCrLf
                sContent = sContent & "<cell>" & vbCrLf
                sContent = sContent & "<paragraph size=" & Chr(34) & "9" & Chr(34) & " Alignment=" & Chr(34) & "0" & Chr(34) & " LeftIndent=" & Chr(34) & "1.0" & Chr(34) & "><structure>Doğum Yeri ve Tarihi<bold=" & Chr(34) & "true" & Chr(34) & "></structure></paragraph>" & vbCrLf
                sContent = sContent & "</cell>" & vbCrLf
                sContent = sContent & "<cell>" & vbCrLf
                sContent = sContent & "<paragraph size=" & Chr(34) & "9" & Chr(34) & " Alignment=" & Chr(34) & "1" & Chr(34) & " LeftIndent=" & Chr(34) & "1.0" & Chr(34) & ">:</paragraph>" & vbCrLf
                sContent = sContent & "</cell>" & vbCrLf
                sContent = sContent & "<cell>" & vbCrLf
                sContent = sContent & "<paragraph size=" & Chr(34) & "9" & Chr(34) & " Alignment=" & Chr(34) & "0" & Chr(34) & " LeftIndent=" & Chr(34) & "1.0" & Chr(34) & ">[doğumyeritarihi]</paragraph>" & vbCrLf
                sContent = sContent & "</cell>" & vbCrLf
                If TarafList.ListObject.Rows(lRowTaraf - 1).Cells.Item("temsilci").Value.ToString.Trim = "" Then
                Else
                    sContent = sContent & "<cell>" & vbCrLf
                    sContent = sContent & "<paragraph size=" & Chr(34) & "9" & Chr(34) & " Alignment=" & Chr(34) & "0" & Chr(34) & " LeftIndent=" & Chr(34) & "1.0" & Chr(34) & ">[vdoğumyeritarihi]</paragraph>" & vbCrLf
                    sContent = sContent & "</cell>" & vbCrLf
                End If
                sContent = sContent & "</row>" & vbCrLf
                sContent = sContent & "<row rowName=" & Chr(34) & "row6" & Chr(34) & " rowType=" & Chr(34) & "dataRow" & Chr(34) & ">" & vbCrLf
                sContent = sContent & "<cell>" & vbCrLf
                sContent = sContent & "<paragraph size=" & Chr(34) & "9" & Chr(34) & " Alignment=" & Chr(34) & "0" & Chr(34) & " LeftIndent=" & Chr(34) & "1.0" & Chr(34) & "><structure>Adres ve İletişim Bilgileri<bold=" & Chr(34) & "true" & Chr(34) & "></structure></paragraph>" & vbCrLf
                sContent = sContent & "</cell>" & vbCrLf
                sContent = sContent & "<cell>" & vbCrLf
                sContent = sContent & "<paragraph size=" & Chr(34) & "9" & Chr(34) & " Alignment=" & Chr(34) & "1" & Chr(34) & " LeftIndent=" & Chr(34) & "1.0" & Chr(34) & ">:</paragraph>" & vbCrLf
                sContent = sContent & "</cell>" & vbCrLf
                sContent = sContent & "<cell>" & vbCrLf
                ' [adrestelefon] is one cell that later receives the address and the phone joined
                ' together.
                sContent = sContent & "<paragraph size=" & Chr(34) & "9" & Chr(34) & " Alignment=" & Chr(34) & "0" & Chr(34) & " LeftIndent=" & Chr(34) & "1.0" & Chr(34) & ">[adrestelefon]</paragraph>" & vbCrLf
                sContent = sContent & "</cell>" & vbCrLf
                If TarafList.ListObject.Rows(lRowTaraf - 1).Cells.Item("temsilci").Value.ToString.Trim = "" Then
                Else
                    sContent = sContent & "<cell>" & vbCrLf
                    sContent = sContent & "<paragraph size=" & Chr(34) & "9" & Chr(34) & " Alignment=" & Chr(34) & "0" & Chr(34) & " LeftIndent=" & Chr(34) & "1.0" & Chr(34) & ">[vadrestelefon]</paragraph>" & vbCrLf
                    sContent = sContent & "</cell>" & vbCrLf
                End If
                sContent = sContent & "</row>" & vbCrLf
                ' The blank line after the table separates it from section C, which is fixed
                ' explanatory text with no placeholders.
                sContent = sContent & "</table>" & vbCrLf & vbCrLf
                sContent = sContent & "<paragraph size=" & Chr(34) & "9" & Chr(34) & " Alignment=" & Chr(34) & "3" & Chr(34) & "><structure>C. UZLAŞMANIN MAHİYETİ İLE UZLAŞMAYI KABUL VEYA REDDETMENİN HUKUKİ SONUÇLARI:<bold=" & Chr(34) & "true" & Chr(34) & " underline=" & Chr(34) & "true" & Chr(34) & "></structure></paragraph>" & vbCrLf & vbCrLf
                ' The numbered items use a hanging indent of 18 with a tab stop at 18. The number
                ' sits on the left and the text wraps aligned after the tab.
                sContent = sContent & "<paragraph size=" & Chr(34) & "8" & Chr(34) & " Alignment=" & Chr(34) & "3" & Chr(34) & " LeftIndent=" & Chr(34) & "13.714286" & Chr(34) & " TabSet=" & Chr(34) & "18.0:0:0" & Chr(34) & " Hanging=" & Chr(34) & "18.0" & Chr(34) & ">1." & vbTab & "Uzlaşma, tarafların özgür iradeleriyle belirleyeceği edim karşılığında veya edimsiz olarak anlaşmalarıdır.</paragraph>" & vbCrLf
                sContent = sContent & "<paragraph size=" & Chr(34) & "8" & Chr(34) & " Alignment=" & Chr(34) & "3" & Chr(34) & " LeftIndent=" & Chr(34) & "13.714286" & Chr(34) & " TabSet=" & Chr(34) & "18.0:0:0" & Chr(34) & " Hanging=" & Chr(34) & "18.0" & Chr(34) & ">2." & vbTab & "Uzlaştırma süreci tarafların kabulüyle başlar, taraflardan biri kabul etmezse süreç işlemez. Taraflar uzlaşma sağlanana kadar bu yöndeki iradelerinden her zaman vazgeçebilirler.</paragraph>" & vbCrLf
                sContent = sContent & "<paragraph size=" & Chr(34) & "8" & Chr(34) & " Alignment=" & Chr(34) & "3" & Chr(34) & " LeftIndent=" & Chr(34) & "13.714286" & Chr(34) & " TabSet=" & Chr(34) & "18.0:0:0" & Chr(34) & " Hanging=" & Chr(34) & "18.0" & Chr(34) & ">3." & vbTab & "Şüpheli/sanık ile mağdur/katılan veya suçtan zarar gören arasındaki uzlaştırmada esas hakkındaki kararı taraflar kendileri verirler.</paragraph>" & vbCrLf
                sContent = sContent & "<paragraph size=" & Chr(34) & "8" & Chr(34) & " Alignment=" & Chr(34) & "3" & Chr(34) & " LeftIndent=" & Chr(34) & "13.714286" & Chr(34) & " TabSet=" & Chr(34) & "18.0:0:0" & Chr(34) & " Hanging=" & Chr(34) & "18.0" & Chr(34) & ">4." & vbTab & "Uzlaştırmacı, Cumhuriyet başsavcılığı uzlaştırma bürosu tarafından görevlendirilen tarafsız ve bağımsız bir kişidir. Uzlaştırmacı sadece görüşmelerin yürütülmesini kolaylaştırır.</paragraph>" & vbCrLf
                sContent = sContent & "<paragraph size=" & Chr(34) & "8" & Chr(34) & " Alignment=" & Chr(34) & "3" & Chr(34) & " LeftIndent=" & Chr(34) & "13.714286" & Chr(34) & " TabSet=" & Chr(34) & "18.0:0:0" & Chr(34) & " Hanging=" & Chr(34) & "18.0" & Chr(34) & ">5." & vbTab & "Uzlaştırmacı taraflara uzlaştırma süreciyle ilgili ayrıntılı bilgilendirme yapar, hak ve yükümlülüklerini anlatır ve tarafların uzlaştırmaya ilişkin sorularını cevaplandırır.</paragraph>" & vbCrLf
                sContent = sContent & "<paragraph size=" & Chr(34) & "8" & Chr(34) & " Alignment=" & Chr(34) & "3" & Chr(34) & " LeftIndent=" & Chr(34) & "13.714286" & Chr(34) & " TabSet=" & Chr(34) & "18.0:0:0" & Chr(34) & " Hanging=" & Chr(34) & "18.0" & Chr(34) & ">6." & vbTab & "Uzlaştırma ücreti ve giderlerinden mağdur/katılan veya suçtan zarar gören hiçbir şekilde sorumlu değildir.</paragraph>" & vbCrLf
                sContent = sContent & "<paragraph size=" & Chr(34) & "8" & Chr(34) & " Alignment=" & Chr(34) & "3" & Chr(34) & " LeftIndent=" & Chr(34) & "13.714286" & Chr(34) & " TabSet=" & Chr(34) & "18.0:0:0" & Chr(34) & " Hanging=" & Chr(34) & "18.0" & Chr(34) & ">7." & vbTab & "Uzlaşmanın sağlanması hâlinde, şüpheli ya da sanık uzlaştırma giderlerini ödemez. Bu giderler Devlet Hazinesi’nden karşılanır.</paragraph>" & vbCrLf
                sContent = sContent & "<paragraph size=" & Chr(34) & "8" & Chr(34) & " Alignment=" & Chr(34) & "3" & Chr(34) & " LeftIndent=" & Chr(34) & "13.714286" & Chr(34) & " TabSet=" & Chr(34) & "18.0:0:0" & Chr(34) & " Hanging=" & Chr(34) & "18.0" & Chr(34) & ">8." & vbTab & "Uzlaşma teklifinden itibaren üç gün içinde kararın uzlaştırmacıya bildirilmemesi hâlinde, teklif reddedilmiş sayılır.</paragraph>" & vbCrLf
                sContent = sContent & "<paragraph size=" & Chr(34) & "8" & Chr(34) & " Alignment=" & Chr(34) & "3" & Chr(34) & " LeftIndent=" & Chr(34) & "13.714286" & Chr(34) & " TabSet=" & Chr(34) & "18.0:0:0" & Chr(34) & " Hanging=" & Chr(34) & "18.0" & Chr(34) & ">9." & vbTab & "Uzlaştırma müzakereleri gizli olarak yürütülür. Uzlaştırma müzakereleri sırasında tarafların konuyla ilgili olarak yapacakları açıklamalar mevcut soruşturmada ve disiplinle ilgili olanlar da dâhil olmak üzere, hiçbir soruşturma ve kovuşturmada ya da davada delil olarak kullanılamaz, herhangi bir yerde açıklanamaz.</paragraph>" & vbCrLf
                sContent = sContent & "<paragraph size=" & Chr(34) & "8" & Chr(34) & " Alignment=" & Chr(34) & "3" & Chr(34) & " LeftIndent=" & Chr(34) & "13.714286" & Chr(34) & " TabSet=" & Chr(34) & "18.0:0:0" & Chr(34) & " Hanging=" & Chr(34) & "18.0" & Chr(34) & ">10." & vbTab & "Uzlaşma teklif formu ile uzlaştırma raporu taraflarca imzalanır.</paragraph>" & vbCrLf
                sContent = sContent & "<paragraph size=" & Chr(34) & "8" & Chr(34) & " Alignment=" & Chr(34) & "3" & Chr(34) & " LeftIndent=" & Chr(34) & "13.714286" & Chr(34) & " TabSet=" & Chr(34) & "18.0:0:0" & Chr(34) & " Hanging=" & Chr(34) & "18.0" & Chr(34) & ">11." & vbTab & "Mağdur ya da suçtan zarar görenin uzlaşma teklifini kabul etmesi ve uzlaştırma görüşmesi yapması, haklarından vazgeçtiği anlamına gelmez.</paragraph>" & vbCrLf
                sContent = sContent & "<paragraph size=" & Chr(34) & "8" & Chr(34) & " Alignment=" & Chr(34) & "3" & Chr(34) & " LeftIndent=" & Chr(34) & "13.714286" & Chr(34) & " TabSet=" & Chr(34) & "18.0:0:0" & Chr(34) & " Hanging=" & Chr(34) & "18.0" & Chr(34) & ">12." & vbTab & "Şüpheli ya da sanığın uzlaşma teklifini kabul etmesi ve uzlaştırma görüşmesi yapması suçu kabul ettiği anlamına gelmez.</paragraph>" & vbCrLf
                sContent = sContent & "<paragraph size=" & Chr(34) & "8" & Chr(34) & " Alignment=" & Chr(34) & "3" & Chr(34) & " LeftIndent=" & Chr(34) & "13.714286" & Chr(34) & " TabSet=" & Chr(34) & "18.0:0:0" & Chr(34) & " Hanging=" & Chr(34) & "18.0" & Chr(34) & ">13." & vbTab & "Uzlaştırma müzakerelerine; uzlaştırmacı, taraflar ile bunların kanunî temsilcileri, müdafi ve vekili katılabilir.</paragraph>" & vbCrLf
                sContent = sContent & "<paragraph size=" & Chr(34) & "8" & Chr(34) & " Alignment=" & Chr(34) & "3" & Chr(34) & " LeftIndent=" & Chr(34) & "13.714286" & Chr(34) & " TabSet=" & Chr(34) & "18.0:0:0" & Chr(34) & " Hanging=" & Chr(34) & "18.0" & Chr(34) & ">14." & vbTab & "Taraflardan herhangi birinin uzlaştırma görüşmelerine katılmaması hâlinde uzlaşma kabul edilmemiş sayılır.</paragraph>" & vbCrLf
                sContent = sContent & "<paragraph size=" & Chr(34) & "8" & Chr(34) & " Alignment=" & Chr(34) & "3" & Chr(34) & " LeftIndent=" & Chr(34) & "13.714286" & Chr(34) & " TabSet=" & Chr(34) & "18.0:0:0" & Chr(34) & " Hanging=" & Chr(34) & "18.0" & Chr(34) & ">15." & vbTab & "Uzlaşmanın sağlanması hâlinde mağdur, yargılama sürecine girmeksizin uzlaşma sonucu belirlenen haklarını alır.</paragraph>" & vbCrLf
                sContent = sContent & "<paragraph size=" & Chr(34) & "8" & Chr(34) & " Alignment=" & Chr(34) & "3" & Chr(34) & " LeftIndent=" & Chr(34) & "13.714286" & Chr(34) & " TabSet=" & Chr(34) & "18.0:0:0" & Chr(34) & " Hanging=" & Chr(34) & "18.0" & Chr(34) & ">16." & vbTab & "Uzlaşmanın sağlanması hâlinde mağdur, açılmış bir dava varsa feragat etmiş sayılır.</paragraph>" & vbCrLf
                sContent = sContent & "<paragraph size=" & Chr(34) & "8" & Chr(34) & " Alignment=" & Chr(34) & "3" & Chr(34) & " LeftIndent=" & Chr(34) & "13.714286" & Chr(34) & " TabSet=" & Chr(34) & "18.0:0:0" & Chr(34) & " Hanging=" & Chr(34) & "18.0" & Chr(34) & ">17." & vbTab & "Soruşturma evresinde uzlaşmanın gerçekleşmesi ve edimin yerine getirilmesi hâlinde, şüpheli hakkında kovuşturmaya yer olmadığına dair karar verilir ve adlî sicile kaydedilmez. Aksi hâlde kamu davası açılır.</paragraph>" & vbCrLf
                sContent = sContent & "<paragraph size=" & Chr(34) & "8" & Chr(34) & " Alignment=" & Chr(34) & "3" & Chr(34) & " LeftIndent=" & Chr(34) & "13.714286" & Chr(34) & " TabSet=" & Chr(34) & "18.0:0:0" & Chr(34) & " Hanging=" & Chr(34) & "18.0" & Chr(34) & ">18." & vbTab & "Kovuşturma evresinde uzlaşmanın gerçekleşmesi ve edimin yerine getirilmesi hâlinde, sanık hakkında düşme kararı verilir ve adlî sicile kaydedilmez. Aksi hâlde yargılamaya devam olunur.</paragraph>" & vbCrLf
                sContent = sContent & "<paragraph size=" & Chr(34) & "8" & Chr(34) & " Alignment=" & Chr(34) & "3" & Chr(34) & " LeftIndent=" & Chr(34) & "13.714286" & Chr(34) & " TabSet=" & Chr(34) & "18.0:0:0" & Chr(34) & " Hanging=" & Chr(34) & "18.0" & Chr(34) & ">19." & vbTab & "Şüpheli ya da sanığın edimini yerine getirmemesi hâlinde uzlaştırma raporu veya uzlaşma belgesi, 2004 sayılı İcra ve İflas Kanunu’nun 38 inci maddesinde yazılı ilâm mahiyetinde belgelerden sayılır. Bu belge mahkeme kararı gibi icra olunur.</paragraph>" & vbCrLf & vbCrLf
                ' Section D is the bold acknowledgement paragraph, shared by both the direct-party
                ' and the representative layouts.
                sContent = sContent & "<paragraph size=" & Chr(34) & "9" & Chr(34) & " Alignment=" & Chr(34) & "3" & Chr(34) & "><structure>D. Bu formun (C) bölümünde yer alan 5271 sayılı Ceza Muhakemesi Kanunu'nun 253 ve 254'üncü maddeleri çerçevesinde uzlaşmanın mahiyeti, uzlaşmayı kabul ve reddetmenin hukuki sonuçlarını anladım. Formun bir örneğini aldım.<bold=" & Chr(34) & "true" & Chr(34) & "></structure></paragraph>" & vbCrLf & vbCrLf
                ' The signature block differs only in its heading. With a representative, [vsıfat]
                ' and [vtaraf] are inserted into it and replaced later with the fixed role text
                ' and the representative's name.
                If TarafList.ListObject.Rows(lRowTaraf - 1).Cells.Item("temsilci").Value.ToString.Trim = "" Then
                    sContent = sContent & "<paragraph size=" & Chr(34) & "9" & Chr(34) & " Alignment=" & Chr(34) & "3" & Chr(34) & "><structure>ŞAHSIMA YAPILAN UZLAŞMA TEKLİFİNİ:<bold=" & Chr(34) & "true" & Chr(34) & " underline=" & Chr(34) & "true" & Chr(34) & "></structure></paragraph>" & vbCrLf & vbCrLf
                    ' The tab stop at 213 lines up the date, time and signature blanks to the
                    ' right of each choice label.
                    sContent = sContent & "<paragraph size=" & Chr(34) & "9" & Chr(34) & " Alignment=" & Chr(34) & "0" & Chr(34) & " TabSet=" & Chr(34) & "213.0:0:0" & Chr(34) & "><structure>İnceleyip üç gün içinde beyanda" & vbTab & "<bold=" & Chr(34) & "true" & Chr(34) & "></structure></paragraph>" & vbCrLf
                    sContent = sContent & "<paragraph size=" & Chr(34) & "9" & Chr(34) & " Alignment=" & Chr(34) & "0" & Chr(34) & " TabSet=" & Chr(34) & "213.0:0:0" & Chr(34) & "><structure>bulunmak istiyorum." & vbTab & "<bold=" & Chr(34) & "true" & Chr(34) & " underline=" & Chr(34) & "true" & Chr(34) & "></structure><structure>: ..../..../........ Saat: ........          İmza:.......................................................<underline=" & Chr(34) & "true" & Chr(34) & "></structure></paragraph>" & vbCrLf & vbCrLf
                    sContent = sContent & "<paragraph size=" & Chr(34) & "9" & Chr(34) & " Alignment=" & Chr(34) & "0" & Chr(34) & " TabSet=" & Chr(34) & "213.0:0:0" & Chr(34) & "><structure>KABUL EDİYORUM" & vbTab & "<bold=" & Chr(34) & "true" & Chr(34) & " underline=" & Chr(34) & "true" & Chr(34) & "></structure><structure>: ..../..../........ Saat: ........          İmza:.......................................................<underline=" & Chr(34) & "true" & Chr(34) & "></structure></paragraph>" & vbCrLf & vbCrLf
                    ' The last paragraph gets no trailing line break, so the markup ends directly
                    ' after it.
                    sContent = sContent & "<paragraph size=" & Chr(34) & "9" & Chr(34) & " Alignment=" & Chr(34) & "0" & Chr(34) & " TabSet=" & Chr(34) & "213.0:0:0" & Chr(34) & "><structure>KABUL ETMİYORUM" & vbTab & "<bold=" & Chr(34) & "true" & Chr(34) & " underline=" & Chr(34) & "true" & Chr(34) & "></structure><structure>: ..../..../........ Saat: ........          İmza:.......................................................<underline=" & Chr(34) & "true" & Chr(34) & "></structure></paragraph>"
                Else
                    sContent = sContent & "<paragraph size=" & Chr(34) & "9" & Chr(34) & " Alignment=" & Chr(34) & "3" & Chr(34) & "><structure>ŞAHSIMA YAPILAN UZLAŞMA TEKLİFİNİ: [vsıfat] [vtaraf]<bold=" & Chr(34) & "true" & Chr(34) & " underline=" & Chr(34) & "true" & Chr(34) & "></structure></paragraph>" & vbCrLf & vbCrLf
                    sContent = sContent & "<paragraph size=" & Chr(34) & "9" & Chr(34) & " Alignment=" & Chr(34) & "0" & Chr(34) & " TabSet=" & Chr(34) & "213.0:0:0" & Chr(34) & "><structure>İnceleyip üç gün içinde beyanda" & vbTab & "<bold=" & Chr(34) & "true" & Chr(34) & "></structure></paragraph>" & vbCrLf
                    sContent = sContent & "<paragraph size=" & Chr(34) & "9" & Chr(34) & " Alignment=" & Chr(34) & "0" & Chr(34) & " TabSet=" & Chr(34) & "213.0:0:0" & Chr(34) & "><structure>bulunmak istiyorum." & vbTab & "<bold=" & Chr(34) & "true" & Chr(34) & " underline=" & Chr(34) & "true" & Chr(34) & "></structure><structure>: ..../..../........ Saat: ........          İmza:.......................................................<underline=" & Chr(34) & "true" & Chr(34) & "></structure></paragraph>" & vbCrLf & vbCrLf
                    sContent = sContent & "<paragraph size=" & Chr(34) & "9" & Chr(34) & " Alignment=" & Chr(34) & "0" & Chr(34) & " TabSet=" & Chr(34) & "213.0:0:0" & Chr(34) & "><structure>KABUL EDİYORUM" & vbTab & "<bold=" & Chr(34) & "true" & Chr(34) & " underline=" & Chr(34) & "true" & Chr(34) & "></structure><structure>: ..../..../........ Saat: ........          İmza:.......................................................<underline=" & Chr(34) & "true" & Chr(34) & "></structure></paragraph>" & vbCrLf & vbCrLf
                    sContent = sContent & "<paragraph size=" & Chr(34) & "9" & Chr(34) & " Alignment=" & Chr(34) & "0" & Chr(34) & " TabSet=" & Chr(34) & "213.0:0:0" & Chr(34) & "><structure>KABUL ETMİYORUM" & vbTab & "<bold=" & Chr(34) & "true" & Chr(34) & " underline=" & Chr(34) & "true" & Chr(34) & "></structure><structure>: ..../..../........ Saat: ........          İmza:.......................................................<underline=" & Chr(34) & "true" & Chr(34) & "></structure></paragraph>"
                End If

                ' The parents' names and the birthplace are read once here because the same
                ' combined strings feed both the UDF and the DOCX routes.
                Dim Baba As String = UpperText(TarafList.ListObject.Rows(lRowTaraf - 1).Cells.Item("baba").Value.ToString, False).Trim
                Dim Ana As String = UpperText(TarafList.ListObject.Rows(lRowTaraf - 1).Cells.Item("ana").Value.ToString, False).Trim
                Dim DoğumYeri As String = UpperText(TarafList.ListObject.Rows(lRowTaraf - 1).Cells.Item("doğumyeri").Value.ToString, False).Trim
                ' Only the first ten characters of the birth date are kept, which drops any time
                ' part. If those characters equal the fixed value in the test, the date is treated
                ' as empty. A value shorter than ten characters passes through whole.
                Dim DoğumTarihi = IIf(Strings.Left(TarafList.ListObject.Rows(lRowTaraf - 1).Cells.Item("doğumtarihi").Value.ToString, 10).Trim = "31.12.3000", "", Strings.Left(TarafList.ListObject.Rows(lRowTaraf - 1).Cells.Item("doğumtarihi").Value.ToString.Trim, 10))
                ' Despite the names, Telefon holds the chosen address text and GSMTelefon holds
                ' the phone. Both feed the combined address-and-contact cell.
                Dim Telefon As String = UpperText(adrestelefon.ToString, True).Trim
                Dim GSMTelefon As String = Phone.Trim

                ' Each placeholder is swapped for the matching case or user value. Isim and Sicil
                ' are form-level values shared with the rest of the class.
                sContent = ReplaceStr(sContent, "[savcılık]", UpperText(.Item("birimAdi").Value.ToString, False), 1, -1, CompareMethod.Binary)
                sContent = ReplaceStr(sContent, "[uzlaştırmano]", .Item("esasNo").Value.ToString, 1, -1, CompareMethod.Binary)
                sContent = ReplaceStr(sContent, "[soruşturmano]", soruşturma, 1, -1, CompareMethod.Binary)
                sContent = ReplaceStr(sContent, "[soruşturmamahkeme]", Sorgu, 1, -1, CompareMethod.Binary)
                sContent = ReplaceStr(sContent, "[uzlaştırmacı]", UpperText(Isim, False), 1, -1, CompareMethod.Binary)
                sContent = ReplaceStr(sContent, "[sicil]", Sicil, 1, -1, CompareMethod.Binary)
                sContent = ReplaceStr(sContent, "[tc]", TarafList.ListObject.Rows(lRowTaraf - 1).Cells.Item("tcno").Value.ToString, 1, -1, CompareMethod.Binary)
                sContent = ReplaceStr(sContent, "[sıfat]", UpperText(TarafList.ListObject.Rows(lRowTaraf - 1).Cells.Item("tarafSifati").Value.ToString, False), 1, -1, CompareMethod.Binary)
                sContent = ReplaceStr(sContent, "[taraf]", UpperText(TarafList.ListObject.Rows(lRowTaraf - 1).Cells.Item("kisikurumAdi").Value.ToString, False), 1, -1, CompareMethod.Binary)
                ' The " - " separator appears only when both parts are present. A father "X" and a
                ' mother "Y" give "X - Y", a father alone gives "X", and two blanks give an empty
                ' cell.
                sContent = ReplaceStr(sContent, "[babaana]", Baba & IIf(Baba <> "" And Ana <> "", " - ", "") & Ana, 1, -1, CompareMethod.Binary)
                ' Birthplace and date are joined by the same rule. A blank date, including the
                ' fixed value treated as blank above, leaves only the place.
                sContent = ReplaceStr(sContent, "[doğumyeritarihi]", DoğumYeri & IIf((DoğumYeri <> "" And DoğumTarihi <> ""), " - ", "") & DoğumTarihi, 1, -1, CompareMethod.Binary)
                ' The address comes first and " Telefon: " is inserted only when both address and
                ' phone exist. "A SK. 1" plus "555" gives "A SK. 1 Telefon: 555", and an empty
                ' address gives just "555".
                sContent = ReplaceStr(sContent, "[adrestelefon]", Telefon & IIf(Telefon <> "" And GSMTelefon <> "", " Telefon: ", "") & GSMTelefon, 1, -1, CompareMethod.Binary)
                If TarafList.ListObject.Rows(lRowTaraf - 1).Cells.Item("temsilci").Value.ToString.Trim = "" Then
                Else
                    ' temsilci is a single string split on "<#>". Part 0 is the name, part 1 the
                    ' ID number, part 2 the address and part 3 the phone, so the field must hold
                    ' at least four parts. If a part is missing, the failing statement is skipped
                    ' under Resume Next.
                    Dim varray = TarafList.ListObject.Rows(lRowTaraf - 1).Cells.Item("temsilci").Value.ToString.Trim
                    Dim vTelefon As String = UpperText(Split(varray, "<#>")(2).Trim, True)
                    Dim vGSMTelefon As String = Split(varray, "<#>")(3).Trim
                    sContent = ReplaceStr(sContent, "[vtc]", Split(varray, "<#>")(1).Trim, 1, -1, CompareMethod.Binary)
                    sContent = ReplaceStr(sContent, "[vsıfat]", "KANUNİ TEMSİLCİ", 1, -1, CompareMethod.Binary)
                    sContent = ReplaceStr(sContent, "[vtaraf]", UpperText(Split(varray, "<#>")(0).Trim, False), 1, -1, CompareMethod.Binary)
                    ' The representative string carries no parents or birth data, so those cells
                    ' are blanked instead of keeping their placeholders.
                    sContent = ReplaceStr(sContent, "[vbabaana]", "", 1, -1, CompareMethod.Binary)
                    sContent = ReplaceStr(sContent, "[vdoğumyeritarihi]", "", 1, -1, CompareMethod.Binary)
                    ' The representative's contact cell is joined by the same rule as the party's:
                    ' " Telefon: " appears only when both address and phone are non-empty.
                    sContent = ReplaceStr(sContent, "[vadrestelefon]", vTelefon & IIf(vTelefon <> "" And vGSMTelefon <> "", " Telefon: ", "") & vGSMTelefon, 1, -1, CompareMethod.Binary)
                End If
                sContent = ReplaceStr(sContent, "[suç]", .Item("suç").Value.ToString.ToUpper, 1, -1, CompareMethod.Binary)
                ' A comma in the offence text is the test for more than one offence. "HIRSIZLIK,
                ' TEHDİT" selects the plural "suçlarının", and a single offence selects "suçunun".
                sContent = ReplaceStr(sContent, "[suçlar]", IIf(InStr(1, .Item("suç").Value.ToString, ",") > 0, "suçlarının", "suçunun"), 1, -1, CompareMethod.Binary)

                ' Only 0 and 1 produce output. Any other value reaches RestoreCursor without
                ' writing a file.
                If lMethod = 0 Then
                    CreateUDF(savePath, sContent, esasNoText)
                ElseIf lMethod = 1 Then

                    Dim defaultDoc = ""
                    ' The stored preference is consulted only when both editors are present. With
                    ' just one installed, that editor is used without asking, and with neither the
                    ' method stops after a message.
                    If IsWordInstalled() And IsLibreInstalled() Then
                        defaultDoc = ""
                        Dim cmd As New SQLite.SQLiteCommand
                        cmd.Connection = Connection
                        cmd.CommandType = Data.CommandType.Text
                        ' The outer SELECT returns one row whenever tc has any rows, and ifnull
                        ' turns a missing match into ''. If tc is empty, ExecuteScalar returns
                        ' Nothing, which VB's = "" comparison also treats as empty, so the prompt
                        ' below still appears.
                        cmd.CommandText = "SELECT ifnull((select defaultdoc from tc where tcme=@tcme),'') AS defaultdoc FROM tc LIMIT 1"
                        cmd.Parameters.AddWithValue("@tcme", txtTC.Text)
                        Using cmd
                            defaultDoc = cmd.ExecuteScalar()
                        End Using
                        ' An empty preference makes the user choose. In the custom box, the code
                        ' maps Yes to WORD and No to LIBRE, and any other result cancels the whole
                        ' method.
                        If defaultDoc = "" Then
                            Dim Msg1 = MsgBoxResult.Cancel
                            Msg1 = MessageBoxEx("WORD|LIBRE|Vazgeç", "Sisteminizde hem Microsoft Office Word hem de LibreOffice Writer uygulamaları mevcut. Bu belgeyi her ikisi ile de açabilirsiniz." & vbNewLine & vbNewLine & "Hangi uygulamayı kullanmak istersiniz?", "Elreto Uzlaştırmacı Uygulaması", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                            If Msg1 = MsgBoxResult.Yes Then
                                defaultDoc = "WORD"
                            ElseIf Msg1 = MsgBoxResult.No Then
                                defaultDoc = "LIBRE"
                            Else
                                GoTo RestoreCursor
                            End If
                            Msg1 = MsgBoxResult.Cancel
                            ' The choice is saved only on Yes. On No it applies to this call
                            ' alone, and the question returns next time.
                            Msg1 = MsgBox("Bundan sonra, bu tip belgeleri açmak için " & defaultDoc & " uygulamasını varsayılan olarak kullanmak ister misiniz?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Elreto Uzlaştırmacı Uygulaması")
                            If Msg1 = MsgBoxResult.Yes Then
                                Dim cmd1 As New SQLite.SQLiteCommand
                                cmd1.Connection = Connection
                                cmd1.CommandType = Data.CommandType.Text
                                ' The update touches only the row whose tcme equals txtTC.Text. If
                                ' no such row exists, nothing is stored and the user will be asked
                                ' again.
                                cmd1.CommandText = "update tc set defaultdoc=@defaultdoc where tcme=@tcme"
                                cmd1.Parameters.AddWithValue("@defaultdoc", defaultDoc)
                                cmd1.Parameters.AddWithValue("@tcme", txtTC.Text)
                                Using cmd1
                                    cmd1.ExecuteNonQuery()
                                End Using
                            Else
                            End If
                        End If
                    ElseIf IsWordInstalled() Then
                        defaultDoc = "WORD"
                    ElseIf IsLibreInstalled() Then
                        defaultDoc = "LIBRE"
                    Else
                        MsgBox("Sisteminizde bu belge tipini açmak için kullanılabilecek (Microsoft Office Word, LibreOffice Writer, OpenOffice vb.) uygulamalar bulunamadı.", MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması")
                        GoTo RestoreCursor
                    End If

                    ' This must be read before WriteAllBytes, which overwrites any file with the
                    ' same name. On failure, only a file this call created is deleted, so an
                    ' earlier document of the same name is never removed.
                    Dim isNew = Not File.Exists(docxPath)

                    ' The template DOCX is stored as a resource named "form". Its bytes are
                    ' written to disk unchanged and then patched in place, and a missing resource
                    ' stops the method before any file is written.
                    Dim byteArray As Byte() = DirectCast(ResourceSet.GetObject("form"), Byte())
                    If byteArray Is Nothing Then GoTo RestoreCursor

                    File.WriteAllBytes(docxPath, byteArray)

                    ' Two XML bodies exist for document.xml. The representative version carries
                    ' the extra Øv…Ø placeholders for the fourth column.
                    Dim content As String = ""
                    If TarafList.ListObject.Rows(lRowTaraf - 1).Cells.Item("temsilci").Value.ToString.Trim = "" Then
                        content = form_content
                    Else
                        content = form_content_temsilci
                    End If

                    ' Values are passed through SecurityElement.Escape, which turns <, >, &, " and
                    ' ' into XML entities, so names containing them cannot break document.xml.
                    ' Sorgu, "KANUNİ TEMSİLCİ" and the plural words are fixed text and go in
                    ' unescaped.
                    content = ReplaceStr(content, "ØsavcılıkØ", System.Security.SecurityElement.Escape(UpperText(.Item("birimAdi").Value.ToString, False)), 1, -1, CompareMethod.Text)
                    content = ReplaceStr(content, "ØuzlaştırmanoØ", System.Security.SecurityElement.Escape(.Item("esasNo").Value.ToString), 1, -1, CompareMethod.Text)
                    content = ReplaceStr(content, "ØsoruşturmanoØ", System.Security.SecurityElement.Escape(soruşturma), 1, -1, CompareMethod.Text)
                    content = ReplaceStr(content, "ØsoruşturmamahkemeØ", Sorgu, 1, -1, CompareMethod.Text)
                    content = ReplaceStr(content, "ØuzlaştırmacıØ", System.Security.SecurityElement.Escape(UpperText(Isim, False)), 1, -1, CompareMethod.Text)
                    content = ReplaceStr(content, "ØsicilØ", System.Security.SecurityElement.Escape(Sicil), 1, -1, CompareMethod.Text)
                    content = ReplaceStr(content, "ØtcØ", System.Security.SecurityElement.Escape(TarafList.ListObject.Rows(lRowTaraf - 1).Cells.Item("tcNo").Value.ToString), 1, -1, CompareMethod.Text)
                    content = ReplaceStr(content, "ØsıfatØ", System.Security.SecurityElement.Escape(UpperText(TarafList.ListObject.Rows(lRowTaraf - 1).Cells.Item("tarafSifati").Value.ToString, False)), 1, -1, CompareMethod.Text)
                    content = ReplaceStr(content, "ØtarafØ", System.Security.SecurityElement.Escape(UpperText(TarafList.ListObject.Rows(lRowTaraf - 1).Cells.Item("kisikurumAdi").Value.ToString, False)), 1, -1, CompareMethod.Text)
                    content = ReplaceStr(content, "ØbabaanaØ", System.Security.SecurityElement.Escape(Baba & IIf(Baba <> "" And Ana <> "", " - ", "") & Ana), 1, -1, CompareMethod.Text)
                    content = ReplaceStr(content, "ØdoğumyeritarihiØ", System.Security.SecurityElement.Escape(DoğumYeri & IIf((DoğumYeri <> "" And DoğumTarihi <> ""), " - ", "") & DoğumTarihi), 1, -1, CompareMethod.Text)
                    content = ReplaceStr(content, "ØadrestelefonØ", System.Security.SecurityElement.Escape(Telefon & IIf(Telefon <> "" And GSMTelefon <> "", " Telefon: ", "") & GSMTelefon), 1, -1, CompareMethod.Text)
                    ' The representative placeholders exist only in form_content_temsilci, so they
                    ' are filled only in that case, from the same "<#>" parts as the UDF route.
                    If TarafList.ListObject.Rows(lRowTaraf - 1).Cells.Item("temsilci").Value.ToString.Trim = "" Then
                    Else
                        Dim varray = TarafList.ListObject.Rows(lRowTaraf - 1).Cells.Item("temsilci").Value.ToString.Trim
                        Dim vTelefon As String = UpperText(Split(varray, "<#>")(2).Trim, True)
                        Dim vGSMTelefon As String = Split(varray, "<#>")(3).Trim
                        content = ReplaceStr(content, "ØvtcØ", System.Security.SecurityElement.Escape(Split(varray, "<#>")(1).Trim), 1, -1, CompareMethod.Text)
                        content = ReplaceStr(content, "ØvsıfatØ", "KANUNİ TEMSİLCİ", 1, -1, CompareMethod.Text)
                        content = ReplaceStr(content, "ØvtarafØ", System.Security.SecurityElement.Escape(UpperText(Split(varray, "<#>")(0).Trim, False)), 1, -1, CompareMethod.Text)
                        content = ReplaceStr(content, "ØvbabaanaØ", "", 1, -1, CompareMethod.Text)
                        content = ReplaceStr(content, "ØvdoğumyeritarihiØ", "", 1, -1, CompareMethod.Text)
                        content = ReplaceStr(content, "ØvadrestelefonØ", System.Security.SecurityElement.Escape(vTelefon & IIf(vTelefon <> "" And vGSMTelefon <> "", " Telefon: ", "") & vGSMTelefon), 1, -1, CompareMethod.Text)
                        ' These two cell widths are rebalanced for the four-column layout.
                        ' 3739+3260 and 3500+3499 both total 6999, so the table keeps its overall
                        ' width while the two columns become nearly equal.
                        content = ReplaceStr(content, "w:w=""3739""", "w:w=""3500""", 1, -1, CompareMethod.Text)
                        content = ReplaceStr(content, "w:w=""3260""", "w:w=""3499""", 1, -1, CompareMethod.Text)
                    End If
                    content = ReplaceStr(content, "ØsuçØ", System.Security.SecurityElement.Escape(.Item("suç").Value.ToString.ToUpper), 1, -1, CompareMethod.Text)
                    ' The singular-or-plural choice follows the same comma rule as the UDF route.
                    content = ReplaceStr(content, "ØsuçlarØ", IIf(InStr(1, .Item("suç").Value.ToString, ",") > 0, "suçlarının", "suçunun"), 1, -1, CompareMethod.Text)

                    ' Clearing here makes the Err.Number test below reflect only the zip rewrite,
                    ' not steps skipped earlier under Resume Next.
                    Err.Clear()

                    ' If content is empty, the template file is left exactly as written and is
                    ' still opened below.
                    If content <> "" Then
                        Using zip As ZipArchive = ZipFile.Open(docxPath, ZipArchiveMode.Update)
                            For Each entry As ZipArchiveEntry In zip.Entries
                                ' entry.Name is only the last path segment and is upper-cased
                                ' before comparing, so word/document.xml matches regardless of
                                ' case.
                                If UpperText(entry.Name, False) = "DOCUMENT.XML" Then
                                    If Not entry Is Nothing Then
                                        ' The first writer truncates the entry so no bytes of the
                                        ' longer template XML remain. It must be disposed before
                                        ' the second Open, because in Update mode an entry cannot
                                        ' have two open streams at once.
                                        Using de As StreamWriter = New StreamWriter(entry.Open())
                                            de.BaseStream.SetLength(0) 'Erase the file
                                            de.Flush()
                                        End Using
                                        ' The second writer starts at position 0 of the now-empty
                                        ' entry and writes the filled XML. The archive is saved
                                        ' when the outer Using disposes it.
                                        Using d As StreamWriter = New StreamWriter(entry.Open())
                                            d.BaseStream.Seek(0, SeekOrigin.Begin)
                                            d.Write(content)
                                            d.Flush()
                                        End Using
                                    End If
                                End If
                            Next
                        End Using
                    End If
                    ' With no error from the zip step, the document is opened in an editor.
                    ' Otherwise the user only gets a message.
                    If Err.Number = 0 Then
                        ' Word is used when it is installed and the preference is WORD or empty;
                        ' otherwise LibreOffice, under the same rule. Word gets /n and LibreOffice
                        ' -o, each followed by the quoted path so spaces in the party name
                        ' survive. The process starts with AppPath as its working directory.
                        If IsWordInstalled() And (defaultDoc = "" Or defaultDoc = "WORD") Then
                            Dim psi As New ProcessStartInfo With {
                                    .WorkingDirectory = AppPath,
                                    .UseShellExecute = True,
                                    .FileName = To83(WordExe),
                                    .Arguments = " /n " & Chr(34) & docxPath & Chr(34)
                                    }
                            System.Diagnostics.Process.Start(psi)
                        ElseIf IsLibreInstalled() And (defaultDoc = "" Or defaultDoc = "LIBRE") Then
                            Dim psi As New ProcessStartInfo With {
                                    .WorkingDirectory = AppPath,
                                    .UseShellExecute = True,
                                    .FileName = To83(LibreExe),
                                    .Arguments = " -o " & Chr(34) & docxPath & Chr(34)
                                    }
                            System.Diagnostics.Process.Start(psi)
                        End If
                    Else
                        ' Only a file that did not exist before this call is deleted. A previously
                        ' existing file of the same name stays, now holding the template bytes.
                        If isNew = True Then My.Computer.FileSystem.DeleteFile(docxPath)
                        MsgBox("Belge hazırlanırken bir hata oluştu.", MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması")
                    End If
                ElseIf lMethod = 2 Then
                Else
                    GoTo RestoreCursor
                End If

        End With

' Every early exit above jumps here, as does normal completion, so the cursor saved at the start
' is always restored.
RestoreCursor:
        Cursor = curCursor

    End Sub

End Class
