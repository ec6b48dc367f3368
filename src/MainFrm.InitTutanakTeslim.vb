' Builds a delivery record for one row of DosyaList as a UDF, DOCX or TIF file in a per-case
' folder under MyDocumentsPath, and opens the DOCX in an installed editor. The row's fields fill a
' bracketed text template for the UDF and TIF paths, and Ø-delimited markers in
' tutanakteslim_content for the DOCX path. If an earlier file of the same kind exists, the user is
' asked before a new one is made. For DOCX, the editor choice can be read from or saved to the tc
' table in the SQLite database. Every exit jumps to the Bitis label, which restores the cursor.
Imports System.IO
Imports System.IO.Compression
Imports System.Data.SQLite

Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' lMethod picks the output kind: 0 is UDF, 1 is DOCX (the default) and 2 is TIF. Any other
    ''' value builds nothing and only restores the cursor. lRowDosya is 1-based, so lRowDosya = 3
    ''' reads Rows(2).
    ''' </summary>
    Private Sub InitTutanakTeslim(lRowDosya As Long, Optional lMethod As Integer = 1)
        ' Errors do not stop the method; each failing statement is skipped. The DOCX path reads
        ' Err.Number later to find out whether its file update failed.
        On Error Resume Next
        Dim lCursor As Cursor

        ' The cursor is saved here so the Bitis label can restore it on every exit path.
        lCursor = Cursor
        Cursor = Cursors.WaitCursor

        With DosyaList.ListObject.Rows(lRowDosya - 1).Cells
            'Şablon hazırlık
            Dim esasNo = ReplaceStr(.Item("esasNo").Value, "/", "-", 1, -1, CompareMethod.Text)
            Dim sFileNameUdf As String
            Dim sFileNameDocx As String
            Dim sFileNameTif As String

            My.Computer.FileSystem.CreateDirectory(MyDocumentsPath)
            My.Computer.FileSystem.CreateDirectory(MyDocumentsPath & "\" & esasNo)

            ' All three names share the same prefix and the same Tarihle(Now) part. They differ
            ' only in extension, and only the one matching lMethod is used. The double space after
            ' the prefix still matches the "tutanakteslim *" search pattern below.
            sFileNameUdf = MyDocumentsPath & "\" & esasNo & "\tutanakteslim " & " " & Tarihle(Now.ToString, False) & ".udf"
            sFileNameDocx = MyDocumentsPath & "\" & esasNo & "\tutanakteslim " & " " & Tarihle(Now.ToString, False) & ".docx"
            sFileNameTif = MyDocumentsPath & "\" & esasNo & "\tutanakteslim " & " " & Tarihle(Now.ToString, False) & ".tif"

            ' "SONUÇ" remains when raporSonuc is empty, non-numeric or outside 1 to 6, because Val
            ' returns 0 for non-numeric text and no branch matches.
            Dim sonuc = "SONUÇ"
            If Val(Convert.ToString(.Item("raporSonuc").Value)) = 1 Then sonuc = "EDİMSİZ ve OLUMLU"
            If Val(Convert.ToString(.Item("raporSonuc").Value)) = 2 Then sonuc = "EDİMLİ ve OLUMLU"
            If Val(Convert.ToString(.Item("raporSonuc").Value)) = 3 Then sonuc = "OLUMSUZ"
            If Val(Convert.ToString(.Item("raporSonuc").Value)) = 4 Then sonuc = "EDİMSİZ ve KISMİ OLUMLU"
            If Val(Convert.ToString(.Item("raporSonuc").Value)) = 5 Then sonuc = "EDİMLİ ve KISMİ OLUMLU"
            If Val(Convert.ToString(.Item("raporSonuc").Value)) = 6 Then sonuc = "TEKLİF AŞAMASINDA OLUMSUZ"

            ' Only the UDF and TIF paths use this template; the DOCX path fills
            ' tutanakteslim_content instead. Each bracketed name is replaced in the steps below.
            Dim sContent = "<paragraph Alignment=""1""><structure>T.C.<bold=""true""></structure></paragraph>
<paragraph Alignment=""1""><structure>[savcılıkbaşlık]<bold=""true""></structure></paragraph>
<paragraph Alignment=""1""><structure>UZLAŞTIRMA BÜROSUNA<bold=""true""></structure></paragraph>


<paragraph Alignment=""3"" FirstLineIndent=""35.0"">[savcılık] Uzlaştırma Bürosu tarafından, [uzlaştırmano] sayılı Uzlaştırma Dosyası için [görevtarihi] tarihinde uzlaştırmacı olarak görevlendirildim.</paragraph>

<paragraph Alignment=""3"" FirstLineIndent=""35.0"">İlgili Uzlaştırma Dosyası kapsamında Ceza Muhakemesinde Uzlaştırma Yönetmeliği'ne uygun olarak taraflar davet edilmiş, yapılan müzakereler neticesinde, taraflar arasındaki uzlaşma süreci <structure>[sonuç]<bold=""true""></structure> olarak sonuçlanmış olup, ilgili Uzlaştırma Raporu tarafımdan tanzim edilmiştir.</paragraph>

<paragraph Alignment=""3"" FirstLineIndent=""35.0"">Tarafıma teslim edilen evraklar ve uzlaşma işlemleri kapsamında düzenlenen evrak asılları ekte sunulmuştur.</paragraph>

<paragraph Alignment=""3"" FirstLineIndent=""35.0"">Gereği arz olunur. [tarih]</paragraph>




<paragraph Alignment=""1"" FirstLineIndent=""170.0"">[uzlaştırmacı]</paragraph>
<paragraph Alignment=""1"" FirstLineIndent=""170.0"">[sicil]</paragraph>
<paragraph Alignment=""1"" FirstLineIndent=""170.0"">Uzlaştırmacı</paragraph>


<paragraph Alignment=""3"">Eki: Uzlaşma Evrakları.</paragraph>"

            Dim sSearch() As String = {}
            Dim sReplace() As String = {}

            ' Binary comparison makes placeholder matches case-exact. [savcılıkbaşlık] and
            ' [savcılık] cannot collide because each ends with its own closing bracket.
            sContent = ReplaceStr(sContent, "[savcılıkbaşlık]", UpperText(.Item("birimAdi").Value.ToString, False), 1, -1, CompareMethod.Binary)
            sContent = ReplaceStr(sContent, "[uzlaştırmano]", .Item("esasNo").Value.ToString, 1, -1, CompareMethod.Binary)
            sContent = ReplaceStr(sContent, "[savcılık]", UpperText(.Item("birimAdi").Value.ToString, True), 1, -1, CompareMethod.Binary)
            ' A value starting with "31.12.3000" counts as no assignment date, so an empty string
            ' goes to Tarihle instead.
            sContent = ReplaceStr(sContent, "[görevtarihi]", Tarihle(IIf(Strings.Left(.Item("gorevlendirmeTarihi").Value.ToString, 10) = "31.12.3000", "", .Item("gorevlendirmeTarihi").Value.ToString), False), 1, -1, CompareMethod.Binary)
            sContent = ReplaceStr(sContent, "[sonuç]", sonuc, 1, -1, CompareMethod.Binary)
            sContent = ReplaceStr(sContent, "[tarih]", Tarihle(Now.ToString, False), 1, -1, CompareMethod.Binary)
            sContent = ReplaceStr(sContent, "[uzlaştırmacı]", UpperText(Isim, False), 1, -1, CompareMethod.Binary)
            sContent = ReplaceStr(sContent, "[sicil]", Sicil, 1, -1, CompareMethod.Binary)

            ' Each branch searches the case folder for earlier files of the kind being built. The
            ' first match prompts once and Exit For stops the loop, so several old files still
            ' give only one question. No jumps to Bitis without creating anything.
            Dim sSear = "tutanakteslim *"
            Dim defaultdoc
            If lMethod = 0 Then
                Dim sFileExtension = ".udf"
                For Each eosFilePath As String In Directory.GetFiles(MyDocumentsPath & "\" & esasNo, sSear & sFileExtension, SearchOption.TopDirectoryOnly)
                    Dim eosFileName As String = Path.GetFileName(eosFilePath)

                    ' Removing the prefix and the extension leaves the date part of the old name.
                    ' When nothing remains, the generic "already prepared" question is asked
                    ' instead.
                    Dim cosDate = ReplaceStr(ReplaceStr(eosFileName, "tutanakteslim", "", 1, -1, CompareMethod.Text), sFileExtension, "", 1, -1, CompareMethod.Text).Trim
                    If cosDate <> "" Then
                        If MsgBox("Bu belge " & cosDate & " tarihinde düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", vbQuestion + vbYesNo, "Elreto Uzlaştırmacı Uygulaması") <> vbYes Then GoTo Bitis
                        Exit For
                    Else
                        If MsgBox("Bu belge daha önce düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", vbQuestion + vbYesNo, "Elreto Uzlaştırmacı Uygulaması") <> vbYes Then GoTo Bitis
                        Exit For
                    End If

                Next
            ElseIf lMethod = 1 Then

                defaultdoc = ""
                ' With both editors present, the saved choice for the user in txtTC is looked up.
                ' With only one editor present, that one is used without a query.
                If IsWordInstalled() And IsLibreInstalled() Then
                    defaultdoc = ""

                    Dim cmd As New SQLiteCommand
                    cmd.Connection = Connection
                    cmd.CommandType = CommandType.Text
                    ' The outer "FROM tc LIMIT 1" yields one row whenever tc has any row. ifnull
                    ' turns a missing user or a NULL column into '', which triggers the prompt
                    ' below.
                    cmd.CommandText = "SELECT ifnull((select defaultdoc from tc where tcme=@tcme),'') AS defaultdoc FROM tc LIMIT 1"
                    cmd.Parameters.AddWithValue("@tcme", txtTC.Text)
                    Using cmd
                        defaultdoc = cmd.ExecuteScalar
                    End Using

                    If defaultdoc = "" Then
                        Dim mesaj = vbCancel
                        ' The three captions map onto YesNoCancel: Yes means WORD, No means LIBRE,
                        ' and any other answer leaves without building the file.
                        mesaj = MessageBoxEx("WORD|LIBRE|Vazgeç", "Sisteminizde hem Microsoft Office Word hem de LibreOffice Writer uygulamaları mevcut. Bu belgeyi her ikisi ile de açabilirsiniz." + vbCrLf + vbCrLf + "Hangi uygulamayı kullanmak istersiniz?", "Elreto Uzlaştırmacı Uygulaması", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)

                        If mesaj = vbYes Then
                            defaultdoc = "WORD"
                        ElseIf mesaj = vbNo Then
                            defaultdoc = "LIBRE"
                        Else
                            GoTo Bitis
                        End If

                        mesaj = vbCancel
                        ' The choice is stored only on Yes; otherwise it applies to this call
                        ' only, and the prompt appears again next time.
                        mesaj = MsgBox("Bundan sonra, bu tip belgeleri açmak için " & defaultdoc & " uygulamasını varsayılan olarak kullanmak ister misiniz?", vbQuestion + vbYesNo, "Elreto Uzlaştırmacı Uygulaması")
                        If mesaj = vbYes Then
                            Dim cmd3 As New SQLiteCommand
                            cmd3.Connection = Connection
                            cmd3.CommandType = CommandType.Text
                            cmd3.CommandText = "update tc set defaultdoc=@defaultdoc where tcme=@tcme"
                            cmd3.Parameters.AddWithValue("@defaultdoc", defaultdoc)
                            cmd3.Parameters.AddWithValue("@tcme", txtTC.Text)
                            Using cmd3
                                cmd3.ExecuteNonQuery()
                            End Using
                        End If
                    End If


                ElseIf IsWordInstalled() Then
                    defaultdoc = "WORD"
                ElseIf IsLibreInstalled() Then
                    defaultdoc = "LIBRE"
                Else
                    ' With no editor found, no DOCX is made, because it could not be opened
                    ' afterwards.
                    MsgBox("Sisteminizde bu belge tipini açmak için kullanılabilecek (Microsoft Office Word, LibreOffice Writer, OpenOffice vb.) uygulamalar bulunamadı.", vbInformation, "Elreto Uzlaştırmacı Uygulaması")
                    GoTo Bitis
                End If

                Dim sFileExtension = ".docx"
                For Each eosFilePath As String In Directory.GetFiles(MyDocumentsPath & "\" & esasNo, sSear & sFileExtension, SearchOption.TopDirectoryOnly)
                    Dim eosFileName As String = Path.GetFileName(eosFilePath)

                    Dim cosDate = ReplaceStr(ReplaceStr(eosFileName, "tutanakteslim", "", 1, -1, CompareMethod.Text), sFileExtension, "", 1, -1, CompareMethod.Text).Trim
                    If cosDate <> "" Then
                        If MsgBox("Bu belge " & cosDate & " tarihinde düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", vbQuestion + vbYesNo, "Elreto Uzlaştırmacı Uygulaması") <> vbYes Then GoTo Bitis
                        Exit For
                    Else
                        If MsgBox("Bu belge daha önce düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", vbQuestion + vbYesNo, "Elreto Uzlaştırmacı Uygulaması") <> vbYes Then GoTo Bitis
                        Exit For
                    End If

                Next


            ElseIf lMethod = 2 Then
                Dim sFileExtension = ".tif"
                For Each eosFilePath As String In Directory.GetFiles(MyDocumentsPath & "\" & esasNo, sSear & sFileExtension, SearchOption.TopDirectoryOnly)
                    Dim eosFileName As String = Path.GetFileName(eosFilePath)

                    Dim cosDate = ReplaceStr(ReplaceStr(eosFileName, "tutanakteslim", "", 1, -1, CompareMethod.Text), sFileExtension, "", 1, -1, CompareMethod.Text).Trim
                    If cosDate <> "" Then
                        If MsgBox("Bu belge " & cosDate & " tarihinde düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", vbQuestion + vbYesNo, "Elreto Uzlaştırmacı Uygulaması") <> vbYes Then GoTo Bitis
                        Exit For
                    Else
                        If MsgBox("Bu belge daha önce düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", vbQuestion + vbYesNo, "Elreto Uzlaştırmacı Uygulaması") <> vbYes Then GoTo Bitis
                        Exit For
                    End If

                Next
            End If

            ' The UDF and TIF outputs are built by CreateUDF and CreateTIF from the filled bracket
            ' template.
            If lMethod = 0 Then
                CreateUDF(sFileNameUdf, sContent, esasNo)
            ElseIf lMethod = 1 Then

                ' When a file with this exact name already exists, the DOCX branch does nothing
                ' more.
                If Not File.Exists(sFileNameDocx) Then

                    'Resource file içindeki dosyayı ver.
                    Dim byteData As Byte()
                    ' The "tutanak" resource holds the DOCX package that serves as a shell. It is
                    ' written to disk first, and then its document.xml is replaced as a whole by
                    ' w_Data.
                    byteData = ResourceSet.GetObject("tutanak")

                    If Not byteData Is Nothing Then
                        File.WriteAllBytes(sFileNameDocx, byteData)
                        Dim w_Data As String = tutanakteslim_content

                        ' w_Data becomes XML inside the package. The unit name and the mediator
                        ' name are passed through SecurityElement.Escape so characters such as &
                        ' or < cannot break the markup. Text comparison makes the Ø markers
                        ' case-insensitive.
                        w_Data = ReplaceStr(w_Data, "ØsavcılıkbaşlıkØ", System.Security.SecurityElement.Escape(UpperText(.Item("birimAdi").Value.ToString, False)), 1, -1, CompareMethod.Text)
                        w_Data = ReplaceStr(w_Data, "ØsavcılıkØ", System.Security.SecurityElement.Escape(UpperText(.Item("birimAdi").Value.ToString, True)), 1, -1, CompareMethod.Text)
                        w_Data = ReplaceStr(w_Data, "ØuzlaştırmanoØ", .Item("esasNo").Value.ToString, 1, -1, CompareMethod.Text)
                        w_Data = ReplaceStr(w_Data, "ØgörevtarihiØ", Tarihle(IIf(Strings.Left(.Item("gorevlendirmeTarihi").Value.ToString, 10) = "31.12.3000", "", .Item("gorevlendirmeTarihi").Value.ToString), False), 1, -1, CompareMethod.Text)
                        w_Data = ReplaceStr(w_Data, "ØsonuçØ", sonuc, 1, -1, CompareMethod.Text)
                        w_Data = ReplaceStr(w_Data, "ØtarihØ", Tarihle(Now.ToString, False), 1, -1, CompareMethod.Text)
                        w_Data = ReplaceStr(w_Data, "ØuzlaştırmacıØ", System.Security.SecurityElement.Escape(UpperText(Isim, False)), 1, -1, CompareMethod.Text)
                        w_Data = ReplaceStr(w_Data, "ØsicilØ", Sicil, 1, -1, CompareMethod.Text)

                        ' Clearing Err here means the check below reacts only to errors from the
                        ' package update and later steps, not to earlier skipped ones.
                        Err.Clear()
                        If w_Data <> "" Then
                            ' The entry is found by its file name without folder, compared
                            ' upper-cased. Only document.xml is rewritten, and the other parts of
                            ' the package stay as written from the resource.
                            Using archive As ZipArchive = ZipFile.Open(sFileNameDocx, ZipArchiveMode.Update)
                                For Each entry As ZipArchiveEntry In archive.Entries
                                    If UpperText(entry.Name, False) = "DOCUMENT.XML" Then
                                        If entry IsNot Nothing Then
                                            ' The stream is truncated first. Without that, a
                                            ' w_Data shorter than the shell's document.xml would
                                            ' leave old trailing bytes and corrupt the XML.
                                            Using w As New StreamWriter(entry.Open)
                                                w.BaseStream.SetLength(0) ' Clear the existing content
                                                w.Flush() ' Commit the changes
                                            End Using
                                            Using w As New StreamWriter(entry.Open)
                                                w.BaseStream.Seek(0, SeekOrigin.Begin) ' Go to the start of the file
                                                w.Write(w_Data)
                                                w.Flush() ' Commit the changes
                                            End Using
                                        End If
                                    End If
                                Next
                            End Using
                        End If
                        ' Because errors are skipped, Err.Number is the only sign that writing the
                        ' package failed. On failure, the half-written file is deleted and the
                        ' user is told.
                        If Err.Number = 0 Then
                            'Dosyayı kontrol et (eğer program olarak açabiliyorsa ve belli şartları geçiyorsa) ve sonra yükle.
                            If IsWordInstalled() And (defaultdoc = "" Or defaultdoc = "WORD") Then

                                ' Word is chosen when it is installed and the choice is either
                                ' empty or WORD. To83 is applied to the executable path, and the
                                ' document path is quoted so spaces in the folder or in the
                                ' timestamp part survive.
                                Dim psiDoc As New ProcessStartInfo With {
                                    .WorkingDirectory = AppPath,
                                    .UseShellExecute = True,
                                    .FileName = To83(WordExe),
                                    .Arguments = " /n " & Chr(34) & sFileNameDocx & Chr(34)
                                }
                                System.Diagnostics.Process.Start(psiDoc)
                                GoTo Bitis

                            ElseIf IsLibreInstalled() And (defaultdoc = "" Or defaultdoc = "LIBRE") Then
                                ' LibreOffice is reached only when the Word condition failed, for
                                ' example when the choice is LIBRE, and it is passed the file with
                                ' -o.
                                Dim psiDoc As New ProcessStartInfo With {
                                    .WorkingDirectory = AppPath,
                                    .UseShellExecute = True,
                                    .FileName = To83(LibreExe),
                                    .Arguments = " -o " & Chr(34) & sFileNameDocx & Chr(34)
                                }
                                System.Diagnostics.Process.Start(psiDoc)
                                GoTo Bitis
                            End If

                        Else
                            If File.Exists(sFileNameDocx) = True Then My.Computer.FileSystem.DeleteFile(sFileNameDocx)
                            MsgBox("Belge hazırlanırken bir hata oluştu.", vbInformation, "Elreto Uzlaştırmacı Uygulaması")
                            GoTo Bitis
                        End If

                    End If
                End If

            ElseIf lMethod = 2 Then
                CreateTIF(sFileNameTif, sContent, esasNo)
            End If

        End With

' Every early exit and normal completion ends here, so the WaitCursor set at the start never stays
' on the form.
Bitis:
        Cursor = lCursor
    End Sub

End Class
