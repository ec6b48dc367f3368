' Builds a Turkish-language letter to the prosecution's mediation office asking that forms be sent
' to a penal institution, filling it from the selected case and party rows. It produces one of
' three outputs depending on lMethod: a UDF file from inline markup, a DOCX from an embedded
' template, or a TIF. The case number becomes the folder under MyDocumentsPath, and the party name
' plus the current date become the file name. Before writing, it warns if a matching file already
' exists. For DOCX it also picks Word or LibreOffice, stores that choice per user in SQLite if
' asked, and then opens the result.
#Region "Imports"

Imports System.Data.SQLite
Imports System.IO
Imports System.IO.Compression

#End Region


Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

#Region "Form Inits"
    ''' <summary>
    ''' lRowDosya and lRowTaraf are 1-based grid row numbers, so 1 selects Rows(0). lMethod is 0 for
    ''' UDF, 1 for DOCX and 2 for TIF; any other value ends at Finish and writes nothing.
    ''' </summary>
    Private Sub InitCezaevi(lRowDosya As Long, lRowTaraf As Long, Optional lMethod As Integer = 1)
        ' Errors do not stop the method: each failing statement is skipped and execution
        ' continues, and the DOCX branch later reads Err.Number to decide whether the write
        ' succeeded.
        On Error Resume Next

        Dim c As Object : Dim i As Object : Dim l As Object : Dim o As Object : Dim s As Object : Dim x As Object : Dim y As Object : Dim p As Object
        Dim bg As Object : Dim by As Object

        Dim cRowDosya As System.Windows.Forms.DataGridViewCellCollection : Dim cRowTaraf As System.Windows.Forms.DataGridViewCellCollection

        ' The caller's cursor is saved so that Finish can restore it on every exit path, including
        ' the early GoTo jumps.
        Dim cCursor As Cursor = Me.Cursor
        Cursor = Cursors.WaitCursor

        cRowDosya = Me.DosyaList.ListObject.Rows(lRowDosya - 1).Cells
        cRowTaraf = Me.TarafList.ListObject.Rows(lRowTaraf - 1).Cells

        ' Slashes are not allowed in folder names, so a case number such as "12/345" becomes the
        ' folder "12-345".
        c = ReplaceStr(cRowDosya.Item("esasNo").Value, "/", "-", 1, -1, CompareMethod.Text)
        My.Computer.FileSystem.CreateDirectory(MyDocumentsPath)
        My.Computer.FileSystem.CreateDirectory(MyDocumentsPath & "\" & c)

        ' All three paths are built once, from the same Now value, so they differ only by
        ' extension; the existence checks below match these names by prefix.
        Dim filename As String = MyDocumentsPath & "\" & c & "\cezaevi " & FixPath(cRowTaraf.Item("kisiKurumAdi").Value & "") & " " & Tarihle(Now.ToString(), False) & ".udf"
        Dim filenameword As String = MyDocumentsPath & "\" & c & "\cezaevi " & FixPath(cRowTaraf.Item("kisiKurumAdi").Value & "") & " " & Tarihle(Now.ToString(), False) & ".docx"
        Dim filenametif As String = MyDocumentsPath & "\" & c & "\cezaevi " & FixPath(cRowTaraf.Item("kisiKurumAdi").Value & "") & " " & Tarihle(Now.ToString(), False) & ".tif"

        ' The cezaevi field holds segments separated by "<#>". Segment 0 fills [cezaevi] and
        ' segment 2 fills [hükümlü]. Each variable is set to "" first, so if the split yields too
        ' few segments, the skipped assignment leaves the placeholder empty.
        i = ""
        i = UpperText(Split(cRowTaraf.Item("cezaevi").Value.ToString(), "<#>")(0), False)

        l = ""
        l = UpperText(Split(cRowTaraf.Item("cezaevi").Value.ToString(), "<#>")(2), False)

        ' Inline markup for the UDF and TIF outputs. Bracketed tokens are placeholders that the
        ' ReplaceStr calls below fill in, and [uzlaştırmano] and [taraf] each appear more than
        ' once.
        o = "<paragraph Alignment=""1""><structure>T.C.<bold=""true""></structure></paragraph>
<paragraph Alignment=""1""><structure>[savcılık]<bold=""true""></structure></paragraph>
<paragraph Alignment=""1""><structure>UZLAŞTIRMA BÜROSUNA<bold=""true""></structure></paragraph>


<paragraph Alignment=""3"" FirstLineIndent=""35.0"">Konu: [uzlaştırmano] Sayılı Dosya Ceza İnfaz kurumuna Gönderme.</paragraph>

<paragraph Alignment=""3"" FirstLineIndent=""35.0"">Cumhuriyet Başsavcılığınızın <structure>[uzlaştırmano]<bold=""true""></structure> Uzlaştırma sayılı dosyasında uzlaştırmacı olarak görevlendirildim. Dosyada taraf olarak bulunan aşağıda açık kimlik bilgileri yazılı <structure>[taraf]<bold=""true""></structure> halen <structure>[cezaevi]<bold=""true""></structure>’nda <structure>[hükümlü]<bold=""true""></structure> olarak bulunduğu anlaşılmış olup, dilekçemin ekinde bulunan Uzlaşma Teklif Formunun / Uzlaştırma Raporunun imzalatılması için ilgili Ceza İnfaz Kurumu’na gönderilmesi hususunda;</paragraph>

<paragraph Alignment=""3"" FirstLineIndent=""35.0"">Gereği arz olunur. [tarih]</paragraph>




<paragraph Alignment=""1"" FirstLineIndent=""170.0"">[uzlaştırmacı]</paragraph>
<paragraph Alignment=""1"" FirstLineIndent=""170.0"">[sicil]</paragraph>
<paragraph Alignment=""1"" FirstLineIndent=""170.0"">Uzlaştırmacı</paragraph>



<paragraph Alignment=""0""><structure>Uzlaştırmacı İrtibat Bilgisi:<bold=""true""></structure></paragraph>
<paragraph Alignment=""0"">[adresim]</paragraph>
<paragraph Alignment=""0"">[telefonum]</paragraph>

<paragraph Alignment=""0""><structure>Eki:<bold=""true""></structure></paragraph>
<paragraph Alignment=""0"">Uzlaşma Teklif Formu, Uzlaştırma Raporu</paragraph>


<paragraph Alignment=""0""><structure>KİMLİK BİLGİLERİ:<bold=""true"" underline=""true""></structure></paragraph>

<paragraph Alignment=""0"" TabSet=""145.0:0:0"" Hanging=""150.0"">T.C. Kimlik No	: [tcno]</paragraph>
<paragraph Alignment=""0"" TabSet=""145.0:0:0"" Hanging=""150.0"">Adı Soyadı	: [taraf]</paragraph>
<paragraph Alignment=""0"" TabSet=""145.0:0:0"" Hanging=""150.0"">Baba Adı	: [baba]</paragraph>
<paragraph Alignment=""0"" TabSet=""145.0:0:0"" Hanging=""150.0"">Anne Adı	: [ana]</paragraph>
<paragraph Alignment=""0"" TabSet=""145.0:0:0"" Hanging=""150.0"">Doğum Yeri ve Tarihi	: [doğumyeri] - [doğumtarihi]</paragraph>"

        ' Text values are passed through UpperText, while case number, registry number, phone and
        ' ID number are inserted as stored.
        o = ReplaceStr(o, "[savcılık]", UpperText(cRowDosya.Item("birimAdi").Value.ToString(), False), 1, -1, CompareMethod.Binary)
        o = ReplaceStr(o, "[uzlaştırmano]", cRowDosya.Item("esasNo").Value.ToString(), 1, -1, CompareMethod.Binary)
        o = ReplaceStr(o, "[taraf]", UpperText(cRowTaraf.Item("kisikurumAdi").Value.ToString(), False), 1, -1, CompareMethod.Binary)
        o = ReplaceStr(o, "[cezaevi]", i, 1, -1, CompareMethod.Binary)
        o = ReplaceStr(o, "[hükümlü]", l, 1, -1, CompareMethod.Binary)
        o = ReplaceStr(o, "[tarih]", Tarihle(Now.ToString(), False), 1, -1, CompareMethod.Binary)
        o = ReplaceStr(o, "[uzlaştırmacı]", UpperText(Isim, False), 1, -1, CompareMethod.Binary)
        o = ReplaceStr(o, "[sicil]", Sicil, 1, -1, CompareMethod.Binary)
        o = ReplaceStr(o, "[adresim]", UpperText(Adresim, False), 1, -1, CompareMethod.Binary)
        o = ReplaceStr(o, "[telefonum]", Telefonum, 1, -1, CompareMethod.Binary)
        o = ReplaceStr(o, "[tcno]", cRowTaraf.Item("tcno").Value.ToString(), 1, -1, CompareMethod.Binary)
        o = ReplaceStr(o, "[baba]", UpperText(cRowTaraf.Item("baba").Value.ToString(), False), 1, -1, CompareMethod.Binary)
        o = ReplaceStr(o, "[ana]", UpperText(cRowTaraf.Item("ana").Value.ToString(), False), 1, -1, CompareMethod.Binary)
        o = ReplaceStr(o, "[doğumyeri]", UpperText(cRowTaraf.Item("doğumyeri").Value.ToString(), False), 1, -1, CompareMethod.Binary)
        ' A birth date whose first ten characters are "31.12.3000" is replaced by an empty string,
        ' so that value never appears in the letter.
        o = ReplaceStr(o, "[doğumtarihi]", IIf(Strings.Left(cRowTaraf.Item("doğumtarihi").Value.ToString(), 10) = "31.12.3000", "", cRowTaraf.Item("doğumtarihi").Value.ToString()), 1, -1, CompareMethod.Binary)

        ' The trailing "*" makes the pattern match any file for this party regardless of the date
        ' suffix. For example, "cezaevi ALİ*.docx" also matches files for a party named "ALİ
        ' VELİ".
        s = "cezaevi " & FixPath(cRowTaraf.Item("kisiKurumAdi").Value & "") & "*"

        If lMethod = 0 Then
            x = ".udf"
            ' Only the case folder itself is searched, not its subfolders.
            Dim UDF As String() = Directory.GetFiles(MyDocumentsPath & "\" & c, s & x, SearchOption.TopDirectoryOnly)
            For Each UDFfile In UDF
                UDFfile = System.IO.Path.GetFileName(UDFfile)
                ' Stripping the prefix and extension leaves the date part of the name. For
                ' "cezaevi ALİ 01.02.2020.udf" it leaves "01.02.2020", and for "cezaevi ALİ.udf"
                ' it leaves "".
                y = ReplaceStr(ReplaceStr(UDFfile, "cezaevi " & FixPath(cRowTaraf.Item("kisiKurumAdi").Value & ""), "", 1, -1, CompareMethod.Text), x, "", 1, -1, CompareMethod.Text).Trim()
                ' A remainder that is not a date means the file belongs to another party whose
                ' name merely starts with this one, so that file is skipped.
                If y <> "" AndAlso Not IsDate(y) Then Continue For
                If y <> "" Then
                    ' If the user declines, the method jumps to Finish and writes nothing.
                    If MsgBox("Bu belge " & y & " tarihinde düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Elreto Uzlaştırmacı Uygulaması") <> MsgBoxResult.Yes Then GoTo Finish
                Else
                    If MsgBox("Bu belge daha önce düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Elreto Uzlaştırmacı Uygulaması") <> MsgBoxResult.Yes Then GoTo Finish
                End If
                ' Only the first file that really belongs to this party triggers a prompt. After
                ' the user agrees once, the rest are not checked.
                Exit For
            Next
        ElseIf lMethod = 1 Then
            p = ""
            ' The saved preference is looked up only when both editors are present; with one
            ' editor, that editor is used without asking.
            If IsWordInstalled() And IsLibreInstalled() Then
                p = ""
                Dim query As SQLiteCommand
                query = New SQLiteCommand
                query.Connection = Connection
                query.CommandType = CommandType.Text
                ' The scalar subquery returns '' when no tc row has this tcme, and LIMIT 1 keeps
                ' the result to a single value. If tc has no rows at all, ExecuteScalar returns
                ' Nothing, which VB also treats as equal to "" below.
                query.CommandText = "SELECT ifnull((select defaultdoc from tc where tcme=@tcme),'') AS defaultdoc FROM tc LIMIT 1"
                query.Parameters.AddWithValue("@tcme", txtTC.Text)
                Using query
                    p = query.ExecuteScalar
                End Using
                If p = "" Then
                    bg = MsgBoxResult.Cancel
                    ' MessageBoxEx maps the three labels onto Yes, No and Cancel, so Yes selects
                    ' Word, No selects LibreOffice, and anything else cancels.
                    bg = MessageBoxEx("WORD|LIBRE|Vazgeç", "Sisteminizde hem Microsoft Office Word hem de LibreOffice Writer uygulamaları mevcut. Bu belgeyi her ikisi ile de açabilirsiniz." & vbCrLf & vbCrLf & "Hangi uygulamayı kullanmak istersiniz?", "Elreto Uzlaştırmacı Uygulaması", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                    If bg = MsgBoxResult.Yes Then
                        p = "WORD"
                    ElseIf bg = MsgBoxResult.No Then
                        p = "LIBRE"
                    Else
                        GoTo Finish
                    End If
                    bg = MsgBoxResult.Cancel
                    ' The choice is stored only if the user agrees. Otherwise it applies to this
                    ' document alone, and the question is asked again next time.
                    bg = MsgBox("Bundan sonra, bu tip belgeleri açmak için " & p & " uygulamasını varsayılan olarak kullanmak ister misiniz?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Elreto Uzlaştırmacı Uygulaması")

                    If bg = MsgBoxResult.Yes Then
                        Dim query2 As SQLiteCommand
                        query2 = New SQLiteCommand
                        query2.Connection = Connection
                        query2.CommandType = CommandType.Text
                        ' The update only changes an existing row for this tcme; it never inserts
                        ' one.
                        query2.CommandText = "update tc set defaultdoc=@defaultdoc where tcme=@tcme"
                        query2.Parameters.AddWithValue("@defaultdoc", CStr(p))
                        query2.Parameters.AddWithValue("@tcme", txtTC.Text)
                        Using query2
                            query2.ExecuteNonQuery()
                        End Using
                    End If

                End If

            ElseIf IsWordInstalled() Then
                p = "WORD"
            ElseIf IsLibreInstalled() Then
                p = "LIBRE"
            Else
                ' With no editor installed, no DOCX is written at all.
                MsgBox("Sisteminizde bu belge tipini açmak için kullanılabilecek (Microsoft Office Word, LibreOffice Writer, OpenOffice vb.) uygulamalar bulunamadı.", MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması")
                GoTo Finish
            End If

            ' This is the same existing-file check as the UDF branch, now applied to .docx files.
            x = ".docx"
            Dim DOCX As String() = Directory.GetFiles(MyDocumentsPath & "\" & c, s & x, SearchOption.TopDirectoryOnly)
            For Each DOCXfile In DOCX
                DOCXfile = System.IO.Path.GetFileName(DOCXfile)
                y = ReplaceStr(ReplaceStr(DOCXfile, "cezaevi " & FixPath(cRowTaraf.Item("kisiKurumAdi").Value & ""), "", 1, -1, CompareMethod.Text), x, "", 1, -1, CompareMethod.Text).Trim()
                If y <> "" AndAlso Not IsDate(y) Then Continue For
                If y <> "" Then
                    If MsgBox("Bu belge " & y & " tarihinde düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Elreto Uzlaştırmacı Uygulaması") <> MsgBoxResult.Yes Then GoTo Finish
                Else
                    If MsgBox("Bu belge daha önce düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Elreto Uzlaştırmacı Uygulaması") <> MsgBoxResult.Yes Then GoTo Finish
                End If
                Exit For
            Next
        ElseIf lMethod = 2 Then
            ' This is the same existing-file check again, applied to .tif files.
            x = ".tif"
            Dim TIF As String() = Directory.GetFiles(MyDocumentsPath & "\" & c, s & x, SearchOption.TopDirectoryOnly)
            For Each TIFfile In TIF
                TIFfile = System.IO.Path.GetFileName(TIFfile)
                y = ReplaceStr(ReplaceStr(TIFfile, "cezaevi " & FixPath(cRowTaraf.Item("kisiKurumAdi").Value & ""), "", 1, -1, CompareMethod.Text), x, "", 1, -1, CompareMethod.Text).Trim()
                If y <> "" AndAlso Not IsDate(y) Then Continue For
                If y <> "" Then
                    If MsgBox("Bu belge " & y & " tarihinde düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Elreto Uzlaştırmacı Uygulaması") <> MsgBoxResult.Yes Then GoTo Finish
                Else
                    If MsgBox("Bu belge daha önce düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Elreto Uzlaştırmacı Uygulaması") <> MsgBoxResult.Yes Then GoTo Finish
                End If
                Exit For
            Next
        Else
            GoTo Finish
        End If


        If lMethod = 0 Then
            CreateUDF(filename, o, c)
        ElseIf lMethod = 1 Then

            ' The flag records whether the DOCX existed before this call, so that the error path
            ' deletes only a file this run created.
            by = Not File.Exists(filenameword)
            ' The embedded "cezaevi" resource is the DOCX template. It is copied to disk first,
            ' and then its document.xml entry is rewritten in place.
            Dim bytes As Byte() = ResourceSet.GetObject("cezaevi")
            If bytes Is Nothing Then
                GoTo Finish
            End If
            File.WriteAllBytes(filenameword, bytes)

            ' cezaevi_content holds the document XML with placeholders delimited by Ø characters.
            ' Each value is escaped with SecurityElement.Escape so that characters such as & or <
            ' in names keep the XML valid.
            Dim strFileContent As String = cezaevi_content
            strFileContent = ReplaceStr(strFileContent, "ØsavcılıkØ", System.Security.SecurityElement.Escape(UpperText(cRowDosya.Item("birimAdi").Value.ToString(), False)), 1, -1, CompareMethod.Text)
            strFileContent = ReplaceStr(strFileContent, "ØuzlaştırmanoØ", System.Security.SecurityElement.Escape(cRowDosya.Item("esasNo").Value.ToString()), 1, -1, CompareMethod.Text)
            strFileContent = ReplaceStr(strFileContent, "ØtarafØ", System.Security.SecurityElement.Escape(UpperText(cRowTaraf.Item("kisiKurumAdi").Value.ToString(), False)), 1, -1, CompareMethod.Text)
            strFileContent = ReplaceStr(strFileContent, "ØcezaeviØ", System.Security.SecurityElement.Escape(i), 1, -1, CompareMethod.Text)
            strFileContent = ReplaceStr(strFileContent, "ØhükümlüØ", System.Security.SecurityElement.Escape(l), 1, -1, CompareMethod.Text)
            strFileContent = ReplaceStr(strFileContent, "ØtarihØ", System.Security.SecurityElement.Escape(Tarihle(Now.ToString(), False)), 1, -1, CompareMethod.Text)
            strFileContent = ReplaceStr(strFileContent, "ØuzlaştırmacıØ", System.Security.SecurityElement.Escape(UpperText(Isim, False)), 1, -1, CompareMethod.Text)
            strFileContent = ReplaceStr(strFileContent, "ØsicilØ", System.Security.SecurityElement.Escape(Sicil), 1, -1, CompareMethod.Text)
            strFileContent = ReplaceStr(strFileContent, "ØadresimØ", System.Security.SecurityElement.Escape(UpperText(Adresim, False)), 1, -1, CompareMethod.Text)
            strFileContent = ReplaceStr(strFileContent, "ØtelefonumØ", System.Security.SecurityElement.Escape(UpperText(Telefonum, False)), 1, -1, CompareMethod.Text)
            strFileContent = ReplaceStr(strFileContent, "ØtcnoØ", System.Security.SecurityElement.Escape(cRowTaraf.Item("tcno").Value.ToString()), 1, -1, CompareMethod.Text)
            strFileContent = ReplaceStr(strFileContent, "ØbabaØ", System.Security.SecurityElement.Escape(UpperText(cRowTaraf.Item("baba").Value.ToString(), False)), 1, -1, CompareMethod.Text)
            strFileContent = ReplaceStr(strFileContent, "ØanaØ", System.Security.SecurityElement.Escape(UpperText(cRowTaraf.Item("ana").Value.ToString(), False)), 1, -1, CompareMethod.Text)
            strFileContent = ReplaceStr(strFileContent, "ØdoğumyeriØ", System.Security.SecurityElement.Escape(UpperText(cRowTaraf.Item("doğumyeri").Value.ToString(), False)), 1, -1, CompareMethod.Text)
            strFileContent = ReplaceStr(strFileContent, "ØdoğumtarihiØ", System.Security.SecurityElement.Escape(IIf(Strings.Left(cRowTaraf.Item("doğumtarihi").Value.ToString(), 10) = "31.12.3000", "", cRowTaraf.Item("doğumtarihi").Value.ToString())), 1, -1, CompareMethod.Text)

            ' Errors raised while reading fields or filling placeholders are discarded here, so
            ' the check below reflects only the archive rewrite.
            Err.Clear()
            If strFileContent <> "" Then

                ' Update mode lets the existing entry be rewritten without rebuilding the whole
                ' archive.
                Using archive As Compression.ZipArchive = ZipFile.Open(filenameword, ZipArchiveMode.Update)
                    For Each entry As Compression.ZipArchiveEntry In archive.Entries
                        ' The entry name is compared after upper-casing, so "document.xml" matches
                        ' in any letter case.
                        If UpperText(entry.Name, False) = "DOCUMENT.XML" Then
                            If Not entry Is Nothing Then
                                ' The first stream only truncates the entry to zero length.
                                ' Without this, shorter new content would leave the tail of the
                                ' old XML behind and corrupt the document.
                                Using sw5 As New StreamWriter(entry.Open())
                                    sw5.BaseStream.SetLength(0)
                                    sw5.Flush()
                                End Using


                                ' A second stream then writes the filled XML from the start of the
                                ' now-empty entry.
                                Using sw As New StreamWriter(entry.Open())
                                    sw.BaseStream.Seek(0, SeekOrigin.Begin)
                                    sw.Write(strFileContent)
                                    sw.Flush()
                                End Using
                            End If
                        End If
                    Next

                End Using
            End If

            If Err.Number = 0 Then
                ' Word is used when it is installed and the choice is empty or WORD. Otherwise
                ' LibreOffice is used when it is installed and the choice is empty or LIBRE. Word
                ' receives /n, LibreOffice receives -o, and the path is quoted so that spaces
                ' survive.
                If IsWordInstalled() And (p = "" Or p = "WORD") Then
                    Dim psi As New ProcessStartInfo With {
                        .WorkingDirectory = AppPath,
                        .UseShellExecute = True,
                        .FileName = To83(WordExe),
                        .Arguments = " /n " & Chr(34) & filenameword & Chr(34)
                    }
                    System.Diagnostics.Process.Start(psi)
                ElseIf IsLibreInstalled() And (p = "" Or p = "LIBRE") Then
                    Dim psi As New ProcessStartInfo With {
                        .WorkingDirectory = AppPath,
                        .UseShellExecute = True,
                        .FileName = To83(LibreExe),
                        .Arguments = " -o " & Chr(34) & filenameword & Chr(34)
                    }
                    System.Diagnostics.Process.Start(psi)
                End If
            Else

                ' On failure, a file that existed before the call is left in place, but a newly
                ' created one is removed.
                If by = True Then My.Computer.FileSystem.DeleteFile(filenameword)
                MsgBox("Belge hazırlanırken bir hata oluştu.", MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması")
            End If


        ElseIf lMethod = 2 Then
            ' The TIF output is built from the same inline markup o as the UDF output.
            CreateTIF(filenametif, o, c)
        End If

' All exits, whether normal, cancelled or failed, pass through here to restore the saved cursor.
Finish:
        Cursor = cCursor
    End Sub

#End Region
End Class
