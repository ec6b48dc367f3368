' Builds a telephone-call record for one party of one case and saves it in a per-case folder as a
' UDF, DOCX or TIF file, chosen by lMethod (0, 1 or 2). The case row comes from DosyaList and the
' party row from TarafList. UDF and TIF output use an inline markup template with bracketed
' placeholders. The DOCX path instead copies a template from ResourceSet and rewrites its
' document.xml, which uses Ø-delimited placeholders. Before writing, the code looks for an earlier
' file for the same party and asks whether to go on. For DOCX it also picks an editor, stores that
' choice per txtTC in the SQLite table tc, and opens the file.
Imports System.IO
Imports System.IO.Compression
Imports System.Data.SQLite

Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' lRowDosya and lRowTaraf are 1-based row numbers, so each is reduced by one before indexing
    ''' the grids. lMethod selects the output: 0 gives UDF, 1 gives DOCX, 2 gives TIF, and any other
    ''' value leaves without writing anything.
    ''' </summary>
    Private Sub InitTelefon(ByVal lRowDosya As Long, lRowTaraf As Long, Optional ByVal lMethod As Integer = 1)

        ' From here on, a failing statement is skipped and execution continues, for example a
        ' missing cell value. Err is cleared and then checked only around the DOCX rewrite, so
        ' errors elsewhere never stop the method.
        On Error Resume Next

        ' The original cursor is kept here, and every Exit Sub below first puts it back.
        Dim cc As Cursor = Me.Cursor
        Me.Cursor = Cursors.WaitCursor

        Dim Cell As DataGridViewCellCollection = DosyaList.ListObject.Rows(lRowDosya - 1).Cells
        Dim CellTaraf As DataGridViewCellCollection = TarafList.ListObject.Rows(lRowTaraf - 1).Cells

        ' The case number becomes a folder name, so each "/" in it is replaced with "-".
        Dim esasno As String = ReplaceStr(Cell("esasNo").Value, "/", "-", 1, -1, CompareMethod.Text)

        ' The base folder is created before the case folder inside it. Creating a folder that
        ' already exists is not an error, so repeated calls reuse the same folder.
        My.Computer.FileSystem.CreateDirectory(MyDocumentsPath)

        My.Computer.FileSystem.CreateDirectory(MyDocumentsPath & "\" & esasno)

        ' All three candidate paths share the stem "telefon <party name> <date text>" and differ
        ' only in extension. Only the one matching lMethod is used.
        Dim strFileUdf As String = MyDocumentsPath & "\" & esasno & "\telefon " & FixPath(CellTaraf("kisiKurumAdi").Value & "") & " " & Tarihle(Now.ToString, False) & ".udf"
        Dim strFileDocx As String = MyDocumentsPath & "\" & esasno & "\telefon " & FixPath(CellTaraf("kisiKurumAdi").Value & "") & " " & Tarihle(Now.ToString, False) & ".docx"
        Dim strFileTif As String = MyDocumentsPath & "\" & esasno & "\telefon " & FixPath(CellTaraf("kisiKurumAdi").Value & "") & " " & Tarihle(Now.ToString, False) & ".tif"

        Dim sorusturmano As String
        Dim mahkemeykParam As String
        ' If the case row has neither a court name nor a court number, the investigation number is
        ' used with its matching label. Otherwise the court name and number are joined with a
        ' space and labelled as a court file number.
        If Cell("mahkemeNo").Value = "" And Cell("mahkeme").Value = "" Then
            sorusturmano = Cell("sorusturmaNo").Value.ToString
            mahkemeykParam = "Soruşturma No"
        Else
            sorusturmano = Cell("mahkeme").Value.ToString & " " & Cell("mahkemeNo").Value.ToString
            mahkemeykParam = "Mahkeme Esas No"
        End If

        Dim Telefonu As String = ""
        ' A phone number already stored on the party row wins. Otherwise SeçTel asks for one.
        ' "CANCEL" from it becomes an empty number, and the document is still produced without a
        ' phone number.
        If CellTaraf("belgetelefon").Value.ToString.Trim <> "" Then
            Telefonu = CellTaraf("belgetelefon").Value.ToString.Trim
        Else
            Telefonu = SeçTel(lRowTaraf)
            If Telefonu = "CANCEL" Then
                Telefonu = ""
            End If
        End If

        Dim Content As String

        ' This markup template is filled below and passed to CreateUDF or CreateTIF. The DOCX path
        ' does not use it.
        Content = "<paragraph Alignment=""1""><structure>TELEFON GÖRÜŞME TUTANAĞI<bold=""true""></structure></paragraph>


<paragraph Alignment=""3"" FirstLineIndent=""35.0"">[savcılık] Uzlaştırma Bürosu tarafından görevlendirilmiş olduğum, <structure>[soruşturmano]<bold=""true""></structure> [soruşturmamahkeme] ve <structure>[uzlaştırmano]<bold=""true""></structure> Uzlaştırma No sayılı uzlaştırma dosyası kapsamında, Tarafıma ait [telefonum] numaralı telefondan <structure>[sıfat] [taraf]<bold=""true""></structure> ile kullanmış olduğu [telefonu] numaralı telefon .......... tarihinde aranarak görüşme gerçekleştirilmiştir.</paragraph>

<paragraph Alignment=""3"" FirstLineIndent=""35.0"">Yapılan görüşmede; uzlaşmanın mahiyeti ve uzlaşmayı kabul veya reddetmenin hukuki sonuçları anlatılmış olup, işbu dosya kapsamında muhatabı olan karşı tarafın, kendisine yapılan uzlaşma teklifini kabul etmediği, teklif formunu Kabul Etmiyorum ibaresi ile imzaladığı, bu durumda uzlaşmanın gerçekleşmeyeceği bilgisi verilmiş ve görüşme sonlandırılmıştır.</paragraph>

<paragraph Alignment=""3"" FirstLineIndent=""35.0"">İşbu tutanak bahse konu telefon görüşmesini belgelemek amacıyla tarafımdan düzenlenmiştir. [tarih]</paragraph>




<paragraph Alignment=""1"" FirstLineIndent=""170.0"">[uzlaştırmacı]</paragraph>
<paragraph Alignment=""1"" FirstLineIndent=""170.0"">[sicil]</paragraph>
<paragraph Alignment=""1"" FirstLineIndent=""170.0"">Uzlaştırmacı</paragraph>"

        ' Binary comparison makes each bracketed placeholder match only its exact spelling. Each
        ' one is replaced at every occurrence.
        Content = ReplaceStr(Content, "[savcılık]", UpperText(Cell("birimAdi").Value.ToString, True), 1, -1, CompareMethod.Binary)
        Content = ReplaceStr(Content, "[uzlaştırmano]", Cell("esasNo").Value.ToString, 1, -1, CompareMethod.Binary)
        Content = ReplaceStr(Content, "[soruşturmano]", sorusturmano, 1, -1, CompareMethod.Binary)
        Content = ReplaceStr(Content, "[soruşturmamahkeme]", mahkemeykParam, 1, -1, CompareMethod.Binary)
        Content = ReplaceStr(Content, "[sıfat]", UpperText(CellTaraf("tarafSifati").Value.ToString, False), 1, -1, CompareMethod.Binary)
        Content = ReplaceStr(Content, "[taraf]", UpperText(CellTaraf("kisikurumAdi").Value.ToString, False), 1, -1, CompareMethod.Binary)
        Content = ReplaceStr(Content, "[tarih]", Tarihle(Now.ToString, False), 1, -1, CompareMethod.Binary)
        Content = ReplaceStr(Content, "[uzlaştırmacı]", UpperText(Isim, False), 1, -1, CompareMethod.Binary)
        Content = ReplaceStr(Content, "[sicil]", Sicil, 1, -1, CompareMethod.Binary)

        ' Spaces are removed from both phone numbers before they are inserted, so a number entered
        ' in groups prints as one run of digits.
        Content = ReplaceStr(Content, "[telefonum]", ReplaceStr(Telefonum, " ", "", 1, -1, CompareMethod.Text), 1, -1, CompareMethod.Binary)
        Content = ReplaceStr(Content, "[telefonu]", ReplaceStr(Telefonu, " ", "", 1, -1, CompareMethod.Text), 1, -1, CompareMethod.Binary)

        ' In Directory.GetFiles each "?" matches exactly one character. The pattern therefore
        ' finds earlier files for this party whose date part has the shape xx.xx.xxxx, for example
        ' "telefon ALİ 11.22.3333.docx".
        Dim likeStr = "telefon " & FixPath(CellTaraf("kisiKurumAdi").Value & "") & " ??.??.????"

        Dim d As String

        If lMethod = 0 Then


            Dim filter = ".udf"
            Dim filePaths = Directory.GetFiles(
    MyDocumentsPath & "\" & esasno,
    likeStr & filter,
    SearchOption.TopDirectoryOnly)

            ' Only the first match is examined, because of the Exit For at the end of the loop.
            ' The user is asked once at most, however many earlier files exist.
            For Each fileName As String In filePaths
                fileName = Path.GetFileName(fileName)
                ' The date text is recovered by stripping the prefix and the extension. For
                ' "telefon ALİ 11.22.3333.udf" this leaves "11.22.3333". If nothing remains, a
                ' generic "already created" question is asked instead.
                Dim tarihi As String = ReplaceStr(ReplaceStr(fileName, "telefon " & FixPath(CellTaraf("kisiKurumAdi").Value & ""), "", 1, -1, CompareMethod.Text), filter, "", 1, -1, CompareMethod.Text).Trim
                If tarihi <> "" Then
                    If MsgBox("Bu belge " & tarihi & " tarihinde düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Elreto Uzlaştırmacı Uygulaması") <> MsgBoxResult.Yes Then
                        Me.Cursor = cc
                        Exit Sub
                    End If
                Else
                    If MsgBox("Bu belge daha önce düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Elreto Uzlaştırmacı Uygulaması") <> MsgBoxResult.Yes Then
                        Me.Cursor = cc
                        Exit Sub
                    End If
                End If
                Exit For
            Next

        ElseIf lMethod = 1 Then

            d = ""

            ' Both checks run, because And does not short-circuit. The database is consulted only
            ' when both editors are present.
            If IsWordInstalled() And IsLibreInstalled() Then
                d = ""
                Using cmd As New SQLiteCommand
                    cmd.Connection = Connection
                    cmd.CommandType = CommandType.Text
                    ' The outer SELECT over tc with LIMIT 1 makes ifnull return '' when this user
                    ' has no row but the table has other rows. If tc is empty, ExecuteScalar
                    ' returns Nothing. For strings, VB's = treats Nothing as equal to "", so both
                    ' cases lead to the prompt below.
                    cmd.CommandText = "SELECT ifnull((select defaultdoc from tc where tcme=@tcme),'') AS defaultdoc FROM tc LIMIT 1"
                    cmd.Parameters.AddWithValue("@tcme", txtTC.Text)
                    d = cmd.ExecuteScalar
                End Using
                If d = "" Then
                    Dim resp As Object = MsgBoxResult.Cancel
                    ' The three custom captions are mapped onto Yes, No and Cancel. Yes stands for
                    ' WORD and No stands for LIBRE. Any other result cancels the whole operation.
                    resp = MessageBoxEx("WORD|LIBRE|Vazgeç", "Sisteminizde hem Microsoft Office Word hem de LibreOffice Writer uygulamaları mevcut. Bu belgeyi her ikisi ile de açabilirsiniz." & vbCrLf & vbCrLf &
"Hangi uygulamayı kullanmak istersiniz?", "Elreto Uzlaştırmacı Uygulaması", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                    If resp = MsgBoxResult.Yes Then
                        d = "WORD"
                    ElseIf resp = MsgBoxResult.No Then
                        d = "LIBRE"
                    Else
                        Me.Cursor = cc
                        Exit Sub
                    End If
                    resp = MsgBoxResult.Cancel
                    resp = MsgBox("Bundan sonra, bu tip belgeleri açmak için " & d & " uygulamasını varsayılan olarak kullanmak ister misiniz?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Elreto Uzlaştırmacı Uygulaması")
                    If resp = MsgBoxResult.Yes Then
                        Using cmd As New SQLiteCommand
                            cmd.Connection = Connection
                            cmd.CommandType = CommandType.Text
                            ' The choice is saved only as an UPDATE. If tc has no row for this
                            ' txtTC value, nothing is stored and the user will be asked again next
                            ' time.
                            cmd.CommandText = "update tc set defaultdoc=@defaultdoc where tcme=@tcme"
                            cmd.Parameters.AddWithValue("@defaultdoc", d)
                            cmd.Parameters.AddWithValue("@tcme", txtTC.Text)
                            cmd.ExecuteNonQuery()
                        End Using
                    End If
                End If
            Else
                ' With only one editor installed, that editor is used without asking. With neither
                ' installed, the method stops before any file is written.
                If IsWordInstalled() Then
                    d = "WORD"
                ElseIf IsLibreInstalled() Then
                    d = "LIBRE"
                Else
                    MsgBox("Sisteminizde bu belge tipini açmak için kullanılabilecek (Microsoft Office Word, LibreOffice Writer, OpenOffice vb.) uygulamalar bulunamadı.", vbInformation, "Elreto Uzlaştırmacı Uygulaması")
                    Me.Cursor = cc
                    Exit Sub
                End If
            End If

            ' This is the same earlier-file check as in the UDF branch, but for .docx files.
            Dim filter = ".docx"
            Dim filePaths = Directory.GetFiles(
MyDocumentsPath & "\" & esasno,
likeStr & filter,
SearchOption.TopDirectoryOnly)

            For Each fileName As String In filePaths
                fileName = Path.GetFileName(fileName)
                Dim tarihi As String = ReplaceStr(ReplaceStr(fileName, "telefon " & FixPath(CellTaraf("kisiKurumAdi").Value & ""), "", 1, -1, CompareMethod.Text), filter, "", 1, -1, CompareMethod.Text).Trim
                If tarihi <> "" Then
                    If MsgBox("Bu belge " & tarihi & " tarihinde düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Elreto Uzlaştırmacı Uygulaması") <> MsgBoxResult.Yes Then
                        Me.Cursor = cc
                        Exit Sub
                    End If
                Else
                    If MsgBox("Bu belge daha önce düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Elreto Uzlaştırmacı Uygulaması") <> MsgBoxResult.Yes Then
                        Me.Cursor = cc
                        Exit Sub
                    End If
                End If
                Exit For
            Next

        ElseIf lMethod = 2 Then

            ' This is the same earlier-file check, but for .tif files.
            Dim filter = ".tif"
            Dim filePaths = Directory.GetFiles(
    MyDocumentsPath & "\" & esasno,
    likeStr & filter,
    SearchOption.TopDirectoryOnly)

            For Each fileName As String In filePaths
                fileName = Path.GetFileName(fileName)
                Dim tarihi As String = ReplaceStr(ReplaceStr(fileName, "telefon " & FixPath(CellTaraf("kisiKurumAdi").Value & ""), "", 1, -1, CompareMethod.Text), filter, "", 1, -1, CompareMethod.Text).Trim
                If tarihi <> "" Then
                    If MsgBox("Bu belge " & tarihi & " tarihinde düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Elreto Uzlaştırmacı Uygulaması") <> MsgBoxResult.Yes Then
                        Me.Cursor = cc
                        Exit Sub
                    End If
                Else
                    If MsgBox("Bu belge daha önce düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Elreto Uzlaştırmacı Uygulaması") <> MsgBoxResult.Yes Then
                        Me.Cursor = cc
                        Exit Sub
                    End If
                End If

                Exit For
            Next

        Else
            Me.Cursor = cc
            Exit Sub
        End If

        If lMethod = 0 Then

            ' The UDF branch ends here. The file is written by CreateUDF from the filled Content.
            CreateUDF(strFileUdf, Content, esasno)

            Me.Cursor = cc
            Exit Sub

        End If

        If lMethod = 1 Then

            ' isNewFile is True when no file was at this path yet. The cleanup below uses it so that
            ' only a file created by this call is deleted.
            Dim isNewFile As Boolean = Not File.Exists(strFileDocx)

            ' The DOCX template comes from the resource "telefon". If it is missing, the method
            ' leaves before creating any file.
            Dim docBytes As Byte() = ResourceSet.GetObject("telefon")
            If docBytes Is Nothing Then
                Me.Cursor = cc
                Exit Sub
            End If

            File.WriteAllBytes(strFileDocx, docBytes)
            ' telefon_content is the XML that replaces document.xml inside the copied template.
            ' Its placeholders are wrapped in Ø, and they are matched with text comparison.
            Dim docContent As String = telefon_content
            docContent = ReplaceStr(docContent, "ØsavcılıkØ", UpperText(Cell("birimAdi").Value.ToString, True), 1, -1, vbTextCompare)
            docContent = ReplaceStr(docContent, "ØuzlaştırmanoØ", Cell("esasNo").Value.ToString, 1, -1, vbTextCompare)
            docContent = ReplaceStr(docContent, "ØsoruşturmanoØ", sorusturmano, 1, -1, vbTextCompare)
            docContent = ReplaceStr(docContent, "ØsoruşturmamahkemeØ", mahkemeykParam, 1, -1, vbTextCompare)
            docContent = ReplaceStr(docContent, "ØsıfatØ", UpperText(CellTaraf("tarafSifati").Value.ToString, False), 1, -1, vbTextCompare)
            ' Only the party name is passed through SecurityElement.Escape, which turns characters
            ' such as & and < into XML entities so they cannot break the document XML.
            docContent = ReplaceStr(docContent, "ØtarafØ", System.Security.SecurityElement.Escape(UpperText(CellTaraf("kisiKurumAdi").Value.ToString, False)), 1, -1, vbTextCompare)
            docContent = ReplaceStr(docContent, "ØtarihØ", Tarihle(Now.ToString, False), 1, -1, vbTextCompare)
            docContent = ReplaceStr(docContent, "ØuzlaştırmacıØ", UpperText(Isim, False), 1, -1, vbTextCompare)
            docContent = ReplaceStr(docContent, "ØsicilØ", Sicil, 1, -1, vbTextCompare)
            docContent = ReplaceStr(docContent, "ØtelefonumØ", ReplaceStr(Telefonum, " ", "", 1, -1, vbTextCompare), 1, -1, vbTextCompare)
            docContent = ReplaceStr(docContent, "ØtelefonuØ", ReplaceStr(Telefonu, " ", "", 1, -1, vbTextCompare), 1, -1, vbTextCompare)

            ' Clearing here means the check further down only reflects errors raised while the
            ' archive is opened and rewritten.
            Err.Clear()


            If docContent <> "" Then

                ' Update mode lets the entry be rewritten in place inside the .docx, which is a
                ' zip archive.
                Using archive As ZipArchive = ZipFile.Open(strFileDocx, ZipArchiveMode.Update)
                    For Each e As ZipArchiveEntry In archive.Entries
                        ' ZipArchiveEntry.Name is the file name without its folder, so any entry
                        ' named document.xml (in any letter case, after UpperText) is rewritten.
                        If UpperText(e.Name, False) = "DOCUMENT.XML" Then
                            If e IsNot Nothing Then
                                Using writer = New StreamWriter(e.Open)
                                    ' The entry is first truncated to zero length. If this were
                                    ' skipped, new content shorter than the old would leave
                                    ' trailing old bytes and corrupt the XML.
                                    writer.BaseStream.SetLength(0)
                                    writer.Flush()
                                End Using
                                ' The entry is opened a second time to write the filled XML from
                                ' the start.
                                Using writer = New StreamWriter(e.Open)
                                    writer.BaseStream.Seek(0, SeekOrigin.Begin)
                                    writer.Write(docContent)
                                    writer.Flush()
                                End Using
                            End If
                        End If

                    Next

                End Using

            End If

            If Err.Number = 0 Then

                ' When d is empty or "WORD" and Word is present, Word is preferred. It gets " /n"
                ' and the quoted path. LibreOffice gets " -o" and the quoted path. If neither
                ' condition holds, the file is written but not opened.
                If IsWordInstalled() And (d = "" Or d = "WORD") Then

                    Dim startInfo As New System.Diagnostics.ProcessStartInfo With {
                        .WorkingDirectory = AppPath,
                        .UseShellExecute = True,
                        .FileName = To83(WordExe),
                        .Arguments = " /n " & Chr(34) & strFileDocx & Chr(34)
                    }

                    System.Diagnostics.Process.Start(startInfo)

                ElseIf IsLibreInstalled() And (d = "" Or d = "LIBRE") Then

                    Dim startInfo As New System.Diagnostics.ProcessStartInfo With {
                        .WorkingDirectory = AppPath,
                        .UseShellExecute = True,
                        .FileName = To83(LibreExe),
                        .Arguments = " -o " & Chr(34) & strFileDocx & Chr(34)
                    }

                    System.Diagnostics.Process.Start(startInfo)

                End If

            Else

                ' If the rewrite failed, the file is deleted only when this call created it. An
                ' existing document with the same name is left in place.
                If isNewFile = True Then
                    My.Computer.FileSystem.DeleteFile(strFileDocx)
                End If

                MsgBox("Belge hazırlanırken bir hata oluştu.", MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması")

            End If

            Me.Cursor = cc
            Exit Sub

        ElseIf lMethod = 2 Then
            ' The TIF branch uses the same filled markup as the UDF branch.
            CreateTIF(strFileTif, Content, esasno)
        End If

        Me.Cursor = cc

    End Sub

End Class
