' Builds a letter for the case row picked from DosyaList and saves it in a per-case folder under
' MyDocumentsPath. Fields from that row, plus Isim and Sicil, fill the placeholders in a template.
' Before writing, it looks for an earlier file of the same kind and asks whether to go on. In mode
' 0 the filled markup goes to CreateUDF. In mode 1 a .docx template resource is written out, its
' document.xml is replaced, and the file is opened in the chosen word processor. The word
' processor choice can be saved per user in the SQLite table tc.
Imports System.IO
Imports System.IO.Compression
Imports System.Data.SQLite

Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' lRowDosya is a 1-based row number, since it is reduced by one before indexing
    ''' ListObject.Rows. lMethod picks the output kind: 0 gives .udf, 1 gives .docx and 2 only
    ''' checks for an existing .tif. Every early Exit Sub puts the saved cursor back first.
    ''' </summary>
    Private Sub InitBelge(lRowDosya As Long, Optional lMethod As Integer = 1)
        ' With this in place, a failing statement is skipped instead of stopping the method. The
        ' Err.Number test after the zip update is the only place where an error changes what
        ' happens.
        On Error Resume Next
        Dim cursorTemp = Me.Cursor
        Me.Cursor = Cursors.WaitCursor

        Dim sTemplateFile As String, zipEntry As ZipArchiveEntry
        With Me.DosyaList.ListObject.Rows(lRowDosya - 1).Cells
            ' The case number becomes the folder name, with slashes turned into dashes so it is
            ' one path segment, e.g. "12/345" becomes "12-345".
            Dim strUzlastirmaNo = ReplaceStr(.Item("esasNo").Value, "/", "-", 1, -1, CompareMethod.Text)

            Dim strSoruşturma As String
            Dim WordOrWriter As Object

            My.Computer.FileSystem.CreateDirectory(MyDocumentsPath)
            My.Computer.FileSystem.CreateDirectory($"{MyDocumentsPath}\{strUzlastirmaNo}")

            ' Both output names are "belge", two spaces, then the formatted current time, so each
            ' run in a new second gets a new file. The "belge *" pattern below finds these names.
            sTemplateFile = $"{MyDocumentsPath}\{strUzlastirmaNo}\belge  {Tarihle(Now.ToString, False)}.udf"
            Dim sTemplateFileWord As String = $"{MyDocumentsPath}\{strUzlastirmaNo}\belge  {Tarihle(Now.ToString, False)}.docx"

            ' If both court fields are empty, the investigation number is used with a fixed
            ' suffix. Otherwise court name and court number are joined with a space.
            If .Item("mahkemeNo").Value = "" And .Item("mahkeme").Value = "" Then
                strSoruşturma = .Item("sorusturmaNo").Value.ToString + " Sayılı Soruşturma"
            Else
                strSoruşturma = .Item("mahkeme").Value.ToString + " " + .Item("mahkemeNo").Value.ToString
            End If

            Dim strContent As String = "<paragraph Alignment=""1""><structure>T.C.<bold=""true""></structure></paragraph>
<paragraph Alignment=""1""><structure>[savcılık]<bold=""true""></structure></paragraph>
<paragraph Alignment=""1""><structure>UZLAŞTIRMA BÜROSUNA<bold=""true""></structure></paragraph>


<paragraph Alignment=""3"" FirstLineIndent=""35.0"" TabSet=""0:0:0"" Hanging=""68.0"">Konu: [uzlaştırmano] Sayılı Uzlaştırma Dosyası</paragraph>
<paragraph Alignment=""3"" FirstLineIndent=""68.0"" TabSet=""0:0:0"" Hanging=""68.0"">([soruşturmano])</paragraph>

<paragraph Alignment=""3"" FirstLineIndent=""35.0"">Belge metni.</paragraph>

<paragraph Alignment=""3"" FirstLineIndent=""35.0"">Gereği arz olunur. [tarih]</paragraph>



<paragraph Alignment=""1"" FirstLineIndent=""170.0"">[uzlaştırmacı]</paragraph>
<paragraph Alignment=""1"" FirstLineIndent=""170.0"">[sicil]</paragraph>
<paragraph Alignment=""1"" FirstLineIndent=""170.0"">Uzlaştırmacı</paragraph>"

            ' Placeholders are replaced with Binary comparison, so only exact bracketed tokens
            ' match. The unit name is upper-cased for the heading.
            strContent = ReplaceStr(strContent, "[savcılık]", UpperText(.Item("birimAdi").Value.ToString, False), 1, -1, CompareMethod.Binary)
            strContent = ReplaceStr(strContent, "[uzlaştırmano]", .Item("esasNo").Value.ToString, 1, -1, CompareMethod.Binary)
            strContent = ReplaceStr(strContent, "[soruşturmano]", strSoruşturma, 1, -1, CompareMethod.Binary)
            ' If the assignment date starts with the fixed sentinel string tested here, an empty
            ' string is formatted instead of that date.
            strContent = ReplaceStr(strContent, "[görevtarihi]", Tarihle(IIf(Strings.Left(.Item("gorevlendirmeTarihi").Value.ToString, 10) = "31.12.3000", "", .Item("gorevlendirmeTarihi").Value.ToString), False), 1, -1, CompareMethod.Binary)

            strContent = ReplaceStr(strContent, "[tarih]", Tarihle(Now.ToString, False), 1, -1, CompareMethod.Binary)
            strContent = ReplaceStr(strContent, "[uzlaştırmacı]", UpperText(Isim, False), 1, -1, CompareMethod.Binary)
            strContent = ReplaceStr(strContent, "[sicil]", Sicil, 1, -1, CompareMethod.Binary)

            ' This pattern is used below with an extension added, so each mode checks only for
            ' earlier files of its own kind.
            Dim filespec As String = "belge *"

            If lMethod = 0 Then
                Dim file As String = ".udf"
                ' Only the first matching file leads to a prompt, because both answers leave the
                ' loop. Yes exits the loop and creation goes on; No restores the cursor and leaves
                ' the method.
                For Each fname As String In Directory.GetFiles($"{MyDocumentsPath}\{strUzlastirmaNo}", filespec & file, SearchOption.TopDirectoryOnly)
                    fname = Path.GetFileName(fname)
                    ' Removing "belge" and the extension, then trimming, leaves the time stamp,
                    ' e.g. "belge  X.udf" gives "X". An empty result, as in "belge .udf", leads to
                    ' the prompt that has no date.
                    Dim result = ReplaceStr(ReplaceStr(fname, "belge", "", 1, -1, CompareMethod.Text), file, "", 1, -1, CompareMethod.Text).Trim
                    If result <> "" Then
                        If MsgBox($"Bu belge {result} tarihinde düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Elreto Uzlaştırmacı Uygulaması") = MsgBoxResult.Yes Then
                            Exit For
                        Else
                            Me.Cursor = cursorTemp
                            Exit Sub
                        End If
                    Else
                        If MsgBox("Bu belge daha önce düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Elreto Uzlaştırmacı Uygulaması") = MsgBoxResult.Yes Then
                            Exit For
                        Else
                            Me.Cursor = cursorTemp
                            Exit Sub
                        End If

                    End If
                Next
            ElseIf lMethod = 1 Then

                WordOrWriter = ""

                ' The user is only asked to choose when both applications are detected. If only
                ' one is present, it is used without asking.
                If IsWordInstalled() And IsLibreInstalled() Then
                    WordOrWriter = ""
                    Using cmd As New SQLiteCommand()
                        cmd.Connection = Connection

                        cmd.CommandType = CommandType.Text
                        ' The subquery returns the stored choice for this user, or '' when no row
                        ' matches txtTC. The outer LIMIT 1 yields a single scalar whenever tc has
                        ' any row.
                        cmd.CommandText = "SELECT ifnull((select defaultdoc from tc where tcme=@tcme),'') AS defaultdoc FROM tc LIMIT 1"
                        cmd.Parameters.AddWithValue("@tcme", txtTC.Text)
                        WordOrWriter = cmd.ExecuteScalar()

                    End Using

                    ' An empty result means no saved choice, so the user is asked. A saved "WORD"
                    ' or "LIBRE" skips both prompts.
                    If WordOrWriter = "" Then
                        Dim ret = MsgBoxResult.Cancel
                        ret = MessageBoxEx("WORD|LIBRE|Vazgeç",
                           $"Sisteminizde hem Microsoft Office Word hem de LibreOffice Writer uygulamaları mevcut. Bu belgeyi her ikisi ile de açabilirsiniz." & vbCrLf & vbCrLf &
                           $"Hangi uygulamayı kullanmak istersiniz?",
                           "Elreto Uzlaştırmacı Uygulaması",
                           MessageBoxButtons.YesNoCancel,
                           MessageBoxIcon.Question,
                           MessageBoxDefaultButton.Button1)
                        ' MessageBoxEx shows the three labels on the Yes/No/Cancel buttons, so Yes
                        ' maps to WORD, No to LIBRE, and anything else cancels the whole
                        ' operation.
                        If ret = MsgBoxResult.Yes Then
                            WordOrWriter = "WORD"
                        ElseIf ret = MsgBoxResult.No Then
                            WordOrWriter = "LIBRE"
                        Else

                            Me.Cursor = cursorTemp
                            Exit Sub
                        End If

                        ret = MsgBoxResult.Cancel
                        ret = MsgBox($"Bundan sonra, bu tip belgeleri açmak için {WordOrWriter} uygulamasını varsayılan olarak kullanmak ister misiniz?",
                                  vbYesNo + vbQuestion,
                           "Elreto Uzlaştırmacı Uygulaması")
                        ' The choice is saved only when the user agrees. From then on, the lookup
                        ' above returns it and the prompts no longer appear.
                        If ret = vbYes Then

                            Using cmd As New SQLiteCommand()
                                cmd.Connection = Connection

                                cmd.CommandType = CommandType.Text
                                cmd.CommandText = "update tc set defaultdoc=@defaultdoc where tcme=@tcme"
                                cmd.Parameters.AddWithValue("@defaultdoc", WordOrWriter)
                                cmd.Parameters.AddWithValue("@tcme", txtTC.Text)
                                cmd.ExecuteNonQuery()
                            End Using

                        End If


                    End If

                ElseIf IsWordInstalled() Then
                    WordOrWriter = "WORD"
                ElseIf IsLibreInstalled() Then
                    WordOrWriter = "LIBRE"
                Else
                    ' With no usable application, nothing is written and the method ends after the
                    ' message.
                    MsgBox($"Sisteminizde bu belge tipini açmak için kullanılabilecek (Microsoft Office Word, LibreOffice Writer, OpenOffice vb.) uygulamalar bulunamadı.",
                       vbInformation,
                       "Elreto Uzlaştırmacı Uygulaması")
                    Me.Cursor = cursorTemp
                    Exit Sub
                End If

                Dim file As String = ".docx"

                ' Same single-prompt check as for .udf, but against earlier .docx letters in the
                ' case folder.
                For Each fname As String In Directory.GetFiles($"{MyDocumentsPath}\{strUzlastirmaNo}", filespec & file, SearchOption.TopDirectoryOnly)
                    fname = Path.GetFileName(fname)
                    Dim result = ReplaceStr(ReplaceStr(fname, "belge", "", 1, -1, CompareMethod.Text), file, "", 1, -1, CompareMethod.Text).Trim
                    If result <> "" Then
                        If MsgBox($"Bu belge {result} tarihinde düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Elreto Uzlaştırmacı Uygulaması") = MsgBoxResult.Yes Then
                            Exit For
                        Else
                            Me.Cursor = cursorTemp
                            Exit Sub
                        End If
                    Else
                        If MsgBox("Bu belge daha önce düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Elreto Uzlaştırmacı Uygulaması") = MsgBoxResult.Yes Then
                            Exit For
                        Else
                            Me.Cursor = cursorTemp
                            Exit Sub
                        End If

                    End If
                Next

            ElseIf lMethod = 2 Then
                Dim file As String = ".tif"
                ' Checks for earlier .tif files and asks the same question as in the other modes.
                For Each fname As String In Directory.GetFiles($"{MyDocumentsPath}\{strUzlastirmaNo}", filespec & file, SearchOption.TopDirectoryOnly)
                    fname = Path.GetFileName(fname)
                    Dim result = ReplaceStr(ReplaceStr(fname, "belge", "", 1, -1, CompareMethod.Text), file, "", 1, -1, CompareMethod.Text).Trim
                    If result <> "" Then
                        If MsgBox($"Bu belge {result} tarihinde düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Elreto Uzlaştırmacı Uygulaması") = MsgBoxResult.Yes Then
                            Exit For
                        Else
                            Me.Cursor = cursorTemp
                            Exit Sub
                        End If
                    Else
                        If MsgBox("Bu belge daha önce düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Elreto Uzlaştırmacı Uygulaması") = MsgBoxResult.Yes Then
                            Exit For
                        Else
                            Me.Cursor = cursorTemp
                            Exit Sub
                        End If

                    End If
                Next
            End If


            If lMethod = 0 Then
                ' The filled markup, the target .udf path and the folder key are passed to
                ' CreateUDF, which writes the file.
                CreateUDF(sTemplateFile, strContent, CStr(strUzlastirmaNo))
            ElseIf lMethod = 1 Then
                ' This is computed before the template is written, so a failure deletes only a
                ' file this call created and keeps one that already existed under the same name.
                Dim isNewFile = Not File.Exists(sTemplateFileWord)
                Dim arrBelge = CType(ResourceSet.GetObject("belge"), Byte())
                ' If the resource is missing, nothing is written or opened, and the method falls
                ' through to restoring the cursor.
                If arrBelge Is Nothing Then
                Else
                    File.WriteAllBytes(sTemplateFileWord, arrBelge)


                    ' belge_content holds the document.xml text with Ø-delimited placeholders.
                    ' Text values pass through SecurityElement.Escape so characters such as &, <
                    ' and quotes don't break the XML.
                    Dim strContentWord As String = belge_content
                    strContentWord = ReplaceStr(strContentWord, "ØsavcılıkØ", System.Security.SecurityElement.Escape(UpperText(.Item("birimAdi").Value.ToString, False)), 1, -1, CompareMethod.Text)
                    strContentWord = ReplaceStr(strContentWord, "ØuzlaştırmanoØ", System.Security.SecurityElement.Escape(.Item("esasNo").Value.ToString), 1, -1, CompareMethod.Text)
                    strContentWord = ReplaceStr(strContentWord, "ØsoruşturmanoØ", System.Security.SecurityElement.Escape(strSoruşturma), 1, -1, CompareMethod.Text)
                    strContentWord = ReplaceStr(strContentWord, "ØgörevtarihiØ", Tarihle(IIf(Strings.Left(.Item("gorevlendirmeTarihi").Value.ToString, 10) = "31.12.3000", "", .Item("gorevlendirmeTarihi").Value), False), 1, -1, CompareMethod.Text)
                    strContentWord = ReplaceStr(strContentWord, "ØtarihØ", Tarihle(Now.ToString, False), 1, -1, CompareMethod.Text)
                    strContentWord = ReplaceStr(strContentWord, "ØuzlaştırmacıØ", System.Security.SecurityElement.Escape(UpperText(Isim, False)), 1, -1, CompareMethod.Text)
                    strContentWord = ReplaceStr(strContentWord, "ØsicilØ", System.Security.SecurityElement.Escape(Sicil), 1, -1, CompareMethod.Text)

                    ' Clearing here means that only errors raised while rewriting the archive
                    ' decide the outcome below.
                    Err.Clear()
                    If strContentWord <> "" Then
                        Using zip As ZipArchive = System.IO.Compression.ZipFile.Open(sTemplateFileWord, ZipArchiveMode.Update)
                            For Each zipEntry In zip.Entries
                                ' Entry.Name has no folder part, so the upper-cased comparison
                                ' matches document.xml whatever its directory inside the package.
                                If UpperText(zipEntry.Name, False) = "DOCUMENT.XML" Then
                                    If zipEntry IsNot Nothing Then
                                        ' Dosya içeriğini temizle ve eski yerini kapat ------------------
                                        Using sw As StreamWriter = New StreamWriter(zipEntry.Open())
                                            ' The entry is cut to zero length first. Without this,
                                            ' a new text shorter than the template would leave old
                                            ' bytes at its end. The first writer is disposed
                                            ' before the entry is opened again for writing.
                                            sw.BaseStream.SetLength(0)
                                            sw.Flush()
                                        End Using
                                        ' Dosya içeriğini güncelle --------------------------------------
                                        Using sw As StreamWriter = New StreamWriter(zipEntry.Open())
                                            ' The second open writes the filled XML from offset
                                            ' zero into the emptied entry. The archive is saved
                                            ' when the Using block disposes it.
                                            sw.BaseStream.Seek(0, SeekOrigin.Begin)
                                            sw.Write(strContentWord)
                                            sw.Flush()
                                        End Using

                                    End If
                                End If
                            Next
                        End Using

                    End If

                    If Err.Number = 0 Then
                        ' WordOrWriter picks the application when both are installed. Word gets /n
                        ' and LibreOffice gets -o, each with the quoted path so spaces in folder
                        ' names stay in one argument.
                        If IsWordInstalled() And (WordOrWriter = "" Or WordOrWriter = "WORD") Then
                            Dim ps As New ProcessStartInfo
                            ps.WorkingDirectory = AppPath
                            ps.UseShellExecute = True
                            ps.FileName() = To83(WordExe)
                            ps.Arguments = " /n """ & sTemplateFileWord & """"
                            System.Diagnostics.Process.Start(ps)
                        ElseIf IsLibreInstalled() And (WordOrWriter = "" Or WordOrWriter = "LIBRE") Then
                            Dim ps As New ProcessStartInfo
                            ps.WorkingDirectory = AppPath
                            ps.UseShellExecute = True
                            ps.FileName() = To83(LibreExe)
                            ps.Arguments = " -o """ & sTemplateFileWord & """"
                            System.Diagnostics.Process.Start(ps)

                        End If
                    Else
                        ' On failure, a partly written file is removed only if it was new, and
                        ' then the user is told the letter could not be prepared.
                        If isNewFile = True Then
                            My.Computer.FileSystem.DeleteFile(sTemplateFileWord)
                        End If
                        MsgBox($"Belge hazırlanırken bir hata oluştu.", vbInformation, "Elreto Uzlaştırmacı Uygulaması")
                    End If

                End If


            End If
        End With

        ' This is reached on every path that does not exit early, including mode 2 and a missing
        ' template resource.
        Me.Cursor = cursorTemp

    End Sub

End Class
