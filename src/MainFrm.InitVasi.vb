' Builds a guardian-inquiry letter (vasi_sorgu) for one case row and one party row, in the output
' form chosen by lMethod: 0 writes a .udf, 1 fills a .docx template and opens it in an editor, and
' 2 writes a .tif. The case number names a folder under MyDocumentsPath, and every output file is
' named from a fixed prefix, the party's sanitized name and a date stamp, so earlier letters for
' the same party can be found by pattern before a new one is made. Case and party data come from
' the DosyaList and TarafList grids, and the author's details come from Isim, Sicil, Adresim and
' Telefonum. The preferred editor is read from and saved to the tc table through Connection. The
' wait cursor set at the start is restored on every exit path.
Imports System.Data.SQLite
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization

Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Both row arguments are 1-based positions, and each is reduced by one to index the grid rows.
    ''' lMethod defaults to 1, the .docx path. Any value other than 0, 1 or 2 restores the cursor
    ''' and returns without writing anything.
    ''' </summary>
    Private Sub InitVasi(lRowDosya As Long, lRowTaraf As Long, Optional lMethod As Integer = 1)
        ' With errors resumed, a failing statement is skipped and the next one runs. The error
        ' state is checked in only one place, Err.Number after the .docx rewrite, so failures
        ' elsewhere do not stop the method.
        On Error Resume Next
        Dim lText As Object
        Dim lUdfPath As String
        Dim lTifPath As String
        Dim lCreated As Object
        Dim lEsasNo As Object

        Dim lCellsDosya As DataGridViewCellCollection
        Dim lCellsTaraf As DataGridViewCellCollection
        Dim lDocxPath As String

        Dim lEditor As Object
        Dim lResult As Object
        Dim lTameKisi As Object
        Dim lTameEk As Object
        Dim lTarihliFile As Object

        Dim lFileContent As String

        Dim lOldCursor As Cursor
        ' Saved here so that every early Exit Sub below can put the cursor back.
        lOldCursor = Me.Cursor
        Me.Cursor = Cursors.WaitCursor

        lCellsDosya = DosyaList.ListObject.Rows(lRowDosya - 1).Cells
        lCellsTaraf = TarafList.ListObject.Rows(lRowTaraf - 1).Cells

        ' Slashes become dashes so the case number can serve as a single folder name, e.g. "12/34"
        ' becomes "12-34".
        lEsasNo = ReplaceStr(lCellsDosya("esasNo").Value, "/", "-", 1, -1, CompareMethod.Text)

        ' Both folders are created before any file search, because Directory.GetFiles below needs
        ' the case folder to exist. CreateDirectory leaves an existing folder untouched.
        My.Computer.FileSystem.CreateDirectory(MyDocumentsPath)
        My.Computer.FileSystem.CreateDirectory(MyDocumentsPath & "\" & lEsasNo)
        ' The three paths share one stem, and only the one matching lMethod is written. The & ""
        ' turns a null name cell into an empty string before FixPath sees it.
        lUdfPath = MyDocumentsPath & "\" & lEsasNo & "\" & "vasi_sorgu" & " " & FixPath(lCellsTaraf("kisiKurumAdi").Value & "") & " " & Tarihle(Now.ToString, False) & ".udf"
        lDocxPath = MyDocumentsPath & "\" & lEsasNo & "\" & "vasi_sorgu" & " " & FixPath(lCellsTaraf("kisiKurumAdi").Value & "") & " " & Tarihle(Now.ToString, False) & ".docx"
        lTifPath = MyDocumentsPath & "\" & lEsasNo & "\" & "vasi_sorgu" & " " & FixPath(lCellsTaraf("kisiKurumAdi").Value & "") & " " & Tarihle(Now.ToString, False) & ".tif"
        ' This is the body for the .udf and .tif outputs: markup paragraphs with bracketed
        ' placeholders that the replacements below fill in. The .docx output uses vasi_content
        ' with Ø-delimited markers instead, so a change in wording has to be made in both places.
        lText = "<paragraph Alignment=""1""><structure>T.C.<bold=""true""></structure></paragraph>
<paragraph Alignment=""1""><structure>[savcılık]<bold=""true""></structure></paragraph>
<paragraph Alignment=""1""><structure>UZLAŞTIRMA BÜROSUNA<bold=""true""></structure></paragraph>


<paragraph Alignment=""3"" FirstLineIndent=""35.0"">Konu: [uzlaştırmano] Sayılı Dosya Vasi Bilgileri.</paragraph>

<paragraph Alignment=""3"" FirstLineIndent=""35.0"">Cumhuriyet Başsavcılığınızın <structure>[uzlaştırmano]<bold=""true""></structure> Uzlaştırma sayılı dosyasında uzlaştırmacı olarak görevlendirildim. Dosyada taraf olarak bulunan aşağıda açık kimlik bilgileri yazılı <structure>[taraf]<bold=""true""></structure> isimli şahsa vasi atanıp atanmadığı, vasi atanmış ise atanan vasinin açık kimlik ve iletişim bilgilerinin tarafıma bildirilmesi hususunda;</paragraph>

<paragraph Alignment=""3"" FirstLineIndent=""35.0"">Gereği arz olunur. [tarih]</paragraph>




<paragraph Alignment=""1"" FirstLineIndent=""170.0"">[uzlaştırmacı]</paragraph>
<paragraph Alignment=""1"" FirstLineIndent=""170.0"">[sicil]</paragraph>
<paragraph Alignment=""1"" FirstLineIndent=""170.0"">Uzlaştırmacı</paragraph>



<paragraph Alignment=""0""><structure>Uzlaştırmacı İrtibat Bilgisi:<bold=""true""></structure></paragraph>
<paragraph Alignment=""0"">[adresim]</paragraph>
<paragraph Alignment=""0"">[telefonum]</paragraph>


<paragraph Alignment=""0""><structure>KİMLİK BİLGİLERİ:<bold=""true"" underline=""true""></structure></paragraph>

<paragraph Alignment=""0"" TabSet=""114.0:0:0"" Hanging=""119.0"">T.C. Kimlik No" & vbTab & ": [tcno]</paragraph>
<paragraph Alignment=""0"" TabSet=""114.0:0:0"" Hanging=""119.0"">Adı Soyadı" & vbTab & ": [taraf]</paragraph>
<paragraph Alignment=""0"" TabSet=""114.0:0:0"" Hanging=""119.0"">Baba Adı" & vbTab & ": [baba]</paragraph>
<paragraph Alignment=""0"" TabSet=""114.0:0:0"" Hanging=""119.0"">Anne Adı" & vbTab & ": [ana]</paragraph>
<paragraph Alignment=""0"" TabSet=""114.0:0:0"" Hanging=""119.0"">Doğum Yeri ve Tarihi" & vbTab & ": [doğumyeri] - [doğumtarihi]</paragraph>"

        ' Placeholders are matched here with CompareMethod.Binary, so each marker must appear in
        ' the template with exactly this casing.
        lText = ReplaceStr(lText, "[savcılık]", UpperText(lCellsDosya("birimAdi").Value.ToString, False), 1, -1, CompareMethod.Binary)
        lText = ReplaceStr(lText, "[uzlaştırmano]", lCellsDosya("esasNo").Value.ToString, 1, -1, CompareMethod.Binary)

        lText = ReplaceStr(lText, "[taraf]", UpperText(lCellsTaraf("kisikurumAdi").Value.ToString, False), 1, -1, CompareMethod.Binary)
        lText = ReplaceStr(lText, "[tarih]", Tarihle(Now.ToString, False), 1, -1, CompareMethod.Binary)

        lText = ReplaceStr(lText, "[uzlaştırmacı]", UpperText(Isim, False), 1, -1, CompareMethod.Binary)
        lText = ReplaceStr(lText, "[sicil]", Sicil, 1, -1, CompareMethod.Binary)
        lText = ReplaceStr(lText, "[adresim]", UpperText(Adresim, False), 1, -1, CompareMethod.Binary)
        lText = ReplaceStr(lText, "[telefonum]", Telefonum, 1, -1, CompareMethod.Binary)
        lText = ReplaceStr(lText, "[tcno]", lCellsTaraf("tcno").Value.ToString(), 1, -1, CompareMethod.Binary)
        lText = ReplaceStr(lText, "[baba]", UpperText(lCellsTaraf("baba").Value.ToString, False), 1, -1, CompareMethod.Binary)
        lText = ReplaceStr(lText, "[ana]", UpperText(lCellsTaraf("ana").Value.ToString, False), 1, -1, CompareMethod.Binary)
        lText = ReplaceStr(lText, "[doğumyeri]", UpperText(lCellsTaraf("doğumyeri").Value.ToString, False), 1, -1, CompareMethod.Binary)
        ' A birth date whose first ten characters equal "31.12.3000" is written as empty, leaving
        ' only the birthplace before the dash. IIf evaluates both branches, so the cell is read
        ' either way.
        lText = ReplaceStr(lText, "[doğumtarihi]", IIf(Strings.Left(lCellsTaraf("doğumtarihi").Value.ToString, 10) = "31.12.3000", "", lCellsTaraf("doğumtarihi").Value.ToString), 1, -1, CompareMethod.Binary)

        ' The search pattern is the prefix, the sanitized name and a wildcard. Each branch appends
        ' its own extension, so only letters of the same output type are checked for duplicates.
        lTameKisi = "vasi_sorgu " & FixPath(lCellsTaraf("kisiKurumAdi").Value & "") & "*"

        If lMethod = 0 Then
            lTameEk = ".udf"

            ' The loop asks at most once. The first file that qualifies raises a question; a No
            ' answer restores the cursor and returns, and a Yes answer leaves the loop so that
            ' creation goes ahead.
            For Each foundFile As String In Directory.GetFiles(MyDocumentsPath & "\" & lEsasNo, lTameKisi & lTameEk, System.IO.SearchOption.TopDirectoryOnly)
                foundFile = Path.GetFileName(foundFile)
                ' Removing the prefix with the name, and then the extension, both
                ' case-insensitively, leaves only the date stamp from the earlier file's name. For
                ' example, "vasi_sorgu ALİ <stamp>.udf" gives "<stamp>". An empty remainder means
                ' a file named without a stamp, which gets the undated question below.
                lTarihliFile = ReplaceStr(ReplaceStr(foundFile, "vasi_sorgu " & FixPath(lCellsTaraf("kisiKurumAdi").Value & ""), "", 1, -1, CompareMethod.Text), lTameEk, "", 1, -1, CompareMethod.Text).Trim
                ' A party whose name only begins with this one leaves extra words before the date.
                If lTarihliFile <> "" AndAlso Split(lTarihliFile, " ").Length <> Split(Tarihle(Now.ToString, False), " ").Length Then Continue For
                If lTarihliFile <> "" Then
                    If MsgBox("Bu belge " & lTarihliFile & " tarihinde düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Elreto Uzlaştırmacı Uygulaması") <> MsgBoxResult.Yes Then
                        Me.Cursor = lOldCursor
                        Exit Sub
                    Else
                        Exit For
                    End If
                Else
                    If MsgBox("Bu belge daha önce düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Elreto Uzlaştırmacı Uygulaması") <> MsgBoxResult.Yes Then
                        Me.Cursor = lOldCursor
                        Exit Sub
                    Else
                        Exit For
                    End If
                End If
            Next
        ElseIf lMethod = 1 Then

            ' By the end of this branch, lEditor holds "WORD", "LIBRE" or a stored default;
            ' otherwise the method has already returned.
            lEditor = ""

            ' A choice is only needed when both editors are present. Otherwise the single
            ' installed editor is used, and if neither is installed the user is told and the
            ' method returns.
            If IsWordInstalled() And IsLibreInstalled() Then
                lEditor = ""

                Dim sqlCmd As SQLiteCommand
                sqlCmd = New SQLiteCommand
                With sqlCmd
                    .Connection = Connection
                    .CommandType = CommandType.Text
                    ' The outer SELECT over tc with LIMIT 1 wraps the lookup so that a single
                    ' value comes back as long as tc has any row. ifnull turns a missing user or a
                    ' null column into '', which leads to the prompt below.
                    .CommandText = "SELECT ifnull((select defaultdoc from tc where tcme=@tcme),'') AS defaultdoc FROM tc LIMIT 1"
                    .Parameters.AddWithValue("@tcme", txtTC.Text)
                End With

                Using sqlCmd

                    lEditor = sqlCmd.ExecuteScalar()
                End Using

                If lEditor = "" Then
                    lResult = MsgBoxResult.Cancel

                    ' MessageBoxEx labels its three buttons from the pipe-separated list. The code
                    ' maps Yes to "WORD", No to "LIBRE", and any other result to cancelling the
                    ' whole letter.
                    lResult = MessageBoxEx("WORD|LIBRE|Vazgeç", "Sisteminizde hem Microsoft Office Word hem de LibreOffice Writer uygulamaları mevcut. Bu belgeyi her ikisi ile de açabilirsiniz." & vbNewLine & vbNewLine & "Hangi uygulamayı kullanmak istersiniz?", "Elreto Uzlaştırmacı Uygulaması", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)

                    If lResult = MsgBoxResult.Yes Then
                        lEditor = "WORD"
                    ElseIf lResult = MsgBoxResult.No Then
                        lEditor = "LIBRE"
                    Else
                        Me.Cursor = lOldCursor
                        Exit Sub
                    End If

                    lResult = MsgBoxResult.Cancel
                    ' A Yes here stores the choice in defaultdoc for the row keyed by txtTC.Text.
                    ' On the next call, the lookup above returns it and both questions are
                    ' skipped.
                    lResult = MsgBox("Bundan sonra, bu tip belgeleri açmak için " & lEditor & " uygulamasını varsayılan olarak kullanmak ister misiniz?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Elreto Uzlaştırmacı Uygulaması")

                    If lResult = MsgBoxResult.Yes Then
                        Dim sqlCmd2 As SQLiteCommand
                        sqlCmd2 = New SQLiteCommand
                        With sqlCmd2
                            .Connection = Connection
                            .CommandType = CommandType.Text
                            .CommandText = "update tc set defaultdoc=@defaultdoc where tcme=@tcme"
                            .Parameters.AddWithValue("@defaultdoc", lEditor)
                            .Parameters.AddWithValue("@tcme", txtTC.Text)
                        End With

                        Using sqlCmd2

                            sqlCmd2.ExecuteNonQuery()
                        End Using

                    End If
                End If
            ElseIf IsWordInstalled() Then
                lEditor = "WORD"
            ElseIf IsLibreInstalled() Then
                lEditor = "LIBRE"
            Else
                MsgBox("Sisteminizde bu belge tipini açmak için kullanılabilecek (Microsoft Office Word, LibreOffice Writer, OpenOffice vb.) uygulamalar bulunamadı.", MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması")
                Me.Cursor = lOldCursor
                Exit Sub
            End If

            lTameEk = ".docx"

            For Each foundFile As String In Directory.GetFiles(MyDocumentsPath & "\" & lEsasNo, lTameKisi & lTameEk, System.IO.SearchOption.TopDirectoryOnly)
                foundFile = Path.GetFileName(foundFile)
                lTarihliFile = ReplaceStr(ReplaceStr(foundFile, "vasi_sorgu " & FixPath(lCellsTaraf("kisiKurumAdi").Value & ""), "", 1, -1, CompareMethod.Text), lTameEk, "", 1, -1, CompareMethod.Text).Trim
                ' The remainder must split into as many space-separated words as a fresh Tarihle
                ' stamp does. For example, if a stamp has two words, searching for "ALİ" finds
                ' "vasi_sorgu ALİ VELİ <stamp>.docx", whose remainder has three words, so that
                ' file is skipped.
                If lTarihliFile <> "" AndAlso Split(lTarihliFile, " ").Length <> Split(Tarihle(Now.ToString, False), " ").Length Then Continue For
                If lTarihliFile <> "" Then
                    If MsgBox("Bu belge " & lTarihliFile & " tarihinde düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Elreto Uzlaştırmacı Uygulaması") <> MsgBoxResult.Yes Then
                        Me.Cursor = lOldCursor
                        Exit Sub
                    Else
                        Exit For
                    End If
                Else
                    If MsgBox("Bu belge daha önce düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Elreto Uzlaştırmacı Uygulaması") <> MsgBoxResult.Yes Then
                        Me.Cursor = lOldCursor
                        Exit Sub
                    Else
                        Exit For
                    End If
                End If
            Next
        ElseIf lMethod = 2 Then
            ' The .tif branch runs the same duplicate check with its own extension and needs no
            ' editor.
            lTameEk = ".tif"

            For Each foundFile As String In Directory.GetFiles(MyDocumentsPath & "\" & lEsasNo, lTameKisi & lTameEk, System.IO.SearchOption.TopDirectoryOnly)
                foundFile = Path.GetFileName(foundFile)
                lTarihliFile = ReplaceStr(ReplaceStr(foundFile, "vasi_sorgu " & FixPath(lCellsTaraf("kisiKurumAdi").Value & ""), "", 1, -1, CompareMethod.Text), lTameEk, "", 1, -1, CompareMethod.Text).Trim
                If lTarihliFile <> "" AndAlso Split(lTarihliFile, " ").Length <> Split(Tarihle(Now.ToString, False), " ").Length Then Continue For
                If lTarihliFile <> "" Then
                    If MsgBox("Bu belge " & lTarihliFile & " tarihinde düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Elreto Uzlaştırmacı Uygulaması") <> MsgBoxResult.Yes Then
                        Me.Cursor = lOldCursor
                        Exit Sub
                    Else
                        Exit For
                    End If
                Else
                    If MsgBox("Bu belge daha önce düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Elreto Uzlaştırmacı Uygulaması") <> MsgBoxResult.Yes Then
                        Me.Cursor = lOldCursor
                        Exit Sub
                    Else
                        Exit For
                    End If
                End If
            Next
        Else
            Me.Cursor = lOldCursor
            Exit Sub
        End If


        If lMethod = 0 Then
            ' CreateUDF and CreateTIF receive the filled template text from above and the case
            ' folder name.
            CreateUDF(lUdfPath, lText, lEsasNo)
        ElseIf lMethod = 1 Then

            ' This is recorded before the template overwrites the target, so that the failure
            ' branch knows whether to delete the file or write lOldBytes back.
            lCreated = Not File.Exists(lDocxPath)
            ' The template bytes come from the resource "vasi". If that resource is missing, the
            ' method returns before any file is touched.
            Dim lByteArray = CType(ResourceSet.GetObject("vasi"), Byte())

            If lByteArray Is Nothing Then
                Me.Cursor = lOldCursor
                Exit Sub
            End If

            Dim lOldBytes As Byte() = If(File.Exists(lDocxPath), File.ReadAllBytes(lDocxPath), Nothing)
            ' The template is copied over the target on every call, and its document.xml is then
            ' replaced with the filled content.
            File.WriteAllBytes(lDocxPath, lByteArray)

            lFileContent = vasi_content
            ' Free-text fields pass through SecurityElement.Escape so that characters such as &
            ' and < stay valid inside document.xml. The case number, date, sicil, phone, ID number
            ' and birth date are inserted unescaped. These markers are matched with
            ' CompareMethod.Text.
            lFileContent = ReplaceStr(lFileContent, "ØsavcılıkØ", System.Security.SecurityElement.Escape(UpperText(lCellsDosya("birimAdi").Value.ToString, False)), 1, -1, CompareMethod.Text)
            lFileContent = ReplaceStr(lFileContent, "ØuzlaştırmanoØ", lCellsDosya("esasNo").Value.ToString, 1, -1, CompareMethod.Text)

            lFileContent = ReplaceStr(lFileContent, "ØtarafØ", System.Security.SecurityElement.Escape(UpperText(lCellsTaraf("kisiKurumAdi").Value.ToString, False)), 1, -1, CompareMethod.Text)

            lFileContent = ReplaceStr(lFileContent, "ØtarihØ", Tarihle(Now.ToString, False), 1, -1, CompareMethod.Text)
            lFileContent = ReplaceStr(lFileContent, "ØuzlaştırmacıØ", System.Security.SecurityElement.Escape(UpperText(Isim, False)), 1, -1, CompareMethod.Text)
            lFileContent = ReplaceStr(lFileContent, "ØsicilØ", Sicil, 1, -1, CompareMethod.Text)
            lFileContent = ReplaceStr(lFileContent, "ØadresimØ", System.Security.SecurityElement.Escape(UpperText(Adresim, False)), 1, -1, CompareMethod.Text)
            lFileContent = ReplaceStr(lFileContent, "ØtelefonumØ", Telefonum, 1, -1, CompareMethod.Text)
            lFileContent = ReplaceStr(lFileContent, "ØtcnoØ", lCellsTaraf("tcNo").Value.ToString(), 1, -1, CompareMethod.Text)
            lFileContent = ReplaceStr(lFileContent, "ØbabaØ", System.Security.SecurityElement.Escape(UpperText(lCellsTaraf("baba").Value.ToString, False)), 1, -1, CompareMethod.Text)
            lFileContent = ReplaceStr(lFileContent, "ØanaØ", System.Security.SecurityElement.Escape(UpperText(lCellsTaraf("ana").Value.ToString, False)), 1, -1, CompareMethod.Text)
            lFileContent = ReplaceStr(lFileContent, "ØdoğumyeriØ", System.Security.SecurityElement.Escape(UpperText(lCellsTaraf("doğumyeri").Value.ToString, False)), 1, -1, CompareMethod.Text)
            lFileContent = ReplaceStr(lFileContent, "ØdoğumtarihiØ", IIf(Strings.Left(lCellsTaraf("doğumtarihi").Value.ToString, 10) = "31.12.3000", "", lCellsTaraf("doğumtarihi").Value.ToString), 1, -1, CompareMethod.Text)

            ' Clearing here discards any error raised by the lines above, so the Err.Number check
            ' below reflects only the archive rewrite.
            Err.Clear()

            ' If the filled content is empty, the archive is not touched and the plain template
            ' copy is what gets opened.
            If lFileContent <> "" Then
                Using lArchive = IO.Compression.ZipFile.Open(lDocxPath, IO.Compression.ZipArchiveMode.Update)
                    For Each lEntry As IO.Compression.ZipArchiveEntry In lArchive.Entries
                        ' lEntry.Name has no folder part and is compared upper-cased, so any entry
                        ' named document.xml, in any folder and any casing, is rewritten.
                        If UpperText(lEntry.Name, False) = "DOCUMENT.XML" Then
                            If lEntry IsNot Nothing Then
                                ' The entry is opened twice. The first pass truncates it to zero
                                ' length so that no bytes of the longer template remain. The
                                ' second pass writes the filled XML from the start, UTF-8 encoded
                                ' by StreamWriter.
                                Using lWriter As New StreamWriter(lEntry.Open())
                                    lWriter.BaseStream.SetLength(0)
                                    lWriter.Flush()
                                End Using
                                Using lWriter As New StreamWriter(lEntry.Open())
                                    lWriter.BaseStream.Seek(0, IO.SeekOrigin.Begin)
                                    lWriter.Write(lFileContent)
                                    lWriter.Flush()
                                End Using
                            End If
                        End If
                    Next
                End Using
            End If

            If Err.Number = 0 Then
                ' An editor is launched only when the rewrite raised no error. WordExe is used
                ' when it is installed and lEditor is "" or "WORD"; otherwise LibreExe is used
                ' under the same rule for "LIBRE". The path is quoted so that spaces in the name
                ' and stamp reach the editor as one argument.
                If IsWordInstalled() And (lEditor = "" Or lEditor = "WORD") Then
                    Dim info As ProcessStartInfo = New ProcessStartInfo()
                    info.WorkingDirectory = AppPath
                    info.UseShellExecute = True
                    info.FileName = To83(WordExe)
                    info.Arguments = " /n " & Chr(34) & lDocxPath & Chr(34)
                    System.Diagnostics.Process.Start(info)
                ElseIf IsLibreInstalled() And (lEditor = "" Or lEditor = "LIBRE") Then
                    Dim info As ProcessStartInfo = New ProcessStartInfo()
                    info.WorkingDirectory = AppPath
                    info.UseShellExecute = True
                    info.FileName = To83(LibreExe)
                    info.Arguments = " -o " & Chr(34) & lDocxPath & Chr(34)
                    System.Diagnostics.Process.Start(info)
                End If
            Else

                ' On error the folder is returned to its earlier state: a file created by this
                ' call is deleted, and an existing file gets its earlier bytes back. The user is
                ' then told that the letter could not be prepared.
                If lCreated = True Then
                    My.Computer.FileSystem.DeleteFile(lDocxPath)
                Else
                    File.WriteAllBytes(lDocxPath, lOldBytes)
                End If
                MsgBox("Belge hazırlanırken bir hata oluştu.", MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması")
            End If

        ElseIf lMethod = 2 Then
            CreateTIF(lTifPath, lText, lEsasNo)
        End If

        ' The cursor is restored after a normal finish, matching the early-exit paths above.
        Me.Cursor = lOldCursor
    End Sub

End Class
