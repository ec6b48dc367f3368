' Builds a request letter asking for extra time on a mediation case, filling its placeholders from
' a selected grid row, the date typed on the form and the current user's Isim and Sicil values.
' InitUzatma chooses the output with lMethod: 0 hands markup text to CreateUDF, 1 writes a .docx
' from an embedded template, rewrites its document.xml and opens it in Word or LibreOffice, and 2
' hands the same markup to CreateTIF. Each mode first scans the case folder for an earlier file of
' its own extension and asks before creating another. The preferred editor is read from, and
' optionally saved to, the tc table through the shared SQLite Connection, keyed by txtTC.
Imports System.IO
Imports System.IO.Compression
Imports System.Data.SQLite

Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#End Region


#Region "Ek Süre Evrakı Hazırla"

    ''' <summary>
    ''' lRowDosya is one-based, because the row index below subtracts 1. Any lMethod other than 0, 1
    ''' or 2 only restores the cursor.
    ''' </summary>
    Private Sub InitUzatma(ByVal lRowDosya As Long, Optional ByVal lMethod As Integer = 1)
        'lMethod 0 : Kaydet
        'lMethod 1 : Görüntüle
        'lMethod 2 : TIF Görüntüle
        On Error Resume Next
        ' Every exit goes through the EndSub label, which puts this cursor back.
        Dim oldCursor As Cursor = Cursor
        Cursor = Cursors.WaitCursor
        Dim row = DosyaList.ListObject.Rows.Item(lRowDosya - 1).Cells
        ' The case number becomes a folder name, so slashes turn into dashes, e.g. "12/34" becomes
        ' "12-34".
        Dim esasNo = ReplaceStr(row("esasNo").Value, "/", "-", 1, -1, CompareMethod.Text)
        My.Computer.FileSystem.CreateDirectory(MyDocumentsPath)
        My.Computer.FileSystem.CreateDirectory(MyDocumentsPath & "\" & esasNo)
        ' All three paths share the stem "ek_süre" plus two spaces plus the formatted time,
        ' differing only in extension. The scans below rely on this shape.
        Dim belgeAdi As String = MyDocumentsPath & "\" & esasNo & "\ek_süre " & " " & Tarihle(Now.ToString, False) & ".udf"
        Dim belgeAdiDocx As String = MyDocumentsPath & "\" & esasNo & "\ek_süre " & " " & Tarihle(Now.ToString, False) & ".docx"
        Dim belgeAdiTif As String = MyDocumentsPath & "\" & esasNo & "\ek_süre " & " " & Tarihle(Now.ToString, False) & ".tif"
        ' The bracket placeholders in this markup are filled below. Only the UDF and TIF outputs
        ' use this text; the docx path uses sure_content instead.
        Dim icerik = "<paragraph Alignment=""1""><structure>T.C.<bold=""true""></structure></paragraph>
<paragraph Alignment=""1""><structure>[savcılık]<bold=""true""></structure></paragraph>
<paragraph Alignment=""1""><structure>UZLAŞTIRMA BÜROSUNA<bold=""true""></structure></paragraph>


<paragraph Alignment=""3"" FirstLineIndent=""35.0"">Konu: [uzlaştırmano] sayılı dosya</paragraph>

<paragraph Alignment=""3"" FirstLineIndent=""35.0"">Tarafıma [görevtarihi] tarihinde havale edilen, dosya suretini teslim alarak uzlaştırma sürecini başlatmış olduğum <structure>[uzlaştırmano]<bold=""true""></structure> sayılı uzlaştırma dosyası kapsamında, Uzlaştırma sürecinin tamamlanabilmesi için, tarafıma ek süre verilmesini talep ediyorum.</paragraph>

<paragraph Alignment=""3"" FirstLineIndent=""35.0"">Gereği arz olunur. [tarih]</paragraph>




<paragraph Alignment=""1"" FirstLineIndent=""170.0"">[uzlaştırmacı]</paragraph>
<paragraph Alignment=""1"" FirstLineIndent=""170.0"">[sicil]</paragraph>
<paragraph Alignment=""1"" FirstLineIndent=""170.0"">Uzlaştırmacı</paragraph>"
        ' The Binary comparison means each placeholder must match its spelling here exactly.
        icerik = ReplaceStr(icerik, "[savcılık]", UpperText(row("birimAdi").Value.ToString, False), 1, -1, CompareMethod.Binary)
        icerik = ReplaceStr(icerik, "[uzlaştırmano]", row("esasNo").Value.ToString, 1, -1, CompareMethod.Binary)
        icerik = ReplaceStr(icerik, "[görevtarihi]", Tarihle(row("gorevlendirmeTarihi").Value.ToString, False), 1, -1, CompareMethod.Binary)
        icerik = ReplaceStr(icerik, "[tarih]", Tarihle(txtEkSüreTarihi.Text, False), 1, -1, CompareMethod.Binary)
        icerik = ReplaceStr(icerik, "[uzlaştırmacı]", UpperText(Isim, False), 1, -1, CompareMethod.Binary)
        icerik = ReplaceStr(icerik, "[sicil]", Sicil, 1, -1, CompareMethod.Binary)

        ' These are untyped Object variables. Yol receives the date part cut from an earlier file
        ' name, and lOpenWith receives "", "WORD" or "LIBRE".
        Dim lFileName, lFileExt, Yol
        Dim lOpenWith

        If lMethod = 0 Then
            lFileName = "ek_süre *"
            lFileExt = ".udf"
            ' Only the first earlier .udf matters, because both branches leave the loop. Yol
            ' strips "ek_süre" and the extension and trims, so "ek_süre  ABC.udf" gives "ABC". If
            ' nothing remains, the generic message is shown. Answering anything but Yes ends the
            ' method before any file is written.
            Dim files As String() = Directory.GetFiles(MyDocumentsPath & "\" & esasNo, lFileName & lFileExt, SearchOption.TopDirectoryOnly)
            For Each i As String In files
                i = Path.GetFileName(i)
                Yol = ReplaceStr(ReplaceStr(i, "ek_süre", "", 1, -1, CompareMethod.Text), lFileExt, "", 1, -1, CompareMethod.Text).Trim
                If Yol <> "" Then
                    If MsgBox("Bu belge " & Yol & " tarihinde düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Elreto Uzlaştırmacı Uygulaması") <> vbYes Then GoTo EndSub
                    Exit For
                Else
                    If MsgBox("Bu belge daha önce düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Elreto Uzlaştırmacı Uygulaması") <> vbYes Then GoTo EndSub
                    Exit For
                End If
            Next
        ElseIf lMethod = 1 Then
            lOpenWith = ""
            ' The And operator is not short-circuit, so both installation checks run. A stored
            ' preference is consulted only when both editors exist.
            If IsWordInstalled() And IsLibreInstalled() Then
                'Hangisiyle açılacağına karar vermeli
                lOpenWith = ""
                Using cmd As New SQLiteCommand With {
                    .Connection = Connection,
                    .CommandType = CommandType.Text,
                    .CommandText = "SELECT ifnull((select defaultdoc from tc where tcme=@tcme),'') AS defaultdoc FROM tc LIMIT 1"
                }
                    cmd.Parameters.AddWithValue("@tcme", txtTC.Text)
                    lOpenWith = cmd.ExecuteScalar
                End Using
                If lOpenWith = "" Then
                    Dim lYN = MsgBoxResult.Cancel
                    ' The custom captions map onto Yes/No/Cancel. Yes picks WORD, No picks LIBRE,
                    ' and Cancel abandons the document.
                    lYN = MessageBoxEx("WORD|LIBRE|Vazgeç", "Sisteminizde hem Microsoft Office Word hem de LibreOffice Writer uygulamaları mevcut. Bu belgeyi her ikisi ile de açabilirsiniz.

Hangi uygulamayı kullanmak istersiniz?", "Elreto Uzlaştırmacı Uygulaması", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                    If lYN = MsgBoxResult.Yes Then
                        lOpenWith = "WORD"
                    ElseIf lYN = MsgBoxResult.No Then
                        lOpenWith = "LIBRE"
                    Else
                        GoTo EndSub
                    End If
                    'Bundan sonra hep bu şekilde açılsın mı?
                    lYN = MsgBoxResult.Cancel
                    ' The choice is saved only on Yes. The UPDATE changes an existing row for this
                    ' tcme and adds none when no row exists.
                    lYN = MsgBox("Bundan sonra, bu tip belgeleri açmak için " & lOpenWith & " uygulamasını varsayılan olarak kullanmak ister misiniz?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Elreto Uzlaştırmacı Uygulaması")
                    If lYN = MsgBoxResult.Yes Then
                        Using cmd As New SQLiteCommand With {
                            .Connection = Connection,
                            .CommandType = CommandType.Text,
                            .CommandText = "update tc set defaultdoc=@defaultdoc where tcme=@tcme"
                        }
                            cmd.Parameters.AddWithValue("@defaultdoc", lOpenWith)
                            cmd.Parameters.AddWithValue("@tcme", txtTC.Text)
                            cmd.ExecuteNonQuery()
                        End Using
                    End If
                End If
            ElseIf IsWordInstalled() Then
                lOpenWith = "WORD"
            ElseIf IsLibreInstalled() Then
                lOpenWith = "LIBRE"
            Else
                ' With no editor, the method ends before the template is written.
                MsgBox("Sisteminizde bu belge tipini açmak için kullanılabilecek (Microsoft Office Word, LibreOffice Writer, OpenOffice vb.) uygulamalar bulunamadı.", MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması")
                GoTo EndSub
            End If
            lFileName = "ek_süre *"
            lFileExt = ".docx"
            ' This is the same confirm-on-existing check as the UDF branch, applied to .docx
            ' files.
            Dim files As String() = Directory.GetFiles(MyDocumentsPath & "\" & esasNo, lFileName & lFileExt, SearchOption.TopDirectoryOnly)
            For Each i As String In files
                i = Path.GetFileName(i)
                Yol = ReplaceStr(ReplaceStr(i, "ek_süre", "", 1, -1, CompareMethod.Text), lFileExt, "", 1, -1, CompareMethod.Text).Trim
                If Yol <> "" Then
                    If MsgBox("Bu belge " & Yol & " tarihinde düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Elreto Uzlaştırmacı Uygulaması") <> vbYes Then GoTo EndSub
                    Exit For
                Else
                    If MsgBox("Bu belge daha önce düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Elreto Uzlaştırmacı Uygulaması") <> vbYes Then GoTo EndSub
                    Exit For
                End If
            Next
        ElseIf lMethod = 2 Then
            lFileName = "ek_süre *"
            lFileExt = ".tif"
            ' This is the same confirm-on-existing check, applied to .tif files.
            Dim files As String() = Directory.GetFiles(MyDocumentsPath & "\" & esasNo, lFileName & lFileExt, SearchOption.TopDirectoryOnly)
            For Each i As String In files
                i = Path.GetFileName(i)
                Yol = ReplaceStr(ReplaceStr(i, "ek_süre", "", 1, -1, CompareMethod.Text), lFileExt, "", 1, -1, CompareMethod.Text).Trim
                If Yol <> "" Then
                    If MsgBox("Bu belge " & Yol & " tarihinde düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Elreto Uzlaştırmacı Uygulaması") <> vbYes Then GoTo EndSub
                    Exit For
                Else
                    If MsgBox("Bu belge daha önce düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Elreto Uzlaştırmacı Uygulaması") <> vbYes Then GoTo EndSub
                    Exit For
                End If
            Next
        Else
            GoTo EndSub
        End If

        If lMethod = 0 Then
            'Kaydet
            CreateUDF(belgeAdi, icerik, esasNo)
        ElseIf lMethod = 1 Then
            ' This is captured before the template is written, so a failure below deletes only a
            ' file this call created.
            Dim isNew As Boolean = Not File.Exists(belgeAdiDocx)
            'Gösterilecek
            Dim returnData As Byte() = ResourceSet.GetObject("sure")
            If returnData Is Nothing Then GoTo EndSub
            File.WriteAllBytes(belgeAdiDocx, returnData)
            ' sure_content is the document.xml text with Ø-delimited placeholders. Free-text
            ' values are XML-escaped so characters such as & or < keep the XML valid. The date
            ' values go in unescaped.
            Dim documentxml As String = sure_content
            documentxml = ReplaceStr(documentxml, "ØsavcılıkØ", System.Security.SecurityElement.Escape(UpperText(row("birimAdi").Value.ToString, False)), 1, -1, CompareMethod.Text)
            documentxml = ReplaceStr(documentxml, "ØuzlaştırmanoØ", System.Security.SecurityElement.Escape(row("esasNo").Value.ToString), 1, -1, CompareMethod.Text)
            documentxml = ReplaceStr(documentxml, "ØgörevtarihiØ", Tarihle(row("gorevlendirmeTarihi").Value.ToString, False), 1, -1, CompareMethod.Text)
            documentxml = ReplaceStr(documentxml, "ØtarihØ", Tarihle(txtEkSüreTarihi.Text, False), 1, -1, CompareMethod.Text)
            documentxml = ReplaceStr(documentxml, "ØuzlaştırmacıØ", System.Security.SecurityElement.Escape(UpperText(Isim, False)), 1, -1, CompareMethod.Text)
            documentxml = ReplaceStr(documentxml, "ØsicilØ", System.Security.SecurityElement.Escape(Sicil), 1, -1, CompareMethod.Text)

            ' Errors from earlier steps are discarded, so only failures from the archive rewrite
            ' decide whether the document opens.
            Err.Clear()
            If documentxml <> "" Then
                ' The entry is matched by its bare Name, case-insensitively, so
                ' "word/document.xml" matches as "document.xml".
                Using zip As ZipArchive = ZipFile.Open(belgeAdiDocx, ZipArchiveMode.Update)
                    For Each entry As ZipArchiveEntry In zip.Entries
                        If UpperText(entry.Name, False) = "DOCUMENT.XML" Then
                            If entry IsNot Nothing Then
                                ' The first writer only truncates the entry to zero length, so
                                ' shorter new content leaves no tail of the old XML. The second
                                ' open then writes the filled text, using the StreamWriter default
                                ' UTF-8 encoding.
                                Using stream As New StreamWriter(entry.Open)
                                    stream.BaseStream.SetLength(0)
                                    stream.Flush()
                                End Using
                                Using writer As StreamWriter = New StreamWriter(entry.Open())
                                    writer.BaseStream.Seek(0, SeekOrigin.Begin)
                                    writer.Write(documentxml)
                                    writer.Flush()
                                End Using
                            End If
                        End If
                    Next
                End Using
            End If

            ' Word wins when it is installed and lOpenWith is "" or "WORD". Otherwise LibreOffice
            ' is tried under the same rule. The executable path passes through To83 before launch.
            If Err.Number = 0 Then
                If IsWordInstalled() And (lOpenWith = "" Or lOpenWith = "WORD") Then
                    'Word ile aç
                    Dim startInfo As New ProcessStartInfo With {
                        .WorkingDirectory = AppPath,
                        .UseShellExecute = True,
                        .FileName = To83(WordExe),
                        .Arguments = " /n """ & belgeAdiDocx & """"
                    }
                    System.Diagnostics.Process.Start(startInfo)
                    GoTo EndSub
                ElseIf IsLibreInstalled() And (lOpenWith = "" Or lOpenWith = "LIBRE") Then
                    'Libre ile aç
                    Dim startInfo As New ProcessStartInfo With {
                        .WorkingDirectory = AppPath,
                        .UseShellExecute = True,
                        .FileName = To83(LibreExe),
                        .Arguments = " -o """ & belgeAdiDocx & """"
                    }
                    System.Diagnostics.Process.Start(startInfo)
                    GoTo EndSub
                End If
            Else
                ' On failure, the docx is removed only if this call created it.
                If isNew = True Then My.Computer.FileSystem.DeleteFile(belgeAdiDocx)
                MsgBox("Belge hazırlanırken bir hata oluştu.", MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması")
                GoTo EndSub
            End If
        ElseIf lMethod = 2 Then
            'Gösterilecek
            CreateTIF(belgeAdiTif, icerik, esasNo)
        End If
' Every path, including aborted ones, reaches this label to restore the cursor.
EndSub:
        Cursor = oldCursor
    End Sub

#End Region

End Class
