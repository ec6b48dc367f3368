' Builds a letter asking that documents be served on one party of one case, using the selected
' rows of the case and party grids. The letter is saved under a per-case folder as UDF, DOCX or
' TIF, depending on lMethod. The address and phone come from the party row or, when blank, from
' SeçAdres and SeçTel. Both fill either a bracket-placeholder markup template (UDF and TIF) or the
' XML of an embedded Word template (DOCX). Before writing, an earlier file for the same party
' prompts for confirmation. Every cancel jumps to one label that restores the cursor saved at the
' start.
Imports System.IO
Imports System.IO.Compression
Imports System.Data.SQLite

Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' lRowDosya and lRowTaraf are 1-based grid row numbers. lMethod 0 writes UDF, 1 (the default)
    ''' writes DOCX and opens it in an editor, and 2 writes TIF. Any other value only creates the
    ''' folders and gathers the address and phone.
    ''' </summary>
    Private Sub InitTebligat(lRowDosya As Long, lRowTaraf As Long, Optional lMethod As Integer = 1)

        ' Because errors are resumed, a failing step never stops the method; only the DOCX branch
        ' inspects Err, and only for steps after its Err.Clear.
        On Error Resume Next

        Dim sAdres As String
        Dim sTel As String
        Dim sWordLib As Object

        ' The previous cursor is kept so that the label at the end can put it back on every path,
        ' including cancellations.
        Dim curCur As Cursor = Me.Cursor
        Me.Cursor = Cursors.WaitCursor

        ' Rows are indexed from 0, so lRowDosya 1 reads the first row of DosyaList.
        Dim cDosya As DataGridViewCellCollection = DosyaList.ListObject.Rows(lRowDosya - 1).Cells
        Dim cTaraf As DataGridViewCellCollection = TarafList.ListObject.Rows(lRowTaraf - 1).Cells

        ' The case number is made usable as a folder name by turning slashes into dashes, e.g.
        ' 12/345 becomes 12-345.
        Dim dosyano = ReplaceStr(cDosya("esasNo").Value, "/", "-", 1, -1, CompareMethod.Text)

        ' The root is created before the case subfolder beneath it; calling CreateDirectory on an
        ' existing folder leaves it unchanged.
        My.Computer.FileSystem.CreateDirectory(MyDocumentsPath)
        My.Computer.FileSystem.CreateDirectory(MyDocumentsPath & "\" & dosyano)

        ' The three names share one base of party name plus Tarihle of the current time and differ
        ' only in extension, so each lMethod writes its own type. The same party on the same day
        ' yields the same name.
        Dim fNameD As String = MyDocumentsPath & "\" & dosyano & "\tebligat " & FixPath(cTaraf("kisiKurumAdi").Value & "") & " " & Tarihle(Now.ToString, False) & ".udf"
        Dim fNameW As String = MyDocumentsPath & "\" & dosyano & "\tebligat " & FixPath(cTaraf("kisiKurumAdi").Value & "") & " " & Tarihle(Now.ToString, False) & ".docx"
        Dim fNameT As String = MyDocumentsPath & "\" & dosyano & "\tebligat " & FixPath(cTaraf("kisiKurumAdi").Value & "") & " " & Tarihle(Now.ToString, False) & ".tif"

        sAdres = ""
        ' A stored document address on the party row wins; otherwise SeçAdres is asked, and a
        ' CANCEL result abandons the whole letter.
        If cTaraf("belgeadres").Value.ToString.Trim <> "" Then
            sAdres = cTaraf("belgeadres").Value.ToString.Trim
        Else
            sAdres = SeçAdres(lRowTaraf)
            If sAdres.ToString = "CANCEL" Then GoTo cikintebligat
        End If

        sTel = ""
        ' The phone follows the same rule as the address, with SeçTel as the fallback and CANCEL
        ' ending the method.
        If cTaraf("belgetelefon").Value.ToString.Trim <> "" Then
            sTel = cTaraf("belgetelefon").Value.ToString.Trim
        Else
            sTel = SeçTel(lRowTaraf)
            If sTel = "CANCEL" Then GoTo cikintebligat
        End If

        ' Template for the UDF and TIF outputs, with bracketed placeholders filled below. Its
        ' paragraph, alignment, indent and tab markup is handed unchanged to CreateUDF or
        ' CreateTIF.
        Dim s = "<paragraph Alignment=""1""><structure>T.C.<bold=""true""></structure></paragraph>" & vbCrLf &
     "<paragraph Alignment=""1""><structure>[savcılık]<bold=""true""></structure></paragraph>" & vbCrLf &
     "<paragraph Alignment=""1""><structure>UZLAŞTIRMA BÜROSUNA<bold=""true""></structure></paragraph>" & vbCrLf &
     vbCrLf & vbCrLf &
     "<paragraph Alignment=""3"" FirstLineIndent=""35.0"">Konu: [uzlaştırmano] Sayılı Dosya Tebligat Gönderme.</paragraph>" & vbCrLf &
     vbCrLf &
     "<paragraph Alignment=""3"" FirstLineIndent=""35.0"">Cumhuriyet Başsavcılığınızın <structure>[uzlaştırmano]<bold=""true""></structure> Uzlaştırma sayılı dosyasında uzlaştırmacı olarak görevlendirildim. Dosyada taraf olarak bulunan aşağıda açık kimlik bilgileri yazılı <structure>[taraf]<bold=""true""></structure> tarafından alınmak üzere, aşağıda yazılı adresine ekte bulunan Uzlaşma Görüşmesine Davet Mektubu ve Uzlaştırma Teklif Formunun tebligat yoluyla ulaştırılmasının sağlanması hususunda;</paragraph>" & vbCrLf &
     vbCrLf &
     "<paragraph Alignment=""3"" FirstLineIndent=""35.0"">Gereği arz olunur. [tarih]</paragraph>" & vbCrLf &
     vbCrLf & vbCrLf &
     vbCrLf &
     vbCrLf &
     "<paragraph Alignment=""1"" FirstLineIndent=""170.0"">[uzlaştırmacı]</paragraph>" & vbCrLf &
     "<paragraph Alignment=""1"" FirstLineIndent=""170.0"">[sicil]</paragraph>" & vbCrLf &
     "<paragraph Alignment=""1"" FirstLineIndent=""170.0"">Uzlaştırmacı</paragraph>" & vbCrLf &
     vbCrLf & vbCrLf &
     vbCrLf &
     "<paragraph Alignment=""0""><structure>Eki:<bold=""true""></structure></paragraph>" & vbCrLf &
     "<paragraph Alignment=""0"">Uzlaşma Görüşmesine Davet Mektubu, Uzlaşma Teklif Formu</paragraph>" & vbCrLf &
     vbCrLf &
     vbCrLf &
     "<paragraph Alignment=""0""><structure>KİMLİK BİLGİLERİ:<bold=""true"" underline=""true""></structure></paragraph>" & vbCrLf &
     vbCrLf &
     "<paragraph Alignment=""0"" TabSet=""145.0:0:0"" Hanging=""150.0"">T.C. Kimlik No" & vbTab & ": [tcno]</paragraph>" & vbCrLf &
     "<paragraph Alignment=""0"" TabSet=""145.0:0:0"" Hanging=""150.0"">Adı Soyadı" & vbTab & ": [taraf]</paragraph>" & vbCrLf &
     "<paragraph Alignment=""0"" TabSet=""145.0:0:0"" Hanging=""150.0"">Baba Adı" & vbTab & ": [baba]</paragraph>" & vbCrLf &
     "<paragraph Alignment=""0"" TabSet=""145.0:0:0"" Hanging=""150.0"">Anne Adı" & vbTab & ": [ana]</paragraph>" & vbCrLf &
     "<paragraph Alignment=""0"" TabSet=""145.0:0:0"" Hanging=""150.0"">Doğum Yeri ve Tarihi" & vbTab & ": [doğumyeri] - [doğumtarihi]</paragraph>" & vbCrLf &
     "<paragraph Alignment=""0"" TabSet=""145.0:0:0"" Hanging=""150.0"">Tebligatın Yapılacağı Adres" & vbTab & ": [adres] - [telefon]</paragraph>"

        ' Placeholders are matched with binary comparison and a count of -1. [taraf] and
        ' [uzlaştırmano] each occur twice in the template, in the subject or body and in the
        ' identity block.
        s = ReplaceStr(s, "[savcılık]", UpperText(cDosya("birimAdi").Value.ToString, False), 1, -1, CompareMethod.Binary)
        s = ReplaceStr(s, "[uzlaştırmano]", cDosya("esasNo").Value.ToString, 1, -1, CompareMethod.Binary)
        s = ReplaceStr(s, "[taraf]", UpperText(cTaraf("kisikurumAdi").Value.ToString, False), 1, -1, CompareMethod.Binary)
        s = ReplaceStr(s, "[tarih]", Tarihle(Now.ToString, False), 1, -1, CompareMethod.Binary)
        s = ReplaceStr(s, "[uzlaştırmacı]", UpperText(Isim, False), 1, -1, CompareMethod.Binary)
        s = ReplaceStr(s, "[sicil]", Sicil, 1, -1, CompareMethod.Binary)

        s = ReplaceStr(s, "[tcno]", cTaraf("tcno").Value.ToString, 1, -1, CompareMethod.Binary)
        s = ReplaceStr(s, "[baba]", UpperText(cTaraf("baba").Value.ToString, False), 1, -1, CompareMethod.Binary)
        s = ReplaceStr(s, "[ana]", UpperText(cTaraf("ana").Value.ToString, False), 1, -1, CompareMethod.Binary)
        s = ReplaceStr(s, "[doğumyeri]", UpperText(cTaraf("doğumyeri").Value.ToString, False), 1, -1, CompareMethod.Binary)
        ' A birth date whose first ten trimmed characters equal 31.12.3000 is written as empty;
        ' any other value is inserted untrimmed.
        s = ReplaceStr(s, "[doğumtarihi]", IIf(Strings.Left(cTaraf("doğumtarihi").Value.ToString.Trim, 10) = "31.12.3000", "", cTaraf("doğumtarihi").Value.ToString), 1, -1, CompareMethod.Binary)

        ' The address is upper-cased for this template, while the phone is inserted exactly as
        ' obtained.
        s = ReplaceStr(s, "[adres]", UpperText(sAdres.ToString, False), 1, -1, CompareMethod.Binary)
        s = ReplaceStr(s, "[telefon]", sTel, 1, -1, CompareMethod.Binary)

        ' Wildcard pattern for earlier letters to the same party: the ?? groups match the date
        ' part of an earlier name, and each branch appends its own extension.
        Dim SearchStr As String = "tebligat " & FixPath(cTaraf("kisiKurumAdi").Value & "") & " ??.??.????"

        If lMethod = 0 Then
            Dim fn = ".udf"
            ' olası alternatifleri listele
            For Each foundFile As String In Directory.GetFiles(MyDocumentsPath & "\" & dosyano, SearchStr & fn, SearchOption.TopDirectoryOnly)
                foundFile = Path.GetFileName(foundFile)
                ' Removing the fixed prefix and the extension leaves the earlier file's date text,
                ' which is shown in the prompt. If nothing remains, a generic prompt is used. Any
                ' answer but Yes abandons the letter.
                Dim fndc = ReplaceStr(ReplaceStr(foundFile, "tebligat " & FixPath(cTaraf("kisiKurumAdi").Value & ""), "", 1, -1, CompareMethod.Text), fn, "", 1, -1, CompareMethod.Text).Trim
                If fndc <> "" Then
                    If MsgBox("Bu belge " & fndc & " tarihinde düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", vbQuestion + vbYesNo, "Elreto Uzlaştırmacı Uygulaması") <> vbYes Then GoTo cikintebligat
                Else
                    If MsgBox("Bu belge daha önce düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", vbQuestion + vbYesNo, "Elreto Uzlaştırmacı Uygulaması") <> vbYes Then GoTo cikintebligat
                End If
                ' Only the first match is examined, so at most one prompt appears however many
                ' earlier files exist.
                Exit For
            Next

            ' CreateUDF receives the filled markup and the case folder name.
            CreateUDF(fNameD, s, dosyano)
        ElseIf lMethod = 1 Then
            sWordLib = ""
            ' The saved preference in tc matters only when both editors are present; with a single
            ' editor, that one is used directly.
            If IsWordInstalled() And IsLibreInstalled() Then
                sWordLib = ""
                Using commandMe As New SQLiteCommand
                    commandMe.Connection = Connection
                    commandMe.CommandType = CommandType.Text
                    ' The outer SELECT over tc with LIMIT 1 evaluates the subquery once. ifnull
                    ' turns a missing row for this user into an empty string, meaning no saved
                    ' preference.
                    commandMe.CommandText = "SELECT ifnull((select defaultdoc from tc where tcme=@tcme),'') AS defaultdoc FROM tc LIMIT 1"
                    commandMe.Parameters.AddWithValue("@tcme", txtTC.Text)
                    sWordLib = commandMe.ExecuteScalar
                End Using
                If sWordLib = "" Then
                    Dim userChoice As Object = MsgBoxResult.Cancel
                    userChoice = MessageBoxEx("WORD|LIBRE|Vazgeç", "Sisteminizde hem Microsoft Office Word hem de LibreOffice Writer uygulamaları mevcut. Bu belgeyi her ikisi ile de açabilirsiniz." & vbCrLf & vbCrLf &
                           "Hangi uygulamayı kullanmak istersiniz?", "Elreto Uzlaştırmacı Uygulaması",
                           Windows.Forms.MessageBoxButtons.YesNoCancel,
                           Windows.Forms.MessageBoxIcon.Question,
                           Windows.Forms.MessageBoxDefaultButton.Button1)

                    ' Yes selects WORD and No selects LIBRE; any other result ends the method
                    ' before any file is written.
                    If userChoice = MsgBoxResult.Yes Then
                        sWordLib = "WORD"
                    ElseIf userChoice = MsgBoxResult.No Then
                        sWordLib = "LIBRE"
                    Else
                        GoTo cikintebligat
                    End If

                    userChoice = MsgBoxResult.Cancel
                    userChoice = MsgBox("Bundan sonra, bu tip belgeleri açmak için " & sWordLib & " uygulamasını varsayılan olarak kullanmak ister misiniz?", vbQuestion + vbYesNo, "Elreto Uzlaştırmacı Uygulaması")

                    ' A Yes answer stores the choice for the txtTC user. The UPDATE changes only a
                    ' matching tc row, so nothing is stored when none exists.
                    If userChoice = MsgBoxResult.Yes Then
                        Using commandMe As New SQLiteCommand
                            commandMe.Connection = Connection
                            commandMe.CommandType = CommandType.Text
                            commandMe.CommandText = "update tc set defaultdoc=@defaultdoc where tcme=@tcme"
                            commandMe.Parameters.AddWithValue("@defaultdoc", sWordLib)
                            commandMe.Parameters.AddWithValue("@tcme", txtTC.Text)
                            commandMe.ExecuteNonQuery()
                        End Using
                    End If
                End If
            Else
                ' With only one editor present, Word is preferred. With none, the method stops
                ' before writing anything.
                If IsWordInstalled() Then
                    sWordLib = "WORD"
                ElseIf IsLibreInstalled() Then
                    sWordLib = "LIBRE"
                Else
                    MsgBox("Sisteminizde bu belge tipini açmak için kullanılabilecek (Microsoft Office Word, LibreOffice Writer, OpenOffice vb.) uygulamalar bulunamadı.", vbInformation, "Elreto Uzlaştırmacı Uygulaması")
                    GoTo cikintebligat
                End If
            End If

            'docx
            Dim fn = ".docx"
            ' olası alternatifleri listele
            For Each foundFile As String In Directory.GetFiles(MyDocumentsPath & "\" & dosyano, SearchStr & fn, SearchOption.TopDirectoryOnly)
                foundFile = Path.GetFileName(foundFile)
                ' Same earlier-file check as the UDF branch, applied to .docx names. Only the
                ' first match prompts, and any answer but Yes ends the method.
                Dim fndc = ReplaceStr(ReplaceStr(foundFile, "tebligat " & FixPath(cTaraf("kisiKurumAdi").Value & ""), "", 1, -1, CompareMethod.Text), fn, "", 1, -1, CompareMethod.Text).Trim
                If fndc <> "" Then
                    If MsgBox("Bu belge " & fndc & " tarihinde düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", vbQuestion + vbYesNo, "Elreto Uzlaştırmacı Uygulaması") <> vbYes Then GoTo cikintebligat
                Else
                    If MsgBox("Bu belge daha önce düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", vbQuestion + vbYesNo, "Elreto Uzlaştırmacı Uygulaması") <> vbYes Then GoTo cikintebligat
                End If
                Exit For
            Next

            ' This is recorded before the template is copied, so the failure path deletes the file
            ' only when this call created it. An existing file of the same name is overwritten by
            ' WriteAllBytes.
            Dim bYeniDosya As Boolean = Not File.Exists(fNameW)
            ' The embedded template becomes the starting .docx; without it, the method stops
            ' before writing anything.
            Dim bSablon As Byte() = CType(ResourceSet.GetObject("tebligat"), Byte())
            If bSablon Is Nothing Then GoTo cikintebligat
            File.WriteAllBytes(fNameW, bSablon)

            ' tebligat_content holds document XML with Ø-delimited placeholders. Values pass
            ' through SecurityElement.Escape so that characters such as & or < in names keep the
            ' XML well formed. The date and birth date are inserted unescaped, and the address is
            ' not upper-cased in this branch.
            Dim sIcerik As String = tebligat_content
            sIcerik = ReplaceStr(sIcerik, "ØsavcılıkØ", System.Security.SecurityElement.Escape(UpperText(cDosya("birimAdi").Value.ToString, False)), 1, -1, CompareMethod.Text)
            sIcerik = ReplaceStr(sIcerik, "ØuzlaştırmanoØ", System.Security.SecurityElement.Escape(cDosya("esasNo").Value.ToString), 1, -1, CompareMethod.Text)
            sIcerik = ReplaceStr(sIcerik, "ØtarafØ", System.Security.SecurityElement.Escape(UpperText(cTaraf("kisiKurumAdi").Value.ToString, False)), 1, -1, CompareMethod.Text)
            sIcerik = ReplaceStr(sIcerik, "ØtarihØ", Tarihle(Now.ToString, False), 1, -1, CompareMethod.Text)
            sIcerik = ReplaceStr(sIcerik, "ØuzlaştırmacıØ", System.Security.SecurityElement.Escape(UpperText(Isim, False)), 1, -1, CompareMethod.Text)
            sIcerik = ReplaceStr(sIcerik, "ØsicilØ", System.Security.SecurityElement.Escape(Sicil), 1, -1, CompareMethod.Text)
            sIcerik = ReplaceStr(sIcerik, "ØtcnoØ", System.Security.SecurityElement.Escape(cTaraf("tcNo").Value.ToString), 1, -1, CompareMethod.Text)
            sIcerik = ReplaceStr(sIcerik, "ØbabaØ", System.Security.SecurityElement.Escape(UpperText(cTaraf("baba").Value.ToString, False)), 1, -1, CompareMethod.Text)
            sIcerik = ReplaceStr(sIcerik, "ØanaØ", System.Security.SecurityElement.Escape(UpperText(cTaraf("ana").Value.ToString, False)), 1, -1, CompareMethod.Text)
            sIcerik = ReplaceStr(sIcerik, "ØdoğumyeriØ", System.Security.SecurityElement.Escape(UpperText(cTaraf("doğumyeri").Value.ToString, False)), 1, -1, CompareMethod.Text)
            sIcerik = ReplaceStr(sIcerik, "ØdoğumtarihiØ", IIf(Strings.Left(cTaraf("doğumtarihi").Value.ToString.Trim, 10) = "31.12.3000", "", cTaraf("doğumtarihi").Value.ToString), 1, -1, CompareMethod.Text)
            sIcerik = ReplaceStr(sIcerik, "ØadresØ", System.Security.SecurityElement.Escape(sAdres), 1, -1, CompareMethod.Text)
            ' The phone gets a label prefix before escaping, so the prefix is escaped together
            ' with it.
            sIcerik = ReplaceStr(sIcerik, "ØtelefonØ", System.Security.SecurityElement.Escape("İletişim: " & sTel), 1, -1, CompareMethod.Text)

            ' Clearing Err here makes the later check reflect only errors raised from the zip
            ' update onward.
            Err.Clear()
            If sIcerik <> "" Then
                Using zArchive As ZipArchive = ZipFile.Open(fNameW, ZipArchiveMode.Update)
                    For Each zEntry As ZipArchiveEntry In zArchive.Entries
                        ' ZipArchiveEntry.Name excludes the folder path, so comparing it
                        ' upper-cased with DOCUMENT.XML finds the body part wherever it sits in
                        ' the archive.
                        If UpperText(zEntry.Name, False) = "DOCUMENT.XML" AndAlso zEntry IsNot Nothing Then
                            ' The entry is opened once to truncate it to zero length, then
                            ' reopened and written from the start. Without the truncation, a
                            ' shorter new XML would leave the tail of the old one behind it.
                            ' StreamWriter writes UTF-8 here.
                            Using swTemizle As New StreamWriter(zEntry.Open())
                                swTemizle.BaseStream.SetLength(0)
                                swTemizle.Flush()
                            End Using
                            Using swYaz As New StreamWriter(zEntry.Open())
                                swYaz.BaseStream.Seek(0, SeekOrigin.Begin)
                                swYaz.Write(sIcerik)
                                swYaz.Flush()
                            End Using
                        End If
                    Next
                End Using
            End If

            ' The file is opened only when no error occurred. Word gets /n when it is installed
            ' and chosen (or nothing was chosen); otherwise LibreOffice gets -o. Both executable
            ' paths pass through To83.
            If Err.Number = 0 Then
                If IsWordInstalled() And (sWordLib = "" Or sWordLib = "WORD") Then
                    Dim psiWord As New ProcessStartInfo With {.WorkingDirectory = AppPath, .UseShellExecute = True, .FileName = To83(WordExe), .Arguments = " /n """ & fNameW & """"}
                    System.Diagnostics.Process.Start(psiWord)
                ElseIf IsLibreInstalled() And (sWordLib = "" Or sWordLib = "LIBRE") Then
                    Dim psiLibre As New ProcessStartInfo With {.WorkingDirectory = AppPath, .UseShellExecute = True, .FileName = To83(LibreExe), .Arguments = " -o """ & fNameW & """"}
                    System.Diagnostics.Process.Start(psiLibre)
                End If
            Else
                ' On error, a file created by this call is deleted and a message is shown. A file
                ' that existed before keeps the copied template bytes.
                If bYeniDosya = True Then
                    My.Computer.FileSystem.DeleteFile(fNameW)
                End If
                MsgBox("Belge hazırlanırken bir hata oluştu.", vbInformation, "Elreto Uzlaştırmacı Uygulaması")
            End If
        ElseIf lMethod = 2 Then
            Dim fn = ".tif"
            ' olası alternatifleri listele
            For Each foundFile As String In Directory.GetFiles(MyDocumentsPath & "\" & dosyano, SearchStr & fn, SearchOption.TopDirectoryOnly)
                foundFile = Path.GetFileName(foundFile)
                ' Same earlier-file check for .tif names, stopping after the first match.
                Dim fndc = ReplaceStr(ReplaceStr(foundFile, "tebligat " & FixPath(cTaraf("kisiKurumAdi").Value & ""), "", 1, -1, CompareMethod.Text), fn, "", 1, -1, CompareMethod.Text).Trim
                If fndc <> "" Then
                    If MsgBox("Bu belge " & fndc & " tarihinde düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", vbQuestion + vbYesNo, "Elreto Uzlaştırmacı Uygulaması") <> vbYes Then GoTo cikintebligat
                Else
                    If MsgBox("Bu belge daha önce düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", vbQuestion + vbYesNo, "Elreto Uzlaştırmacı Uygulaması") <> vbYes Then GoTo cikintebligat
                End If
                Exit For
            Next

            ' CreateTIF receives the same filled markup as the UDF branch, plus the case folder
            ' name.
            CreateTIF(fNameT, s, dosyano)

        End If

' Every cancel path jumps here, and normal flow falls through, so the saved cursor is restored on
' each exit.
cikintebligat:

        Me.Cursor = curCur

    End Sub

End Class
