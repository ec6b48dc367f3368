' Builds an expense statement for one case row of the file list, in the format picked by lMethod:
' 0 writes a UDF file, 1 fills an embedded DOCX template, and 2 writes a TIF. The amount is asked
' for first. The case number, office name, user name and registry number then go into either the
' bracketed-placeholder text c1 (UDF and TIF) or the Ø-delimited XML in masraf_content (DOCX).
' Before writing, the case folder is checked for earlier expense files of the same format, and the
' user may stop there. For DOCX the method also chooses between Word and LibreOffice, can store
' that choice in the tc table, and opens the result. Control moves by GoTo labels, and every path
' after the cursor change ends at sonu.
Imports System.IO
Imports System.IO.Compression
Imports System.Linq
Imports System.Runtime.InteropServices.ComTypes
Imports System.Data.SQLite
Imports System.Web.HttpUtility
Imports Spire.Pdf

Imports Spire.Pdf.Annotations
Imports Spire.Pdf.Widget
Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' lRowDosya is a 1-based row number, turned into a 0-based index at the With line; leaving out
    ''' lMethod gives the DOCX path.
    ''' </summary>
    Private Sub InitMasraf(ByVal lRowDosya As Long, Optional ByVal lMethod As Integer = 1)
        ' Any failing statement is skipped and execution continues, so errors never leave this
        ' method; the DOCX step reads Err.Number to notice them.
        On Error Resume Next
        Dim fName As String, filter As String, fName1 As String, fName2 As String, fName3 As String
        Dim defaultDoc As String

        Dim masrafTutar As String
        ' FormatNumber gives two decimals, with separators from the current culture, e.g. 250
        ' becomes 250.00. On Cancel or non-numeric input the conversion fails and masrafTutar
        ' stays Nothing. VB compares Nothing equal to "", so the next line exits before the cursor
        ' is touched.
        masrafTutar = FormatNumber(InputBox("Dosya için yaptığınız toplam masraf miktarını belirtiniz.", "Elreto Uzlaştırmacı Uygulaması", ""), 2)
        If masrafTutar = "" Then Exit Sub
        Dim cursor As System.Windows.Forms.Cursor
        ' The current cursor is kept so that sonu can put it back.
        cursor = Me.Cursor
        Me.Cursor = Cursors.WaitCursor

        With DosyaList.ListObject.Rows(lRowDosya - 1).Cells

            ' The case number becomes the folder name, with slashes made path-safe, e.g. 12/34
            ' becomes 12-34.
            fName = ReplaceStr(.Item("esasNo").Value, "/", "-", 1, -1, CompareMethod.Text)

            ' Creates the documents folder and the per-case folder; an existing folder is left as
            ' is.
            My.Computer.FileSystem.CreateDirectory(MyDocumentsPath)
            My.Computer.FileSystem.CreateDirectory(MyDocumentsPath & "\" & fName)

            ' All three candidate names are masraf, two spaces and the Tarihle text, differing
            ' only in extension; the "masraf *" filter below depends on this prefix.
            fName1 = MyDocumentsPath & "\" & fName & "\masraf " & " " & Tarihle(Now.ToString, False) & ".udf"
            fName2 = MyDocumentsPath & "\" & fName & "\masraf " & " " & Tarihle(Now.ToString, False) & ".docx"
            fName3 = MyDocumentsPath & "\" & fName & "\masraf " & " " & Tarihle(Now.ToString, False) & ".tif"

            ' Markup template for the UDF and TIF outputs; each bracketed token is replaced below
            ' with the row's or user's values.
            Dim c1 As String = "<paragraph Alignment=""1""><structure>MASRAF BELGESİ<bold=""true"" underline=""true""></structure></paragraph>


<paragraph Alignment=""1""><structure>T.C.<bold=""true""></structure></paragraph>
<paragraph Alignment=""1""><structure>[savcılık]<bold=""true""></structure></paragraph>
<paragraph Alignment=""1""><structure>UZLAŞTIRMA BÜROSUNA<bold=""true""></structure></paragraph>


<paragraph Alignment=""3"" FirstLineIndent=""35.0"">Konu: [uzlaştırmano] Sayılı Dosya Masrafları.</paragraph>

<paragraph Alignment=""3"" FirstLineIndent=""35.0"">Uzlaştırmacı olarak görevlendirildiğim <structure>[uzlaştırmano]<bold=""true""></structure> sayılı dosyada, uzlaştırma süreci esnasında yapmış olduğum ve aşağıda masraf türü ile masraf gideri yazılı uzlaştırma giderlerimin Ceza Muhakemesinde Uzlaştırma Yönetmeliği'nin 38. maddesine göre uzlaştırmacı ücretine ilaveten ödenmesi için iş bu masraf belgesi düzenlenmiştir.</paragraph>

<paragraph Alignment=""3"" FirstLineIndent=""35.0"">Gereği arz olunur. [tarih]</paragraph>




<paragraph Alignment=""1"" FirstLineIndent=""170.0"">[uzlaştırmacı]</paragraph>
<paragraph Alignment=""1"" FirstLineIndent=""170.0"">[sicil]</paragraph>
<paragraph Alignment=""1"" FirstLineIndent=""170.0"">Uzlaştırmacı</paragraph>



<paragraph Alignment=""0""><structure>MASRAFLAR:<bold=""true"" underline=""true""></structure></paragraph>
<paragraph Alignment=""0"">Genel Masraflar: <structure>[masraf]<bold=""true""></structure> TL</paragraph>"

            Dim t1() As String = New String() {}
            Dim t2() As String = New String() {}

            ' Binary comparison makes each placeholder match exactly, case included.
            c1 = ReplaceStr(c1, "[savcılık]", UpperText(.Item("birimAdi").Value.ToString, False), 1, -1, CompareMethod.Binary)
            c1 = ReplaceStr(c1, "[uzlaştırmano]", .Item("esasNo").Value.ToString, 1, -1, CompareMethod.Binary)
            c1 = ReplaceStr(c1, "[tarih]", Tarihle(Now().ToString, False), 1, -1, CompareMethod.Binary)
            c1 = ReplaceStr(c1, "[uzlaştırmacı]", UpperText(Isim, False), 1, -1, CompareMethod.Binary)
            c1 = ReplaceStr(c1, "[sicil]", Sicil, 1, -1, CompareMethod.Binary)
            c1 = ReplaceStr(c1, "[masraf]", masrafTutar, 1, -1, CompareMethod.Binary)

            filter = "masraf *"
            Dim ext As String
            If lMethod = 0 Then
                ext = ".udf"
                ' Only the case folder itself is searched, not its subfolders.
                Dim DOSYALAR As String() = Directory.GetFiles(MyDocumentsPath & "\" & fName, filter & ext, SearchOption.TopDirectoryOnly)
                Dim val As String
                For Each DOSYA As String In DOSYALAR
                    Dim file As String = IO.Path.GetFileName(DOSYA)
                    ' Removing "masraf" and the extension leaves the date part, e.g. "masraf
                    ' X.udf" gives X; if nothing is left, the generic question is asked instead.
                    val = ReplaceStr(ReplaceStr(file, "masraf", "", 1, -1, CompareMethod.Text), ext, "", 1, -1, CompareMethod.Text).Trim()
                    If val <> "" Then
                        If MsgBox("Bu belge " & val & " tarihinde düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Elreto Uzlaştırmacı Uygulaması") <> vbYes Then GoTo sonu
                        ' Each branch leaves the loop after one prompt, so only the first matching
                        ' file is checked; with no match, control falls through to olustur.
                        GoTo olustur
                    Else
                        If MsgBox("Bu belge daha önce düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Elreto Uzlaştırmacı Uygulaması") <> vbYes Then GoTo sonu
                        GoTo olustur
                    End If
                Next
            ElseIf lMethod = 1 Then
                defaultDoc = ""

                If IsWordInstalled() And IsLibreInstalled() Then
                    ' hem word hem libre kurulmuş ise
                    ' Kullanıcıdan hangi uygulamayı kullanacağını öğrenmek için soralım
                    defaultDoc = ""
                    Dim cmdz As New SQLiteCommand
                    cmdz.Connection = Connection
                    cmdz.CommandType = CommandType.Text
                    ' The subquery returns the stored choice for this TC number, or '' through
                    ' ifnull when there is none; the outer SELECT over tc with LIMIT 1 just
                    ' supplies a single row.
                    cmdz.CommandText = "SELECT ifnull((select defaultdoc from tc where tcme=@tcme),'') AS defaultdoc FROM tc LIMIT 1"
                    cmdz.Parameters.AddWithValue("@tcme", txtTC.Text)
                    Using cmdz
                        defaultDoc = cmdz.ExecuteScalar()
                    End Using
                    If defaultDoc = "" Then
                        Dim result1 As Object = MsgBoxResult.Cancel
                        ' The three button labels map onto YesNoCancel: Yes means WORD, No means
                        ' LIBRE, and anything else stops without creating a file.
                        result1 = MessageBoxEx("WORD|LIBRE|Vazgeç", "Sisteminizde hem Microsoft Office Word hem de LibreOffice Writer uygulamaları mevcut. Bu belgeyi her ikisi ile de açabilirsiniz." & vbCrLf & vbCrLf & "Hangi uygulamayı kullanmak istersiniz?", "Elreto Uzlaştırmacı Uygulaması", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                        If result1 = MsgBoxResult.Yes Then
                            defaultDoc = "WORD"
                        ElseIf result1 = MsgBoxResult.No Then
                            defaultDoc = "LIBRE"
                        Else
                            GoTo sonu
                        End If
                        result1 = MsgBoxResult.Cancel
                        result1 = MsgBox("Bundan sonra, bu tip belgeleri açmak için " & defaultDoc & " uygulamasını varsayılan olarak kullanmak ister misiniz?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Elreto Uzlaştırmacı Uygulaması")
                        If result1 = MsgBoxResult.Yes Then
                            Dim cmd As New SQLiteCommand
                            cmd.Connection = Connection
                            cmd.CommandType = CommandType.Text
                            ' The choice is saved only by updating an existing tc row for this TC
                            ' number; when no such row exists, nothing is stored.
                            cmd.CommandText = "update tc set defaultdoc=@defaultdoc where tcme=@tcme"
                            cmd.Parameters.AddWithValue("@defaultdoc", defaultDoc)
                            cmd.Parameters.AddWithValue("@tcme", txtTC.Text)
                            Using cmd
                                cmd.ExecuteNonQuery()
                            End Using
                        End If
                    End If
                Else
                    ' birisi kurulu
                    If IsWordInstalled() Then
                        ' Only one application, or none, is present; Word is picked when it is
                        ' installed.
                        defaultDoc = "WORD"
                    ElseIf IsLibreInstalled() Then
                        defaultDoc = "LIBRE"
                    Else
                        ' With no usable editor, no file is written.
                        MsgBox("Sisteminizde bu belge tipini açmak için kullanılabilecek (Microsoft Office Word, LibreOffice Writer, OpenOffice vb.) uygulamalar bulunamadı.", MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması")
                        GoTo sonu
                    End If
                End If


                ext = ".docx"
                Dim DOSYALAR As String() = Directory.GetFiles(MyDocumentsPath & "\" & fName, filter & ext, SearchOption.TopDirectoryOnly)
                Dim val As String
                For Each DOSYA As String In DOSYALAR
                    Dim file As String = IO.Path.GetFileName(DOSYA)
                    val = ReplaceStr(ReplaceStr(file, "masraf", "", 1, -1, CompareMethod.Text), ext, "", 1, -1, CompareMethod.Text).Trim()
                    If val <> "" Then
                        If MsgBox("Bu belge " & val & " tarihinde düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Elreto Uzlaştırmacı Uygulaması") <> vbYes Then GoTo sonu
                        GoTo skipb
                    Else
                        If MsgBox("Bu belge daha önce düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Elreto Uzlaştırmacı Uygulaması") <> vbYes Then GoTo sonu
                        GoTo skipb
                    End If
                Next
                ' No earlier DOCX was found, so the document is built directly.
                GoTo skipb

            ElseIf lMethod = 2 Then

                ext = ".tif"
                Dim DOSYALAR As String() = Directory.GetFiles(MyDocumentsPath & "\" & fName, filter & ext, SearchOption.TopDirectoryOnly)
                Dim val As String
                For Each DOSYA As String In DOSYALAR
                    Dim file As String = IO.Path.GetFileName(DOSYA)
                    val = ReplaceStr(ReplaceStr(file, "masraf", "", 1, -1, CompareMethod.Text), ext, "", 1, -1, CompareMethod.Text).Trim()
                    If val <> "" Then
                        If MsgBox("Bu belge " & val & " tarihinde düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Elreto Uzlaştırmacı Uygulaması") <> vbYes Then GoTo sonu
                        GoTo olustur1
                    Else
                        If MsgBox("Bu belge daha önce düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Elreto Uzlaştırmacı Uygulaması") <> vbYes Then GoTo sonu
                        GoTo olustur1
                    End If
                Next
                ' No earlier TIF was found, so the TIF is built directly.
                GoTo olustur1

            Else
                ' Any other lMethod value creates nothing.
                GoTo sonu
            End If
olustur:
            CreateUDF(fName1, c1, fName)
            GoTo sonu
skipb:
            Dim docxIsNew As Object
            ' Recorded before the template overwrites the path, so the error branch deletes only a
            ' file this call created.
            docxIsNew = Not (File.Exists(fName2))

            'HEDEF DOSYA
            Dim b() As Byte
            ' The embedded template supplies the DOCX package; without it nothing is written.
            b = ResourceSet.GetObject("masraf")
            If b Is Nothing Then GoTo sonu

            File.WriteAllBytes(fName2, b)

            Dim c6 As String

            ' masraf_content is the replacement document.xml text. Names and numbers pass through
            ' SecurityElement.Escape so XML special characters become entities, e.g. A & B becomes
            ' A &amp; B.
            c6 = masraf_content
            c6 = ReplaceStr(c6, "ØsavcılıkØ", System.Security.SecurityElement.Escape(UpperText(.Item("birimAdi").Value.ToString, False)), 1, -1, CompareMethod.Text)
            c6 = ReplaceStr(c6, "ØuzlaştırmanoØ", System.Security.SecurityElement.Escape(.Item("esasNo").Value.ToString), 1, -1, CompareMethod.Text)
            c6 = ReplaceStr(c6, "ØtarihØ", Tarihle(Now().ToString, False), 1, -1, CompareMethod.Text)
            c6 = ReplaceStr(c6, "ØuzlaştırmacıØ", System.Security.SecurityElement.Escape(UpperText(Isim, False)), 1, -1, CompareMethod.Text)
            c6 = ReplaceStr(c6, "ØsicilØ", System.Security.SecurityElement.Escape(Sicil), 1, -1, CompareMethod.Text)
            c6 = ReplaceStr(c6, "ØmasrafØ", masrafTutar, 1, -1, CompareMethod.Text)

            ' Clearing here means the Err.Number check after the archive step reflects only
            ' failures from that step onward.
            Err.Clear()
            If c6 <> "" Then
                Using archive As ZipArchive = ZipFile.Open(fName2, ZipArchiveMode.Update)
                    For Each entry As ZipArchiveEntry In archive.Entries
                        ' Matches the main body part by file name in any folder and ignoring case,
                        ' e.g. word/document.xml.
                        If UpperText(entry.Name, False) = "DOCUMENT.XML" Then
                            If Not (entry Is Nothing) Then
                                Using writer As New StreamWriter(entry.Open())
                                    ' The entry is emptied first so that a shorter new body leaves
                                    ' no old trailing bytes; it is then reopened to write c6 from
                                    ' position 0.
                                    writer.BaseStream.SetLength(0)
                                    writer.Flush()
                                End Using
                                Using writer As New StreamWriter(entry.Open())
                                    writer.BaseStream.Seek(0, SeekOrigin.Begin)
                                    writer.Write(c6)
                                    writer.Flush()
                                End Using
                            End If
                        End If
                    Next
                End Using
            End If
            If Err.Number = 0 Then
                ' Word is tried first when it is the chosen or unset default; LibreOffice runs
                ' only when that test fails and it is the chosen or unset default.
                If IsWordInstalled() And (defaultDoc = "" Or defaultDoc = "WORD") Then
                    Dim startInfo = New ProcessStartInfo() With {
                        .WorkingDirectory = AppPath,
                        .UseShellExecute = True,
                        .FileName = To83(WordExe),
                        .Arguments = " /n """ & fName2 & """"
                    }
                    System.Diagnostics.Process.Start(startInfo)
                    GoTo sonu
                ElseIf IsLibreInstalled() And (defaultDoc = "" Or defaultDoc = "LIBRE") Then
                    Dim startInfo = New ProcessStartInfo() With {
                        .WorkingDirectory = AppPath,
                        .UseShellExecute = True,
                        .FileName = To83(LibreExe),
                        .Arguments = " -o """ & fName2 & """"
                    }
                    System.Diagnostics.Process.Start(startInfo)
                End If
            Else
                ' The path existed before this call only when docxIsNew is False, so an older
                ' document is never deleted.
                If docxIsNew = True Then My.Computer.FileSystem.DeleteFile(fName2)
                MsgBox("Belge hazırlanırken bir hata oluştu.", MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması")
            End If

            GoTo sonu

olustur1:  ' TIF belge oluştur

            ' The TIF is built from the same filled c1 text as the UDF.
            CreateTIF(fName3, c1, fName)


        End With
sonu:
        ' Every path after the wait cursor was set ends here, so the saved cursor is restored.
        Me.Cursor = cursor
    End Sub

End Class
