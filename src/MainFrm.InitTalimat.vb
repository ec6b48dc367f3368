' Builds an instruction letter for one party of a mediation case and saves it as UDF, DOCX or TIF,
' depending on lMethod. InitTalimat reads the case row and the party row from the two grids. It
' takes the address and phone from the party's cells, or from a picker when a cell is blank, and
' fills them into placeholder templates. It warns when a letter with the same prefix and a
' date-shaped suffix already exists. It then hands the text to CreateUDF or CreateTIF, or patches
' a DOCX template and opens it in Word or LibreOffice. Every abort jumps to the Son label, which
' restores the cursor.
Imports System.Data.SQLite
Imports System.IO
Imports System.IO.Compression
Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' lRowDosya and lRowTaraf are 1-based row numbers, so 1 means the first grid row. lMethod 0
    ''' gives UDF, 1 gives DOCX and 2 gives TIF; any other value only restores the cursor.
    ''' </summary>
    Private Sub InitTalimat(lRowDosya As Long, lRowTaraf As Long, Optional lMethod As Integer = 1)
        ' A failing statement is skipped, not raised, so later steps still run on partial data;
        ' only the DOCX branch checks Err, and only after its own Err.Clear.
        On Error Resume Next
        Dim cDosya As DataGridViewCellCollection
        Dim cTaraf As DataGridViewCellCollection
        Dim Esas As Object
        Dim Dokuman As Object, C As Object, Y As Object, x As Object, sil As Object, sp As Object

        Dim PathUdf As String, PathDocx As String, PathTif As String

        Dim adresSec As String = "", telefonsec As String = ""
        Dim cursorS As Cursor
        ' The current cursor is kept so the Son label can put it back on every exit path,
        ' including cancels.
        cursorS = Cursor
        Cursor = System.Windows.Forms.Cursors.WaitCursor

        ' Grid rows are zero-based, so one is subtracted from the 1-based arguments.
        cDosya = DosyaList.ListObject.Rows(lRowDosya - 1).Cells
        cTaraf = TarafList.ListObject.Rows(lRowTaraf - 1).Cells

        ' Slashes in the case number are replaced with dashes so it can be used as a folder name,
        ' for example 12/345 becomes 12-345.
        Esas = ReplaceStr(cDosya("esasNo").Value, "/", "-", 1, -1, CompareMethod.Text)

        ' The base folder is created first, then the per-case folder beneath it.
        My.Computer.FileSystem.CreateDirectory(MyDocumentsPath)
        My.Computer.FileSystem.CreateDirectory(MyDocumentsPath & "\" & Esas)

        ' The three paths share the same stem and timestamp and differ only in extension; each
        ' call writes at most one of them.
        PathUdf = MyDocumentsPath & "\" & Esas & "\talimat " & FixPath(cTaraf("kisiKurumAdi").Value & "") & " " & Tarihle(Now.ToString, False) & ".udf"

        PathDocx = MyDocumentsPath & "\" & Esas & "\talimat " & FixPath(cTaraf("kisiKurumAdi").Value & "") & " " & Tarihle(Now.ToString, False) & ".docx"
        PathTif = MyDocumentsPath & "\" & Esas & "\talimat " & FixPath(cTaraf("kisiKurumAdi").Value & "") & " " & Tarihle(Now.ToString, False) & ".tif"

        ' A stored document address wins; otherwise the user picks one, and a CANCEL result aborts
        ' before anything is written.
        If cTaraf("belgeadres").Value.ToString.Trim <> "" Then
            adresSec = cTaraf("belgeadres").Value.ToString.Trim
        Else
            adresSec = SeçAdres(lRowTaraf)
            If adresSec.ToString = "CANCEL" Then
                GoTo Son
            End If
        End If

        ' The phone follows the same rule as the address: the stored value is used if present,
        ' otherwise the picker runs and CANCEL aborts.
        If cTaraf("belgetelefon").Value.ToString.Trim <> "" Then
            telefonsec = cTaraf("belgetelefon").Value.ToString.Trim
        Else
            telefonsec = SeçTel(lRowTaraf)
            If telefonsec = "CANCEL" Then
                GoTo Son
            End If
        End If

        ' The bracketed placeholders and the paragraph and structure markup in this text are what
        ' CreateUDF and CreateTIF receive; the DOCX branch uses a separate Ø-delimited template
        ' instead.
        C = "<paragraph Alignment=""1""><structure>T.C.<bold=""true""></structure></paragraph>
<paragraph Alignment=""1""><structure>[savcılık]<bold=""true""></structure></paragraph>
<paragraph Alignment=""1""><structure>UZLAŞTIRMA BÜROSUNA<bold=""true""></structure></paragraph>


<paragraph Alignment=""3"" FirstLineIndent=""35.0"">Konu: [uzlaştırmano] Sayılı Dosya Talimat Gönderme.</paragraph>

<paragraph Alignment=""3"" FirstLineIndent=""35.0""><structure>[uzlaştırmano]<bold=""true""></structure> sayılı uzlaştırma dosyasında [görevtarihi] tarihi itibariyle uzlaştırmacı olarak görevlendirilmiş ve dosya suretini teslim alarak uzlaştırma sürecini başlatmış bulunmaktayım. Dosya kapsamında, taraf olarak bulunan [sıfat] <structure>[taraf]<bold=""true""></structure> [tcnoin] için, ekte bulunan Uzlaştırma Teklif Formu / Uzlaştırma Raporunun imzalanmak üzere, yetkili Cumhuriyet Başsavcılığı Talimat Bürosu’na gönderilmesi hususunda;</paragraph>

<paragraph Alignment=""3"" FirstLineIndent=""35.0"">Gereği arz olunur. [tarih]</paragraph>




<paragraph Alignment=""1"" FirstLineIndent=""170.0"">[uzlaştırmacı]</paragraph>
<paragraph Alignment=""1"" FirstLineIndent=""170.0"">[sicil]</paragraph>
<paragraph Alignment=""1"" FirstLineIndent=""170.0"">Uzlaştırmacı</paragraph>



<paragraph Alignment=""0""><structure>Eki:<bold=""true""></structure></paragraph>
<paragraph Alignment=""0"">Uzlaşma Teklif Formu, Uzlaştırma Raporu</paragraph>

<paragraph Alignment=""0""><structure>Kişinin İkamet Ettiğini <bold=""true""></structure><structure>(Orada Bulunduğunu)<italic=""true""></structure><structure> Beyan Ettiği Adres<bold=""true""></structure></paragraph>
<paragraph Alignment=""0"">[adres]</paragraph>
<paragraph Alignment=""0"">[telefon]</paragraph>"

        Dim DocParts() As String = {}
        Dim DocValues() As String = {}

        ' Placeholders in C are matched with CompareMethod.Binary, so the case and Turkish letters
        ' of each tag must match the template exactly.
        C = ReplaceStr(C, "[savcılık]", UpperText(cDosya("birimAdi").Value.ToString, False), 1, -1, CompareMethod.Binary)
        C = ReplaceStr(C, "[uzlaştırmano]", cDosya("esasNo").Value.ToString, 1, -1, CompareMethod.Binary)
        ' A stored assignment date that begins with 31.12.3000 is replaced by an empty string
        ' before it is formatted.
        C = ReplaceStr(C, "[görevtarihi]", Tarihle(IIf(Strings.Left(cDosya("gorevlendirmeTarihi").Value.ToString.Trim, 10) = "31.12.3000", "", cDosya("gorevlendirmeTarihi").Value), False), 1, -1, CompareMethod.Binary)
        C = ReplaceStr(C, "[sıfat]", UpperText(cTaraf("tarafSifati").Value.ToString, False), 1, -1, CompareMethod.Binary)
        C = ReplaceStr(C, "[taraf]", UpperText(cTaraf("kisikurumAdi").Value.ToString, False), 1, -1, CompareMethod.Binary)
        C = ReplaceStr(C, "[tcnoin]", "(" & cTaraf("tcNo").Value.ToString & ")", 1, -1, CompareMethod.Binary)
        C = ReplaceStr(C, "[gidensavcılık]", "GİDECEĞİ SAVCILIK", 1, -1, CompareMethod.Binary)
        C = ReplaceStr(C, "[tarih]", Tarihle(Now.ToString, False), 1, -1, CompareMethod.Binary)
        C = ReplaceStr(C, "[uzlaştırmacı]", UpperText(Isim, False), 1, -1, CompareMethod.Binary)
        C = ReplaceStr(C, "[sicil]", Sicil, 1, -1, CompareMethod.Binary)
        C = ReplaceStr(C, "[adres]", UpperText(adresSec.ToString, False), 1, -1, CompareMethod.Binary)
        ' The phone value is prefixed with a contact label rather than uppercased like the
        ' address.
        C = ReplaceStr(C, "[telefon]", "İletişim: " & telefonsec, 1, -1, CompareMethod.Binary)

        ' The search pattern is the file prefix, a space and a date of the same shape as today's,
        ' checked only against the extension of the chosen format.
        x = "talimat " & FixPath(cTaraf("kisiKurumAdi").Value & "") & " " & System.Text.RegularExpressions.Regex.Replace(Tarihle(Now.ToString, False), "[0-9]", "?")
        If lMethod = 0 Then 'UDF
            Y = ".udf"
            ' Only the chosen format's folder contents are searched, so an existing UDF does not
            ' block a new DOCX and vice versa.
            Dim newLowerFiles() As String = Directory.GetFiles(MyDocumentsPath & "\" & Esas, x & Y, SearchOption.TopDirectoryOnly)
            For Each newFound As String In newLowerFiles
                newFound = System.IO.Path.GetFileName(newFound)
                ' Stripping the name prefix and the extension leaves only the date part of the
                ' found file, which is shown in the warning.
                Dokuman = ReplaceStr(ReplaceStr(newFound, "talimat " & FixPath(cTaraf("kisiKurumAdi").Value & ""), "", 1, -1, CompareMethod.Text), Y, "", 1, -1, CompareMethod.Text).Trim
                ' An empty remainder falls back to a warning without a date; answering anything
                ' but Yes aborts.
                If Dokuman <> "" Then
                    If MsgBox("Bu belge " & Dokuman & " tarihinde düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Elreto Uzlaştırmacı Uygulaması") <> vbYes Then GoTo Son
                Else
                    If MsgBox("Bu belge daha önce düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Elreto Uzlaştırmacı Uygulaması") <> vbYes Then GoTo Son
                End If
                ' Only the first match is examined, so the user is asked at most once.
                Exit For
            Next
        ElseIf lMethod = 1 Then
            sp = ""
            ' When both editors are installed, a per-user default stored in tc.defaultdoc for the
            ' current txtTC value decides which one to use.
            If IsWordInstalled() And IsLibreInstalled() Then
                sp = ""
                Dim sel As SQLiteCommand = New SQLiteCommand
                sel.Connection = Connection
                sel.CommandType = CommandType.Text
                ' The inner subquery yields the default for this user or '' when none is set; the
                ' outer FROM tc LIMIT 1 makes it a single scalar row.
                sel.CommandText = "SELECT ifnull((select defaultdoc from tc where tcme=@tc),'') AS defaultdoc FROM tc LIMIT 1"
                sel.Parameters.AddWithValue("@tc", txtTC.Text)
                Using sel
                    sp = sel.ExecuteScalar()
                End Using
                If sp = "" Then
                    Dim w As Object = MsgBoxResult.Cancel
                    ' The custom buttons map Yes to WORD and No to LIBRE; any other result aborts.
                    w = MessageBoxEx("WORD|LIBRE|Vazgeç", "Sisteminizde hem Microsoft Office Word hem de LibreOffice Writer uygulamaları mevcut. Bu belgeyi her ikisi ile de açabilirsiniz." & vbNewLine & vbNewLine & "Hangi uygulamayı kullanmak istersiniz?", "Elreto Uzlaştırmacı Uygulaması", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                    If w = vbYes Then
                        sp = "WORD"
                    ElseIf w = vbNo Then
                        sp = "LIBRE"
                    Else
                        GoTo Son
                    End If
                    w = MsgBoxResult.Cancel
                    ' The choice is stored only if the user agrees, which skips both prompts on
                    ' later calls for the same user.
                    w = MsgBox("Bundan sonra, bu tip belgeleri açmak için " & sp & " uygulamasını varsayılan olarak kullanmak ister misiniz?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Elreto Uzlaştırmacı Uygulaması")
                    If w = vbYes Then
                        Dim upd As SQLiteCommand = New SQLiteCommand
                        upd.Connection = Connection
                        upd.CommandType = CommandType.Text
                        upd.CommandText = "update tc set defaultdoc=@doc where tcme=@tc"
                        upd.Parameters.AddWithValue("@doc", sp)
                        upd.Parameters.AddWithValue("@tc", txtTC.Text)
                        Using upd
                            upd.ExecuteNonQuery()
                        End Using
                    End If
                End If
            ElseIf IsWordInstalled() Then
                ' With a single editor installed it is chosen without asking; with neither, the
                ' user is told and the call aborts.
                sp = "WORD"
            ElseIf IsLibreInstalled() Then
                sp = "LIBRE"
            Else
                MsgBox("Sisteminizde bu belge tipini açmak için kullanılabilecek (Microsoft Office Word, LibreOffice Writer, OpenOffice vb.) uygulamalar bulunamadı.", MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması")
                GoTo Son
            End If

            Y = ".docx"
            Dim newLowerFiles() As String = Directory.GetFiles(MyDocumentsPath & "\" & Esas, x & Y, SearchOption.TopDirectoryOnly)
            For Each newFound As String In newLowerFiles
                newFound = System.IO.Path.GetFileName(newFound)
                Dokuman = ReplaceStr(ReplaceStr(newFound, "talimat " & FixPath(cTaraf("kisiKurumAdi").Value & ""), "", 1, -1, CompareMethod.Text), Y, "", 1, -1, CompareMethod.Text).Trim
                If Dokuman <> "" Then
                    If MsgBox("Bu belge " & Dokuman & " tarihinde düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Elreto Uzlaştırmacı Uygulaması") <> vbYes Then GoTo Son
                Else
                    If MsgBox("Bu belge daha önce düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Elreto Uzlaştırmacı Uygulaması") <> vbYes Then GoTo Son
                End If
                Exit For
            Next
        ElseIf lMethod = 2 Then 'Sadece Tif oluştur
            Y = ".tif"
            Dim newLowerFiles() As String = Directory.GetFiles(MyDocumentsPath & "\" & Esas, x & Y, SearchOption.TopDirectoryOnly)
            For Each newFound As String In newLowerFiles
                newFound = System.IO.Path.GetFileName(newFound)
                Dokuman = ReplaceStr(ReplaceStr(newFound, "talimat " & FixPath(cTaraf("kisiKurumAdi").Value & ""), "", 1, -1, CompareMethod.Text), Y, "", 1, -1, CompareMethod.Text).Trim
                If Dokuman <> "" Then
                    If MsgBox("Bu belge " & Dokuman & " tarihinde düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Elreto Uzlaştırmacı Uygulaması") <> vbYes Then GoTo Son
                Else
                    If MsgBox("Bu belge daha önce düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Elreto Uzlaştırmacı Uygulaması") <> vbYes Then GoTo Son
                End If
                Exit For
            Next
        Else
            GoTo Son
        End If

        If lMethod = 0 Then
            CreateUDF(PathUdf, C, Esas)
        ElseIf lMethod = 1 Then
            ' This records whether the DOCX is new, so cleanup after a failure deletes only a file
            ' this call created.
            sil = Not System.IO.File.Exists(PathDocx)
            ' The template resource is written out as a complete DOCX package, and its
            ' document.xml is replaced below.
            Dim talimatBytes As Byte() = CType(ResourceSet.GetObject("talimat"), Byte())
            ' A missing resource aborts before any file is written.
            If talimatBytes Is Nothing Then GoTo Son
            System.IO.File.WriteAllBytes(PathDocx, talimatBytes)
            ' The names, unit, registry number and address are passed through
            ' SecurityElement.Escape so characters such as & or < do not break the XML.
            Dim u As String = talimat_content
            u = ReplaceStr(u, "ØsavcılıkØ", System.Security.SecurityElement.Escape(UpperText(cDosya("birimAdi").Value.ToString, False)), 1, -1, CompareMethod.Text)
            u = ReplaceStr(u, "ØuzlaştırmanoØ", System.Security.SecurityElement.Escape(cDosya("esasNo").Value.ToString), 1, -1, CompareMethod.Text)
            u = ReplaceStr(u, "ØgörevtarihiØ", Tarihle(IIf(Strings.Left(cDosya("gorevlendirmeTarihi").Value.ToString.Trim, 10) = "31.12.3000", "", cDosya("gorevlendirmeTarihi").Value), False), 1, -1, CompareMethod.Text)
            u = ReplaceStr(u, "ØsıfatØ", UpperText(cTaraf("tarafSifati").Value.ToString, False), 1, -1, CompareMethod.Text)
            u = ReplaceStr(u, "ØtarafØ", System.Security.SecurityElement.Escape(UpperText(cTaraf("kisiKurumAdi").Value.ToString, False)), 1, -1, CompareMethod.Text)
            u = ReplaceStr(u, "ØtcnoinØ", "(" & cTaraf("tcNo").Value.ToString & ")", 1, -1, CompareMethod.Text)
            u = ReplaceStr(u, "ØgidensavcılıkØ", "GİDECEĞİ SAVCILIK", 1, -1, CompareMethod.Text)
            u = ReplaceStr(u, "ØtarihØ", Tarihle(Now.ToString, False), 1, -1, CompareMethod.Text)
            u = ReplaceStr(u, "ØuzlaştırmacıØ", System.Security.SecurityElement.Escape(UpperText(Isim, False)), 1, -1, CompareMethod.Text)
            u = ReplaceStr(u, "ØsicilØ", System.Security.SecurityElement.Escape(Sicil), 1, -1, CompareMethod.Text)
            u = ReplaceStr(u, "ØadresØ", System.Security.SecurityElement.Escape(adresSec), 1, -1, CompareMethod.Text)
            u = ReplaceStr(u, "ØtelefonØ", "İletişim: " & telefonsec, 1, -1, CompareMethod.Text)

            ' Errors from the replacements above are cleared, so the check after the zip step
            ' reflects only the archive rewrite.
            Err.Clear()
            If u <> "" Then
                ' Update mode edits the package in place; the entry is matched by uppercased name,
                ' so any entry named document.xml in any case qualifies.
                Using archive = ZipFile.Open(PathDocx, ZipArchiveMode.Update)
                    For Each entry As ZipArchiveEntry In archive.Entries
                        If UpperText(entry.Name, False) = "DOCUMENT.XML" Then
                            If Not entry Is Nothing Then
                                ' The first stream truncates the entry to zero length; without it,
                                ' a shorter new text would leave old bytes at its end.
                                Using s = New StreamWriter(entry.Open())
                                    s.BaseStream.SetLength(0)
                                    s.Flush()
                                End Using
                                ' The second stream writes the filled XML from offset zero into
                                ' the now empty entry.
                                Using s = New StreamWriter(entry.Open())
                                    s.BaseStream.Seek(0, SeekOrigin.Begin)
                                    s.Write(u)
                                    s.Flush()
                                End Using
                            End If
                        End If
                    Next
                End Using
            End If

            If Err.Number = 0 Then
                ' Word is preferred when allowed by sp and is started with /n and the quoted path;
                ' LibreOffice gets -o instead.
                If IsWordInstalled() And (sp = "" Or sp = "WORD") Then
                    Dim startInfo As New ProcessStartInfo With {
                        .WorkingDirectory = AppPath,
                        .UseShellExecute = True,
                        .FileName = To83(WordExe),
                        .Arguments = " /n """ & PathDocx & """"
                    }
                    System.Diagnostics.Process.Start(startInfo)
                ElseIf IsLibreInstalled() And (sp = "" Or sp = "LIBRE") Then
                    Dim startInfo As New ProcessStartInfo With {
                        .WorkingDirectory = AppPath,
                        .UseShellExecute = True,
                        .FileName = To83(LibreExe),
                        .Arguments = " -o """ & PathDocx & """"
                    }
                    System.Diagnostics.Process.Start(startInfo)
                End If
            Else
                ' On failure, the DOCX is removed only if it did not exist before this call, and
                ' the user is told the letter could not be prepared.
                If sil = True Then
                    My.Computer.FileSystem.DeleteFile(PathDocx)
                End If
                MsgBox("Belge hazırlanırken bir hata oluştu.", MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması")
            End If
        Else
            ' Only lMethod 2 reaches this branch, because other values jump to Son earlier.
            CreateTIF(PathTif, C, Esas)
        End If

' All cancels and aborts land here, so the wait cursor is never left on.
Son:
        Cursor = cursorS
    End Sub

End Class
