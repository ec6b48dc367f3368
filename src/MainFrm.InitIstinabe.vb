' Builds a letter to one party of a mediation case from the selected rows of the case grid and the
' party grid, in one of three forms chosen by the method argument: a UDF file, a .docx opened in
' an external editor, or a TIF. It reads the case and party cells and asks the user for an address
' or phone when the party row has none. It fills a square-bracket placeholder template, then
' checks the case folder for an earlier letter to the same party before writing anything. The
' .docx form copies an embedded template into the folder and rewrites its document.xml from a
' second text with Ø-delimited placeholders. It then opens the file in Word or LibreOffice,
' depending on what is installed and on the default stored in the SQLite tc table. Control moves
' between these stages by labelled jumps, and every path ends at the label that restores the
' cursor saved on entry.
Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' lRowDosya and lRowTaraf are 1-based row numbers in the case and party grids. lMethod 0
    ''' writes a UDF, 1 (the default) writes a .docx and opens it, and 2 writes a TIF. Any other
    ''' value leaves without writing, but only after the address and phone prompts.
    ''' </summary>
    Private Sub InitIstinabe(ByVal lRowDosya As Long, ByVal lRowTaraf As Long, Optional ByVal lMethod As Integer = 1)
        ' A failing statement is skipped and execution continues. The .docx stage relies on
        ' Err.Number to detect failure, so adding structured error handling here changes that
        ' check.
        On Error Resume Next
        Dim cur As Windows.Forms.Cursor = Me.Cursor
        Me.Cursor = Cursors.WaitCursor
        ' The grids are indexed from zero, so row 1 maps to Rows(0).
        Dim oCellsDosya As DataGridViewCellCollection = DosyaList.ListObject.Rows(lRowDosya - 1).Cells
        Dim oCellsTaraf As DataGridViewCellCollection = TarafList.ListObject.Rows(lRowTaraf - 1).Cells
        ' The case number becomes the folder name, and a slash would act as a path separator, so
        ' "12/345" becomes the folder "12-345".
        Dim sDosyaAdi As Object = ReplaceStr(oCellsDosya("esasNo").Value, "/", "-", 1, -1, CompareMethod.Text)
        Dim sTarafAdi As String = FixPath(oCellsTaraf("kisiKurumAdi").Value & "")
        My.Computer.FileSystem.CreateDirectory(MyDocumentsPath)
        My.Computer.FileSystem.CreateDirectory(MyDocumentsPath & "\" & sDosyaAdi)
        ' The three paths share one stem: "istinabe", the party name and the date stamp from
        ' Tarihle. They differ only in extension, so a second letter on the same day targets the
        ' same file name.
        Dim sPathUdf As String = MyDocumentsPath & "\" & sDosyaAdi & "\istinabe " & sTarafAdi & " " & Tarihle(Now.ToString, False) & ".udf"
        Dim sPathDocx As String = MyDocumentsPath & "\" & sDosyaAdi & "\istinabe " & sTarafAdi & " " & Tarihle(Now.ToString, False) & ".docx"
        Dim sPathTif As String = MyDocumentsPath & "\" & sDosyaAdi & "\istinabe " & sTarafAdi & " " & Tarihle(Now.ToString, False) & ".tif"
        Dim sSoruşturmaNo, sSoruşturmaMahkeme

        ' Both court fields must be empty to fall back to the investigation number. If either has
        ' text, the two are joined with a space and labelled as court/case number.
        If oCellsDosya("mahkemeNo").Value = "" And oCellsDosya("mahkeme").Value = "" Then
            sSoruşturmaNo = oCellsDosya("sorusturmaNo").Value.ToString
            sSoruşturmaMahkeme = "Soruşturma No"
        Else
            sSoruşturmaNo = oCellsDosya("mahkeme").Value.ToString & " " & oCellsDosya("mahkemeNo").Value.ToString
            sSoruşturmaMahkeme = "Mahkeme/Esas No"
        End If

        Dim sAdres As String = ""
        ' A stored letter address takes precedence. Otherwise SeçAdres asks the user, and a
        ' "CANCEL" result abandons the letter before anything is written.
        If oCellsTaraf("belgeadres").Value.ToString.Trim = "" Then
            sAdres = SeçAdres(lRowTaraf)
            If sAdres.ToString = "CANCEL" Then GoTo exits
        Else
            sAdres = oCellsTaraf("belgeadres").Value.ToString.Trim
        End If
        Dim sTelefon As String = ""
        ' The phone follows the same rule: a non-blank stored value is used, otherwise SeçTel
        ' prompts, and "CANCEL" aborts.
        If oCellsTaraf("belgetelefon").Value.ToString.Trim = "" Then
            sTelefon = SeçTel(lRowTaraf)
            If sTelefon = "CANCEL" Then GoTo exits
        Else
            sTelefon = oCellsTaraf("belgetelefon").Value.ToString.Trim
        End If
        ' This template serves the UDF and TIF outputs, and its square-bracket tokens are filled
        ' below. The .docx output uses istinabe_content with its own Ø-delimited tokens instead.
        Dim content As Object = "<paragraph Alignment=""1""><structure>UZLAŞMA GÖRÜŞMESİNE DAİR MEKTUP<bold=""true""></structure></paragraph>" & vbNewLine & vbNewLine & "<paragraph Alignment=""0""><structure>Gönderileceği Adres:<bold=""true""></structure></paragraph>" & vbNewLine & "<paragraph Alignment=""0"" FirstLineIndent=""35.0"" Hanging=""35.0"">[adres]</paragraph>" & vbNewLine & "<paragraph Alignment=""0"" FirstLineIndent=""35.0"" Hanging=""35.0"">[telefon]</paragraph>" & vbNewLine & vbNewLine & vbNewLine & "<paragraph Alignment=""0"" FirstLineIndent=""35.0"">Sayın <structure>[taraf]<bold=""true""></structure></paragraph>" & vbNewLine & vbNewLine & "<paragraph Alignment=""3"" FirstLineIndent=""35.0"">[savcılık] Uzlaştırma Bürosu tarafından görevlendirilmiş olduğum, <structure>[soruşturmano]<bold=""true""></structure> [soruşturmamahkeme] ve <structure>[uzlaştırmano]<bold=""true""></structure> sayılı uzlaştırma dosyası kapsamında, [sıfat] konumunda taraf olarak bulunmaktasınız.</paragraph>" & vbNewLine & vbNewLine & "<paragraph Alignment=""3"" FirstLineIndent=""35.0"">Tarafınıza göndermiş olduğum Uzlaşma Teklif Formunda ""KABUL EDİYORUM"" ya da ""KABUL ETMİYORUM"" kısmını, Uzlaştırma Raporunda ise tüm nüshalarını imzalayarak bulunduğunuz yerleşim yerindeki Cumhuriyet Başsavcılığı Talimat Bürosunda bulunan görevli memura teslim edebileceğinizi bilgilerinize sunarım.</paragraph>" & vbNewLine & vbNewLine & vbNewLine & vbNewLine & vbNewLine & "<paragraph Alignment=""1"" FirstLineIndent=""170.0"">[uzlaştırmacı]</paragraph>" & vbNewLine & "<paragraph Alignment=""1"" FirstLineIndent=""170.0"">[sicil]</paragraph>" & vbNewLine & "<paragraph Alignment=""1"" FirstLineIndent=""170.0"">Uzlaştırmacı</paragraph>" & vbNewLine & vbNewLine & vbNewLine & vbNewLine & "<paragraph Alignment=""0""><structure>Uzlaştırmacı İrtibat Bilgisi:<bold=""true""></structure></paragraph>" & vbNewLine & "<paragraph Alignment=""0"">[adresim]</paragraph>" & vbNewLine & "<paragraph Alignment=""0"">[telefonum]</paragraph>" & vbNewLine & vbNewLine & "<paragraph Alignment=""0""><structure>Eki:<bold=""true""></structure></paragraph>" & vbNewLine & "<paragraph Alignment=""0"">Uzlaşma Teklif Formu, Uzlaştırma Raporu</paragraph>"
        Dim oldArray() As String = {}
        Dim newArray() As String = {}
        ' These replacements use binary comparison, so each token must match the template exactly,
        ' including case. Names, the unit and the address are upper-cased through UpperText first.
        content = ReplaceStr(content, "[savcılık]", UpperText(oCellsDosya("birimAdi").Value.ToString, False), 1, -1, CompareMethod.Binary)
        content = ReplaceStr(content, "[uzlaştırmano]", oCellsDosya("esasNo").Value.ToString, 1, -1, CompareMethod.Binary)
        content = ReplaceStr(content, "[soruşturmano]", sSoruşturmaNo, 1, -1, CompareMethod.Binary)
        content = ReplaceStr(content, "[soruşturmamahkeme]", sSoruşturmaMahkeme, 1, -1, CompareMethod.Binary)
        content = ReplaceStr(content, "[sıfat]", UpperText(oCellsTaraf("tarafSifati").Value.ToString, False), 1, -1, CompareMethod.Binary)
        content = ReplaceStr(content, "[taraf]", UpperText(oCellsTaraf("kisikurumAdi").Value.ToString, False), 1, -1, CompareMethod.Binary)
        content = ReplaceStr(content, "[adres]", UpperText(sAdres.ToString, False), 1, -1, CompareMethod.Binary)
        content = ReplaceStr(content, "[telefon]", sTelefon, 1, -1, CompareMethod.Binary)
        content = ReplaceStr(content, "[tarih]", Tarihle(Now.ToString, False), 1, -1, CompareMethod.Binary)
        content = ReplaceStr(content, "[uzlaştırmacı]", UpperText(Isim, False), 1, -1, CompareMethod.Binary)
        content = ReplaceStr(content, "[sicil]", Sicil, 1, -1, CompareMethod.Binary)
        content = ReplaceStr(content, "[adresim]", UpperText(Adresim, False), 1, -1, CompareMethod.Binary)
        content = ReplaceStr(content, "[telefonum]", Telefonum, 1, -1, CompareMethod.Binary)

        ' Matches any earlier letter for this party in the case folder: the name, a space and the
        ' dd.MM.yyyy stamp that follows it in the file stem.
        Dim inp As Object = "istinabe " & sTarafAdi & " ??.??.????"
        ' sWord holds the chosen editor, "WORD" or "LIBRE", and is read again when the .docx is
        ' opened.
        Dim sWord As Object = ""
        If lMethod = 0 Then
            Dim searchpattern As Object = ".udf"
            ' Only the case folder itself is searched. The "?" wildcards in inp plus the extension
            ' give a pattern like "istinabe <party> ??.??.????.udf".
            For Each file As String In System.IO.Directory.GetFiles(MyDocumentsPath & "\" & sDosyaAdi, inp & searchpattern, System.IO.SearchOption.TopDirectoryOnly)
                Dim Isminepek As String = file
                Isminepek = System.IO.Path.GetFileName(Isminepek)
                ' Stripping the "istinabe <party>" prefix and the extension leaves the earlier
                ' file's date stamp, which is shown in the prompt. If nothing remains, a generic
                ' "prepared before" prompt is used instead.
                Dim sIs As Object = ReplaceStr(ReplaceStr(Isminepek, "istinabe " & sTarafAdi, "", 1, -1, CompareMethod.Text), searchpattern, "", 1, -1, CompareMethod.Text).Trim
                If sIs <> "" Then
                    ' Either answer leaves the loop, so the user is asked only about the first
                    ' matching file. Yes continues to CreateUDF and No abandons.
                    If MsgBox("Bu belge " & sIs & " tarihinde düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Elreto Uzlaştırmacı Uygulaması") = vbYes Then
                        Exit For
                    Else
                        GoTo exits
                    End If
                Else
                    If MsgBox("Bu belge daha önce düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Elreto Uzlaştırmacı Uygulaması") = vbYes Then
                        Exit For
                    Else
                        GoTo exits
                    End If
                End If
            Next
        ElseIf lMethod = 1 Then
            sWord = ""
            ' With both editors present, the choice comes from the stored default or from the
            ' user. With only one installed, that one is used without asking.
            If IsWordInstalled() And IsLibreInstalled() Then
                sWord = ""
                Dim mycmd = New SQLite.SQLiteCommand
                mycmd.Connection = Connection
                mycmd.CommandType = CommandType.Text
                ' LIMIT 1 keeps the outer SELECT to at most one row. ifnull turns a missing match
                ' for @tc into an empty string, which triggers the prompt below.
                mycmd.CommandText = "SELECT ifnull((select defaultdoc from tc where tcme=@tc),'') AS defaultdoc FROM tc LIMIT 1"
                mycmd.Parameters.AddWithValue("@tc", txtTC.Text)
                Using cmd As SQLite.SQLiteCommand = mycmd
                    sWord = cmd.ExecuteScalar
                End Using
                If sWord = "" Then
                    Dim sMsg As Object = MsgBoxResult.Cancel
                    ' MessageBoxEx relabels Yes/No/Cancel as WORD, LIBRE and cancel. Yes maps to
                    ' Word, No to LibreOffice, and any other result abandons.
                    sMsg = MessageBoxEx("WORD|LIBRE|Vazgeç", "Sisteminizde hem Microsoft Office Word hem de LibreOffice Writer uygulamaları mevcut. Bu belgeyi her ikisi ile de açabilirsiniz." & vbNewLine & vbNewLine & "Hangi uygulamayı kullanmak istersiniz?", "Elreto Uzlaştırmacı Uygulaması", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                    If sMsg = MsgBoxResult.Yes Then
                        sWord = "WORD"
                    ElseIf sMsg = MsgBoxResult.No Then
                        sWord = "LIBRE"
                    Else
                        GoTo exits
                    End If
                    sMsg = MsgBoxResult.Cancel
                    ' Answering Yes stores the choice on the tc row matching txtTC, so later calls
                    ' skip the editor prompt.
                    sMsg = MsgBox("Bundan sonra, bu tip belgeleri açmak için " & sWord & " uygulamasını varsayılan olarak kullanmak ister misiniz?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Elreto Uzlaştırmacı Uygulaması")
                    If sMsg = MsgBoxResult.Yes Then
                        Dim mycmd2 = New SQLite.SQLiteCommand
                        mycmd2.Connection = Connection
                        mycmd2.CommandType = CommandType.Text
                        mycmd2.CommandText = "update tc set defaultdoc=@doc where tcme=@tc"
                        mycmd2.Parameters.AddWithValue("@doc", sWord)
                        mycmd2.Parameters.AddWithValue("@tc", txtTC.Text)
                        Using cmd As SQLite.SQLiteCommand = mycmd2
                            cmd.ExecuteNonQuery()
                        End Using
                    End If
                End If
            ElseIf IsWordInstalled() Then
                sWord = "WORD"
            ElseIf IsLibreInstalled() Then
                sWord = "LIBRE"
            Else
                MsgBox("Sisteminizde bu belge tipini açmak için kullanılabilecek (Microsoft Office Word, LibreOffice Writer, OpenOffice vb.) uygulamalar bulunamadı.", MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması")
                GoTo exits
            End If
            Dim searchpattern As Object = ".docx"
            ' Unlike the UDF branch, Yes falls through to GoTo torba and No jumps to exits, so
            ' again only the first match is asked about. With no match the loop body never runs,
            ' and the jump after the loop goes to torba.
            For Each file As String In System.IO.Directory.GetFiles(MyDocumentsPath & "\" & sDosyaAdi, inp & searchpattern, System.IO.SearchOption.TopDirectoryOnly)
                Dim Isminepek As String = file
                Isminepek = System.IO.Path.GetFileName(Isminepek)
                Dim sIs As Object = ReplaceStr(ReplaceStr(Isminepek, "istinabe " & sTarafAdi, "", 1, -1, CompareMethod.Text), searchpattern, "", 1, -1, CompareMethod.Text).Trim
                If sIs <> "" Then
                    If MsgBox("Bu belge " & sIs & " tarihinde düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Elreto Uzlaştırmacı Uygulaması") = vbYes Then

                    Else
                        GoTo exits
                    End If
                Else
                    If MsgBox("Bu belge daha önce düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Elreto Uzlaştırmacı Uygulaması") = vbYes Then
                    Else
                        GoTo exits
                    End If
                End If
                GoTo torba
            Next
            GoTo torba
        ElseIf lMethod = 2 Then
            ' The same duplicate check is applied to .tif files, and it ends at savetif.
            Dim searchpattern As Object = ".tif"
            For Each file As String In System.IO.Directory.GetFiles(MyDocumentsPath & "\" & sDosyaAdi, inp & searchpattern, System.IO.SearchOption.TopDirectoryOnly)
                Dim Isminepek As String = file
                Isminepek = System.IO.Path.GetFileName(Isminepek)
                Dim sIs As Object = ReplaceStr(ReplaceStr(Isminepek, "istinabe " & sTarafAdi, "", 1, -1, CompareMethod.Text), searchpattern, "", 1, -1, CompareMethod.Text).Trim
                If sIs <> "" Then
                    If MsgBox("Bu belge " & sIs & " tarihinde düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Elreto Uzlaştırmacı Uygulaması") = vbYes Then

                    Else
                        GoTo exits
                    End If
                Else
                    If MsgBox("Bu belge daha önce düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Elreto Uzlaştırmacı Uygulaması") = vbYes Then
                    Else
                        GoTo exits
                    End If
                End If
                GoTo savetif
            Next
            GoTo savetif
        Else
            GoTo exits
        End If
        ' This line is reached only for lMethod 0, because every other branch jumps away before
        ' it.
        CreateUDF(sPathUdf, content, sDosyaAdi)
        GoTo exits
torba:
        ' This is recorded before the template is written. A failed edit then deletes only a file
        ' created by this call and keeps a same-day file that already existed.
        Dim docxNotExists As Object = Not (IO.File.Exists(sPathDocx))
        Dim my_resources = ResourceSet
        ' The embedded "istinabe" resource is a complete .docx, and WriteAllBytes overwrites any
        ' file at sPathDocx. A missing resource abandons before the .docx is created.
        Dim this_data = DirectCast(my_resources.GetObject("istinabe"), Byte())
        If Not (this_data Is Nothing) Then
            System.IO.File.WriteAllBytes(sPathDocx, this_data)
        Else
            GoTo exits
        End If
        ' istinabe_content is the replacement body for the package's document.xml. Ø marks delimit
        ' its tokens, and matching ignores case.
        Dim _content As String = istinabe_content
        _content = ReplaceStr(_content, "ØsavcılıkØ", UpperText(oCellsDosya("birimAdi").Value.ToString, False), 1, -1, CompareMethod.Text)
        _content = ReplaceStr(_content, "ØuzlaştırmanoØ", oCellsDosya("esasNo").Value.ToString, 1, -1, CompareMethod.Text)
        _content = ReplaceStr(_content, "ØsoruşturmanoØ", sSoruşturmaNo, 1, -1, CompareMethod.Text)
        _content = ReplaceStr(_content, "ØsoruşturmamahkemeØ", sSoruşturmaMahkeme, 1, -1, CompareMethod.Text)
        ' SecurityElement.Escape turns &, <, >, quotes and apostrophes into XML entities, so these
        ' free-text values land in document.xml as text rather than markup.
        _content = ReplaceStr(_content, "ØtarafØ", System.Security.SecurityElement.Escape(UpperText(oCellsTaraf("kisiKurumAdi").Value.ToString, False)), 1, -1, CompareMethod.Text)
        _content = ReplaceStr(_content, "ØsıfatØ", oCellsTaraf("tarafSifati").Value, 1, -1, CompareMethod.Text)
        _content = ReplaceStr(_content, "ØadresØ", System.Security.SecurityElement.Escape(sAdres), 1, -1, CompareMethod.Text)
        _content = ReplaceStr(_content, "ØtelefonØ", "İletişim: " & sTelefon, 1, -1, CompareMethod.Text)
        _content = ReplaceStr(_content, "ØtarihØ", Tarihle(Now.ToString, False), 1, -1, CompareMethod.Text)
        _content = ReplaceStr(_content, "ØuzlaştırmacıØ", UpperText(Isim, False), 1, -1, CompareMethod.Text)
        _content = ReplaceStr(_content, "ØsicilØ", Sicil, 1, -1, CompareMethod.Text)
        _content = ReplaceStr(_content, "ØadresimØ", System.Security.SecurityElement.Escape(UpperText(Adresim, False)), 1, -1, CompareMethod.Text)
        _content = ReplaceStr(_content, "ØtelefonumØ", Telefonum, 1, -1, CompareMethod.Text)

        ' Clearing here means the Err.Number test below reflects only errors from rewriting the
        ' archive, not from the lookups and replacements above.
        Err.Clear()
        If _content <> "" Then
            ' Update mode edits the copied template in place, and disposing the archive at End
            ' Using writes the changes back to disk.
            Using z As IO.Compression.ZipArchive = IO.Compression.ZipFile.Open(sPathDocx, IO.Compression.ZipArchiveMode.Update)
                For Each entry As IO.Compression.ZipArchiveEntry In z.Entries
                    ' entry.Name is the file name without its folder, so this matches
                    ' word/document.xml in any letter case.
                    If UpperText(entry.Name, False) = "DOCUMENT.XML" Then
                        If entry IsNot Nothing Then
                            ' The first stream truncates the entry to zero length, so a new body
                            ' shorter than the template's leaves no trailing old bytes.
                            Using writeStream As IO.StreamWriter = New IO.StreamWriter(entry.Open())
                                writeStream.BaseStream.SetLength(0)
                                writeStream.Flush()
                            End Using
                            ' A second stream starts at the beginning of the emptied entry and
                            ' writes the filled XML, using StreamWriter's default UTF-8 encoding.
                            Using writeStream As IO.StreamWriter = New IO.StreamWriter(entry.Open())
                                writeStream.BaseStream.Seek(0, IO.SeekOrigin.Begin)
                                writeStream.Write(_content)
                                writeStream.Flush()
                            End Using
                        End If
                    End If
                Next
            End Using
        End If
        ' Zero means the archive was rewritten without error, and the file is opened in the editor
        ' chosen earlier. Word is also used when sWord is empty and Word is installed.
        If Err.Number = 0 Then
            If IsWordInstalled() And (sWord = "" Or sWord = "WORD") Then
                Dim processInfo As New ProcessStartInfo()
                processInfo.WorkingDirectory = AppPath
                processInfo.UseShellExecute = True
                processInfo.FileName = To83(WordExe)
                ' The path is wrapped in quotes so that spaces in the folder or party name reach
                ' the editor as one argument.
                processInfo.Arguments = " /n """ & sPathDocx & """"
                System.Diagnostics.Process.Start(processInfo)
            ElseIf IsLibreInstalled() And (sWord = "" Or sWord = "LIBRE") Then
                Dim processInfo As New ProcessStartInfo()
                processInfo.WorkingDirectory = AppPath
                processInfo.UseShellExecute = True
                processInfo.FileName = To83(LibreExe)
                processInfo.Arguments = " -o """ & sPathDocx & """"
                System.Diagnostics.Process.Start(processInfo)
            End If
            GoTo exits
        Else
            ' The file is deleted only when it did not exist before this call, then the user is
            ' told preparation failed.
            If docxNotExists = True Then My.Computer.FileSystem.DeleteFile(sPathDocx)
            MsgBox("Belge hazırlanırken bir hata oluştu.", MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması")
            GoTo exits
        End If
savetif:
        ' CreateTIF receives the bracket-filled content, not the .docx XML, and execution then
        ' falls into exits.
        CreateTIF(sPathTif, content, sDosyaAdi)
' Every path, including cancellations and errors, ends here, so the cursor saved on entry is
' restored.
exits:
        Me.Cursor = cur
    End Sub

End Class
