' Builds an invitation letter for a reconciliation meeting for one party of one case file, taking
' the case from one grid row and the party from another. The mediator's own details (Isim, Sicil,
' Adresim, Telefonum) are filled in alongside. Output goes to a per-case folder under
' MyDocumentsPath as UDF, DOCX or TIF, depending on lMethod. If a letter for the same party
' already exists, the user is asked before it is regenerated. For DOCX, an editor is chosen from a
' stored preference, a prompt or whatever is installed, the template's document XML is rewritten
' inside the zip, and the file is opened. Every early exit jumps to the Bitis label, which
' restores the cursor.
Imports System.IO
Imports System.IO.Compression

Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' lRowDosya and lRowTaraf are 1-based row numbers into DosyaList and TarafList. lMethod 0
    ''' writes UDF, 1 writes DOCX and opens it, and 2 writes TIF. Any other value leaves without
    ''' creating a file.
    ''' </summary>
    Private Sub InitDavet(lRowDosya As Long, lRowTaraf As Long, Optional lMethod As Integer = 1)
        ' A failing statement is skipped and execution continues, so a bad row or missing column
        ' yields empty values rather than an exception. The DOCX path reads Err.Number to decide
        ' between opening the file and cleaning up.
        On Error Resume Next
        ' Saved so the Bitis label can put back whatever cursor was showing before the wait
        ' cursor.
        Dim xCursor = Me.Cursor
        Cursor = Cursors.WaitCursor
        Dim defaultdoc As Object
        ' Rows are indexed from zero, so lRowDosya = 1 reads the first grid row.
        Dim varef As DataGridViewCellCollection = DosyaList.ListObject.Rows(lRowDosya - 1).Cells
        Dim vtaraf As DataGridViewCellCollection = TarafList.ListObject.Rows(lRowTaraf - 1).Cells
        ' The case number becomes a folder name, so slashes are turned into dashes, for example
        ' "12/345" becomes "12-345".
        Dim varef_esasno = ReplaceStr(varef.Item("esasNo").Value, "/", "-", 1, -1, CompareMethod.Text)
        ' Appending "" turns a Nothing cell value into an empty string before it goes through
        ' FixPath and into file names.
        Dim vtaraf_ad As String = FixPath(vtaraf.Item("kisiKurumAdi").Value & "")
        ' CreateDirectory does nothing when the folder exists, so these calls only guarantee the
        ' case folder is there.
        My.Computer.FileSystem.CreateDirectory(MyDocumentsPath)
        My.Computer.FileSystem.CreateDirectory(MyDocumentsPath & "\" & varef_esasno)
        ' All three names share the stem "davet <party> <stamp>" and differ only in extension. The
        ' duplicate search below matches on that stem and strips it off.
        Dim fnames As String = MyDocumentsPath & "\" & varef_esasno & "\" & "davet" & " " & vtaraf_ad & " " & Tarihle(Now.ToString, False) & ".udf"
        Dim fnamew As String = MyDocumentsPath & "\" & varef_esasno & "\" & "davet" & " " & vtaraf_ad & " " & Tarihle(Now.ToString, False) & ".docx"
        Dim fnamet As String = MyDocumentsPath & "\" & varef_esasno & "\" & "davet" & " " & vtaraf_ad & " " & Tarihle(Now.ToString, False) & ".tif"
        Dim vsorusturmaNo_text
        Dim vsorusturmaNo_text_label
        Dim text As String
        ' A case with neither a court nor a court number is labelled by its investigation number.
        ' Otherwise court and number are joined, for example court "X" and number "5" give "X 5"
        ' with the court label.
        If varef.Item("mahkemeNo").Value = "" And varef.Item("mahkeme").Value = "" Then
            vsorusturmaNo_text = varef.Item("sorusturmaNo").Value.ToString
            vsorusturmaNo_text_label = "Soruşturma No"
        Else
            vsorusturmaNo_text = varef.Item("mahkeme").Value.ToString & " " & varef.Item("mahkemeNo").Value.ToString
            vsorusturmaNo_text_label = "Mahkeme Esas No"
        End If
        ' This template uses paragraph/structure markup with bracketed placeholders and feeds only
        ' the UDF and TIF outputs. DOCX uses davet_content instead.
        text = "<paragraph Alignment=""1""><structure>UZLAŞMA GÖRÜŞMESİNE DAVET MEKTUBU<bold=""true""></structure></paragraph>


<paragraph Alignment=""0"" FirstLineIndent=""35.0"">Sayın <structure>[taraf]<bold=""true""></structure></paragraph>

<paragraph Alignment=""3"" FirstLineIndent=""35.0"">[savcılık] Uzlaştırma Bürosu tarafından görevlendirilmiş olduğum, <structure>[soruşturmano]<bold=""true""></structure> [soruşturmamahkeme] ve <structure>[uzlaştırmano]<bold=""true""></structure> Uzlaştırma No sayılı uzlaştırma dosyası kapsamında, [sıfat] konumunda taraf olarak bulunmaktasınız.</paragraph>

<paragraph Alignment=""3"" FirstLineIndent=""35.0"">Bu mektubu uzlaşma görüşmelerini başlatmak için yazmaktayım. Bu nedenle mektubun elinize geçmesinden itibaren en geç 3 gün içinde görüşme tarihini ve yerini belirlemek amacıyla tarafımla irtibata geçmeniz gerekmektedir.</paragraph>

<paragraph Alignment=""3"" FirstLineIndent=""35.0"">Bu sürede benimle irtibata geçmediğiniz veya belirlediğimiz günde haklı bir mazeretiniz olmamasına rağmen uzlaşma görüşmesine gelmediğiniz takdirde uzlaşmayı kabul etmemiş sayılacağınızı hatırlatırım. Bu durumda Cumhuriyet Savcısı tarafından soruşturma işlemlerine kaldığı yerden devam edilecektir.</paragraph>

<paragraph Alignment=""3"" FirstLineIndent=""35.0"">Bilgilerinize sunarım.</paragraph>




<paragraph Alignment=""1"" FirstLineIndent=""170.0"">[uzlaştırmacı]</paragraph>
<paragraph Alignment=""1"" FirstLineIndent=""170.0"">[sicil]</paragraph>
<paragraph Alignment=""1"" FirstLineIndent=""170.0"">Uzlaştırmacı</paragraph>



<paragraph Alignment=""0""><structure>Uzlaştırmacı İrtibat Bilgisi:<bold=""true""></structure></paragraph>
<paragraph Alignment=""0"">[adresim]</paragraph>
<paragraph Alignment=""0"">[telefonum]</paragraph>"


        Dim pa_Form As String() = {}
        Dim pa_Rapor As String() = {}
        ' Binary comparison makes each placeholder match exactly as written in the template.
        ' UpperText is applied to names, unit and address before they are inserted.
        text = ReplaceStr(text, "[savcılık]", UpperText(varef.Item("birimAdi").Value.ToString, False), 1, -1, CompareMethod.Binary)
        text = ReplaceStr(text, "[uzlaştırmano]", varef.Item("esasNo").Value.ToString, 1, -1, CompareMethod.Binary)
        text = ReplaceStr(text, "[soruşturmano]", vsorusturmaNo_text, 1, -1, CompareMethod.Binary)
        text = ReplaceStr(text, "[soruşturmamahkeme]", vsorusturmaNo_text_label, 1, -1, CompareMethod.Binary)
        text = ReplaceStr(text, "[sıfat]", UpperText(vtaraf.Item("tarafSifati").Value.ToString, False), 1, -1, CompareMethod.Binary)
        text = ReplaceStr(text, "[taraf]", UpperText(vtaraf.Item("kisikurumAdi").Value.ToString, False), 1, -1, CompareMethod.Binary)
        text = ReplaceStr(text, "[tarih]", Tarihle(Now.ToString, False), 1, -1, CompareMethod.Binary)
        text = ReplaceStr(text, "[uzlaştırmacı]", UpperText(Isim, False), 1, -1, CompareMethod.Binary)
        text = ReplaceStr(text, "[sicil]", Sicil, 1, -1, CompareMethod.Binary)
        text = ReplaceStr(text, "[adresim]", UpperText(Adresim, False), 1, -1, CompareMethod.Binary)
        text = ReplaceStr(text, "[telefonum]", Telefonum, 1, -1, CompareMethod.Binary)
        Dim s_mask, l_mask As String
        ' With party "ALİ" and method 0, the search pattern is "davet ALİ *.udf" in the case
        ' folder only.
        s_mask = "davet " & vtaraf_ad & "*"
        If lMethod = 0 Then
            l_mask = ".udf"
            ' The prefix and extension are removed from each match, leaving the date stamp Tarihle
            ' wrote. A remainder that is neither empty nor a date belongs to another party whose
            ' name only starts the same. For example, "ALİ VELİ" leaves "VELİ …" and that file is
            ' skipped.
            For Each filePath In Directory.GetFiles(MyDocumentsPath & "\" & varef_esasno, s_mask & l_mask, SearchOption.TopDirectoryOnly)
                Dim f = Path.GetFileName(filePath)
                Dim d = ReplaceStr(ReplaceStr(f, "davet " & vtaraf_ad, "", 1, -1, CompareMethod.Text), l_mask, "", 1, -1, CompareMethod.Text).Trim
                If d <> "" AndAlso Not IsDate(d) Then Continue For
                If d <> "" Then
                    ' Yes stops the loop so the user is asked once; any other answer abandons the
                    ' letter.
                    If MsgBox("Bu belge " & d & " tarihinde düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", vbQuestion + vbYesNo, "Elreto Uzlaştırmacı Uygulaması") <> vbYes Then
                        GoTo Bitis
                    Else
                        Exit For
                    End If
                Else
                    ' An empty remainder means a file named exactly prefix plus extension, so no
                    ' date can be shown.
                    If MsgBox("Bu belge daha önce düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", vbQuestion + vbYesNo, "Elreto Uzlaştırmacı Uygulaması") <> vbYes Then
                        GoTo Bitis
                    Else
                        Exit For
                    End If
                End If
            Next
        ElseIf lMethod = 1 Then
            ' defaultdoc records the chosen editor; it decides which program opens the DOCX at the
            ' end.
            defaultdoc = ""
            ' The stored preference is consulted, and the user asked, only when both Word and
            ' LibreOffice are detected.
            If IsWordInstalled() And IsLibreInstalled() Then
                defaultdoc = ""
                Dim SQL = New SQLite.SQLiteCommand
                SQL.Connection = Connection
                SQL.CommandType = CommandType.Text
                ' The outer SELECT over tc LIMIT 1 yields a single row, and ifnull turns a missing
                ' or null preference for this ID into an empty string.
                SQL.CommandText = "SELECT ifnull((select defaultdoc from tc where tcme=@tcme),'') AS defaultdoc FROM tc LIMIT 1"
                SQL.Parameters.AddWithValue("@tcme", txtTC.Text)
                Using Command As SQLite.SQLiteCommand = SQL
                    defaultdoc = Command.ExecuteScalar()
                End Using
                ' An empty preference means nothing was remembered for this ID, so the user
                ' chooses now.
                If defaultdoc = "" Then
                    Dim result = MsgBoxResult.Cancel
                    ' The custom labels map to Yes/No/Cancel: Yes means WORD, No means LIBRE, and
                    ' anything else abandons the letter.
                    result = MessageBoxEx("WORD|LIBRE|Vazgeç", "Sisteminizde hem Microsoft Office Word hem de LibreOffice Writer uygulamaları mevcut. Bu belgeyi her ikisi ile de açabilirsiniz." & vbNewLine & vbNewLine & "Hangi uygulamayı kullanmak istersiniz?", "Elreto Uzlaştırmacı Uygulaması", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                    If result = vbYes Then
                        defaultdoc = "WORD"
                    ElseIf result = vbNo Then
                        defaultdoc = "LIBRE"
                    Else
                        GoTo Bitis
                    End If
                    result = MsgBoxResult.Cancel
                    result = MsgBox("Bundan sonra, bu tip belgeleri açmak için " & defaultdoc & " uygulamasını varsayılan olarak kullanmak ister misiniz?", vbQuestion + vbYesNo, "Elreto Uzlaştırmacı Uygulaması")
                    If result = vbYes Then
                        SQL = New SQLite.SQLiteCommand
                        SQL.Connection = Connection
                        SQL.CommandType = CommandType.Text
                        ' The preference is stored only on an existing tc row for this ID; with no
                        ' such row nothing is saved and the question returns next time.
                        SQL.CommandText = "update tc set defaultdoc=@defaultdoc where tcme=@tcme"
                        SQL.Parameters.AddWithValue("@defaultdoc", defaultdoc)
                        SQL.Parameters.AddWithValue("@tcme", txtTC.Text)
                        Using Command As SQLite.SQLiteCommand = SQL
                            Command.ExecuteNonQuery()
                        End Using
                    End If
                End If
            ElseIf IsWordInstalled() Then
                defaultdoc = "WORD"
            ElseIf IsLibreInstalled() Then
                defaultdoc = "LIBRE"
            Else
                ' No editor is found, so no DOCX is written.
                MsgBox("Sisteminizde bu belge tipini açmak için kullanılabilecek (Microsoft Office Word, LibreOffice Writer, OpenOffice vb.) uygulamalar bulunamadı.", vbInformation, "Elreto Uzlaştırmacı Uygulaması")
                GoTo Bitis
            End If
            l_mask = ".docx"
            For Each filePath In Directory.GetFiles(MyDocumentsPath & "\" & varef_esasno, s_mask & l_mask, SearchOption.TopDirectoryOnly)
                Dim f = Path.GetFileName(filePath)
                Dim d = ReplaceStr(ReplaceStr(f, "davet " & vtaraf_ad, "", 1, -1, CompareMethod.Text), l_mask, "", 1, -1, CompareMethod.Text).Trim
                If d <> "" AndAlso Not IsDate(d) Then Continue For
                If d <> "" Then
                    If MsgBox("Bu belge " & d & " tarihinde düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", vbQuestion + vbYesNo, "Elreto Uzlaştırmacı Uygulaması") <> vbYes Then
                        GoTo Bitis
                    Else
                        Exit For
                    End If
                Else
                    If MsgBox("Bu belge daha önce düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", vbQuestion + vbYesNo, "Elreto Uzlaştırmacı Uygulaması") <> vbYes Then
                        GoTo Bitis
                    Else
                        Exit For
                    End If
                End If
            Next
        ElseIf lMethod = 2 Then
            l_mask = ".tif"
            For Each filePath In Directory.GetFiles(MyDocumentsPath & "\" & varef_esasno, s_mask & l_mask, SearchOption.TopDirectoryOnly)
                Dim f = Path.GetFileName(filePath)
                Dim d = ReplaceStr(ReplaceStr(f, "davet " & vtaraf_ad, "", 1, -1, CompareMethod.Text), l_mask, "", 1, -1, CompareMethod.Text).Trim
                If d <> "" AndAlso Not IsDate(d) Then Continue For
                If d <> "" Then
                    If MsgBox("Bu belge " & d & " tarihinde düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", vbQuestion + vbYesNo, "Elreto Uzlaştırmacı Uygulaması") <> vbYes Then
                        GoTo Bitis
                    Else
                        Exit For
                    End If
                Else
                    If MsgBox("Bu belge daha önce düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", vbQuestion + vbYesNo, "Elreto Uzlaştırmacı Uygulaması") <> vbYes Then
                        GoTo Bitis
                    Else
                        Exit For
                    End If
                End If
            Next
        Else
            GoTo Bitis
        End If
        ' UDF and TIF are fully handled by their own builders, which receive the filled
        ' bracket-template text; the zip steps below are DOCX only.
        If lMethod = 0 Then
            CreateUDF(fnames, text, varef_esasno)
            GoTo Bitis
        End If
        If lMethod = 2 Then
            CreateTIF(fnamet, text, varef_esasno)
            GoTo Bitis
        End If
        ' Remembered so a failed write deletes the file only if this call created it.
        Dim docxIsNew = Not File.Exists(fnamew)
        ' The DOCX skeleton comes from the "davet" resource; without it the method ends before
        ' writing anything.
        Dim resourceData As Byte() = ResourceSet.GetObject("davet")
        If resourceData Is Nothing Then
            GoTo Bitis
        End If
        ' Any existing file with this name is overwritten with the untouched template before its
        ' XML is replaced.
        File.WriteAllBytes(fnamew, resourceData)
        ' davet_content holds document XML with Ø-delimited placeholders, matched
        ' case-insensitively. Party name and address pass through SecurityElement.Escape so that,
        ' for example, "A & B" becomes "A &amp; B" and keeps the XML well formed.
        Dim xDocx = davet_content
        xDocx = ReplaceStr(xDocx, "ØsavcılıkØ", UpperText(varef.Item("birimAdi").Value.ToString, False), 1, -1, CompareMethod.Text)
        xDocx = ReplaceStr(xDocx, "ØuzlaştırmanoØ", varef.Item("esasNo").Value.ToString, 1, -1, CompareMethod.Text)
        xDocx = ReplaceStr(xDocx, "ØsoruşturmanoØ", vsorusturmaNo_text, 1, -1, CompareMethod.Text)
        xDocx = ReplaceStr(xDocx, "ØsoruşturmamahkemeØ", vsorusturmaNo_text_label, 1, -1, CompareMethod.Text)
        xDocx = ReplaceStr(xDocx, "ØsıfatØ", UpperText(vtaraf.Item("tarafSifati").Value.ToString, False), 1, -1, CompareMethod.Text)
        xDocx = ReplaceStr(xDocx, "ØtarafØ", System.Security.SecurityElement.Escape(UpperText(vtaraf.Item("kisiKurumAdi").Value.ToString, False)), 1, -1, CompareMethod.Text)
        xDocx = ReplaceStr(xDocx, "ØtarihØ", Tarihle(Now.ToString, False), 1, -1, CompareMethod.Text)
        xDocx = ReplaceStr(xDocx, "ØuzlaştırmacıØ", UpperText(Isim, False), 1, -1, CompareMethod.Text)
        xDocx = ReplaceStr(xDocx, "ØsicilØ", Sicil, 1, -1, CompareMethod.Text)
        xDocx = ReplaceStr(xDocx, "ØadresimØ", System.Security.SecurityElement.Escape(UpperText(Adresim, False)), 1, -1, CompareMethod.Text)
        xDocx = ReplaceStr(xDocx, "ØtelefonumØ", Telefonum, 1, -1, CompareMethod.Text)
        ' Clearing here means Err.Number below reflects only errors raised while rewriting the
        ' archive.
        Err.Clear()
        If xDocx <> "" Then
            ' Update mode lets an existing entry be rewritten in place inside the zip.
            Using archive As ZipArchive = ZipFile.Open(fnamew, ZipArchiveMode.Update)
                For Each entry As ZipArchiveEntry In archive.Entries
                    ' Entry.Name has no folder path and is compared upper-cased, so the match is
                    ' "document.xml" in any folder and any letter case.
                    If UpperText(entry.Name, False) = "DOCUMENT.XML" Then
                        If entry IsNot Nothing Then
                            ' The first open truncates the entry to zero length and the second
                            ' writes the new XML. Writing without truncating would leave old
                            ' trailing bytes whenever the new XML is shorter.
                            Using writer As StreamWriter = New StreamWriter(entry.Open())
                                writer.BaseStream.SetLength(0)
                                writer.Flush()
                            End Using
                            Using writer As StreamWriter = New StreamWriter(entry.Open())
                                writer.BaseStream.Seek(0, SeekOrigin.Begin)
                                writer.Write(xDocx)
                                writer.Flush()
                            End Using
                        End If
                    End If
                Next
            End Using
        End If
        ' Zero means the archive rewrite raised no error, so the document is opened; otherwise it
        ' is cleaned up and reported.
        If Err.Number = 0 Then
            ' Word is tried first and LibreOffice second, each only if installed and matching
            ' defaultdoc. The document path is quoted after the editor's switch (/n for Word, -o
            ' for LibreOffice), and To83 is applied to the executable path.
            If IsWordInstalled() And (defaultdoc = "" Or defaultdoc = "WORD") Then
                Dim procWord As ProcessStartInfo = New ProcessStartInfo
                procWord.WorkingDirectory = AppPath
                procWord.UseShellExecute = True
                procWord.FileName = To83(WordExe)
                procWord.Arguments = " /n" & " " + ControlChars.Quote + fnamew + ControlChars.Quote
                System.Diagnostics.Process.Start(procWord)
            ElseIf IsLibreInstalled() And (defaultdoc = "" Or defaultdoc = "LIBRE") Then
                Dim procLibre As ProcessStartInfo = New ProcessStartInfo
                procLibre.WorkingDirectory = AppPath
                procLibre.UseShellExecute = True
                procLibre.FileName = To83(LibreExe)
                procLibre.Arguments = " -o" & " " + ControlChars.Quote + fnamew + ControlChars.Quote
                System.Diagnostics.Process.Start(procLibre)
            End If
        Else
            ' Only a file this call created is removed; a file that existed before stays with the
            ' template contents it was given.
            If docxIsNew = True Then
                My.Computer.FileSystem.DeleteFile(fnamew)
            End If
            MsgBox("Belge hazırlanırken bir hata oluştu.", vbInformation, "Elreto Uzlaştırmacı Uygulaması")
        End If
' The single exit point: every GoTo Bitis and the normal path end here so the cursor is always
' restored.
Bitis:
        Cursor = xCursor
    End Sub

End Class
