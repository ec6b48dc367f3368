' Builds a "tutanak" document for one row of the DosyaList grid. It fills placeholders from that
' row and from the Isim and Sicil values, then either passes a marked-up template to CreateUDF or
' writes an embedded .docx and opens it in Word or LibreOffice. The document goes into a per-case
' folder under MyDocumentsPath, and the user is asked to confirm first if a document of the same
' type already exists there. On Error Resume Next lets failing statements be skipped, and every
' early exit jumps to the Son label so the saved cursor is always restored.
Imports System.Data.SQLite
Imports System.IO
Imports System.IO.Compression

Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' lRowDosya is 1-based; for example, a value of 3 reads grid row index 2. lMethod selects the
    ''' branch: 0 is UDF, 1 is docx, 2 runs only the existing .tif check, and any other value exits
    ''' straight away.
    ''' </summary>
    Private Sub InitTutanak(ByVal lRowDosya As Long, Optional ByVal lMethod As Integer = 1)
        ' lMethod = 0 (xml olarak oluştur)
        ' lMethod = 1 (word/libre office olarak oluştur)
        On Error Resume Next
        ' The cursor is saved here so that Son can restore it on every exit path, including the
        ' GoTo jumps.
        Dim lCursor As Cursor
        lCursor = Me.Cursor
        Me.Cursor = Cursors.WaitCursor
        Dim lRow As DataGridViewCellCollection = DosyaList.ListObject.Rows(lRowDosya - 1).Cells
        ' esasNo becomes a folder name, so slashes are changed to dashes; for example, "12/345"
        ' becomes the folder "12-345".
        Dim lEsasNo = ReplaceStr(lRow("esasNo").Value, "/", "-", 1, -1, CompareMethod.Text)
        ' Both folders are created before Directory.GetFiles runs below, because that call needs
        ' the case folder to exist. CreateDirectory makes no change when the folder is already
        ' there.
        My.Computer.FileSystem.CreateDirectory(MyDocumentsPath)
        My.Computer.FileSystem.CreateDirectory(MyDocumentsPath & "\" & lEsasNo)
        ' The three paths share the base "tutanak", two spaces and a timestamp from Tarihle,
        ' differing only in extension. The "tutanak *" pattern below matches names built this way.
        Dim lUDFFileName As String = MyDocumentsPath & "\" & lEsasNo & "\tutanak " & " " & Tarihle(Now().ToString, False) & ".udf"
        Dim lDocFileName As String = MyDocumentsPath & "\" & lEsasNo & "\tutanak " & " " & Tarihle(Now().ToString, False) & ".docx"
        Dim lTifFileName As String = MyDocumentsPath & "\" & lEsasNo & "\tutanak " & " " & Tarihle(Now().ToString, False) & ".tif"
        ' Square-bracket placeholders in this markup are filled in below; the result is used only
        ' by the UDF branch.
        Dim lTemplate = "<paragraph Alignment=""1""><structure>T.C.<bold=""true""></structure></paragraph>" & vbCrLf & "<paragraph Alignment=""1""><structure>[savcılık]<bold=""true""></structure></paragraph>" & vbCrLf & "<paragraph Alignment=""1""><structure>UZLAŞTIRMA BÜROSU<bold=""true""></structure></paragraph>" & vbCrLf & vbCrLf & "<paragraph Alignment=""0"" TabSet=""123.0:0:0"" Hanging=""150.0"">Uzlaştırma No" & vbTab & ": [uzlaştırmano]</paragraph>" & vbCrLf & "<paragraph Alignment=""0"" TabSet=""123.0:0:0"" Hanging=""150.0"">Görevlendirme Tarihi" & vbTab & ": [görevtarihi]</paragraph>" & vbCrLf & vbCrLf & "<paragraph Alignment=""1""><structure>TUTANAKTIR<bold=""true""></structure></paragraph>" & vbCrLf & vbCrLf & vbCrLf & "<paragraph Alignment=""3"" FirstLineIndent=""35.0"">[tarih]</paragraph>" & vbCrLf & vbCrLf & vbCrLf & vbCrLf & vbCrLf & "<paragraph Alignment=""1"" FirstLineIndent=""170.0"">[uzlaştırmacı]</paragraph>" & vbCrLf & "<paragraph Alignment=""1"" FirstLineIndent=""170.0"">[sicil]</paragraph>" & vbCrLf & "<paragraph Alignment=""1"" FirstLineIndent=""170.0"">Uzlaştırmacı</paragraph>"
        Dim lSavcilikGecici(-1) As String
        Dim lSavcilikKodlar(-1) As String
        lTemplate = ReplaceStr(lTemplate, "[savcılık]", UpperText(lRow("birimAdi").Value.ToString, False), 1, -1, CompareMethod.Binary)
        lTemplate = ReplaceStr(lTemplate, "[uzlaştırmano]", lRow("esasNo").Value.ToString, 1, -1, CompareMethod.Binary)
        ' A stored date beginning with 31.12.3000 means no assignment date, so an empty string is
        ' passed to Tarihle instead.
        lTemplate = ReplaceStr(lTemplate, "[görevtarihi]", Tarihle(IIf(Strings.Left(lRow("gorevlendirmeTarihi").Value.ToString, 10) = "31.12.3000", "", lRow("gorevlendirmeTarihi").Value.ToString), False), 1, -1, CompareMethod.Binary)
        lTemplate = ReplaceStr(lTemplate, "[tarih]", Tarihle(Now().ToString, False), 1, -1, CompareMethod.Binary)
        lTemplate = ReplaceStr(lTemplate, "[uzlaştırmacı]", UpperText(Isim, False), 1, -1, CompareMethod.Binary)
        lTemplate = ReplaceStr(lTemplate, "[sicil]", Sicil, 1, -1, CompareMethod.Binary)
        ' This wildcard pattern is combined with the branch's extension to find earlier documents
        ' of the same type in the case folder.
        Dim lStr As String = "tutanak *"
        Dim lWhichApp
        If lMethod = 0 Then
            Dim lUzanti = ".udf"
            ' The loop exists only to prompt: the first match asks the user, Yes leaves the loop
            ' so no more prompts appear, and No aborts through Son. At most one question is ever
            ' shown.
            For Each lFile As String In System.IO.Directory.GetFiles(MyDocumentsPath & "\" & lEsasNo, lStr & lUzanti, System.IO.SearchOption.TopDirectoryOnly)
                Dim lTitle As String = System.IO.Path.GetFileName(lFile)
                ' Removing "tutanak" and the extension and trimming leaves the date part; for
                ' example, "tutanak  X.udf" gives "X". An empty result falls back to the generic
                ' message.
                Dim lBelgeTarih As String = ReplaceStr(ReplaceStr(lTitle, "tutanak", "", 1, -1, CompareMethod.Text), lUzanti, "", 1, -1, CompareMethod.Text).Trim
                If lBelgeTarih <> "" Then
                    If MsgBox("Bu belge " & lBelgeTarih & " tarihinde düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Elreto Uzlaştırmacı Uygulaması") = MsgBoxResult.Yes Then
                        Exit For
                    Else
                        GoTo Son
                    End If
                Else
                    If MsgBox("Bu belge daha önce düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Elreto Uzlaştırmacı Uygulaması") = MsgBoxResult.Yes Then
                        Exit For
                    Else
                        GoTo Son
                    End If
                End If
            Next
        ElseIf lMethod = 1 Then
            lWhichApp = ""
            ' Only when both editors are present is the stored per-user preference, keyed by
            ' txtTC.Text, consulted.
            If IsWordInstalled() And IsLibreInstalled() Then
                lWhichApp = ""
                Using lCmd As New SQLiteCommand
                    lCmd.Connection = Connection
                    lCmd.CommandType = CommandType.Text
                    ' The subquery with ifnull yields '' when no row matches tcme. If tc has no
                    ' rows at all, ExecuteScalar returns Nothing, which VB string comparison
                    ' treats as equal to "".
                    lCmd.CommandText = "SELECT ifnull((select defaultdoc from tc where tcme=@tcme),'') AS defaultdoc FROM tc LIMIT 1"
                    lCmd.Parameters.AddWithValue("@tcme", txtTC.Text)
                    lWhichApp = lCmd.ExecuteScalar()
                End Using
                If lWhichApp = "" Then
                    Dim lResp = MsgBoxResult.Cancel
                    ' A Yes result maps to WORD and No to LIBRE; any other result cancels the
                    ' whole operation.
                    lResp = MessageBoxEx("WORD|LIBRE|Vazgeç", "Sisteminizde hem Microsoft Office Word hem de LibreOffice Writer uygulamaları mevcut. Bu belgeyi her ikisi ile de açabilirsiniz." & vbCrLf & vbCrLf & "Hangi uygulamayı kullanmak istersiniz?", "Elreto Uzlaştırmacı Uygulaması", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                    If lResp = MsgBoxResult.Yes Then
                        lWhichApp = "WORD"
                    ElseIf lResp = MsgBoxResult.No Then
                        lWhichApp = "LIBRE"
                    Else
                        GoTo Son
                    End If
                    lResp = MsgBoxResult.Cancel
                    ' Answering Yes stores the choice for this tcme. If no tc row has that tcme,
                    ' the UPDATE changes nothing and the question returns next time.
                    lResp = MsgBox("Bundan sonra, bu tip belgeleri açmak için " & lWhichApp & " uygulamasını varsayılan olarak kullanmak ister misiniz?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Elreto Uzlaştırmacı Uygulaması")
                    If lResp = MsgBoxResult.Yes Then
                        Using lCmd As New SQLiteCommand
                            lCmd.Connection = Connection
                            lCmd.CommandType = CommandType.Text
                            lCmd.CommandText = "update tc set defaultdoc=@defaultdoc where tcme=@tcme"
                            lCmd.Parameters.AddWithValue("@defaultdoc", lWhichApp)
                            lCmd.Parameters.AddWithValue("@tcme", txtTC.Text)
                            lCmd.ExecuteNonQuery()
                        End Using
                    End If
                End If
            Else
                ' With at most one editor installed, the installed one is used; with neither, the
                ' user is told and the method exits.
                If IsWordInstalled() Then
                    lWhichApp = "WORD"
                ElseIf IsLibreInstalled() Then
                    lWhichApp = "LIBRE"
                Else
                    MsgBox("Sisteminizde bu belge tipini açmak için kullanılabilecek (Microsoft Office Word, LibreOffice Writer, OpenOffice vb.) uygulamalar bulunamadı.", MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması")
                    GoTo Son
                End If
            End If
            ' This is the same existing-document check as the UDF branch, applied to .docx files.
            Dim lUzanti = ".docx"
            For Each lFile As String In System.IO.Directory.GetFiles(MyDocumentsPath & "\" & lEsasNo, lStr & lUzanti, System.IO.SearchOption.TopDirectoryOnly)
                Dim lTitle As String = System.IO.Path.GetFileName(lFile)
                Dim lBelgeTarih As String = ReplaceStr(ReplaceStr(lTitle, "tutanak", "", 1, -1, CompareMethod.Text), lUzanti, "", 1, -1, CompareMethod.Text).Trim
                If lBelgeTarih <> "" Then
                    If MsgBox("Bu belge " & lBelgeTarih & " tarihinde düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Elreto Uzlaştırmacı Uygulaması") = MsgBoxResult.Yes Then
                        Exit For
                    Else
                        GoTo Son
                    End If
                Else
                    If MsgBox("Bu belge daha önce düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Elreto Uzlaştırmacı Uygulaması") = MsgBoxResult.Yes Then
                        Exit For
                    Else
                        GoTo Son
                    End If
                End If
            Next
        ElseIf lMethod = 2 Then
            ' For lMethod 2 only this existing-.tif confirmation runs, using the same rules as the
            ' other branches.
            Dim lUzanti = ".tif"
            For Each lFile As String In System.IO.Directory.GetFiles(MyDocumentsPath & "\" & lEsasNo, lStr & lUzanti, System.IO.SearchOption.TopDirectoryOnly)
                Dim lTitle As String = System.IO.Path.GetFileName(lFile)
                Dim lBelgeTarih As String = ReplaceStr(ReplaceStr(lTitle, "tutanak", "", 1, -1, CompareMethod.Text), lUzanti, "", 1, -1, CompareMethod.Text).Trim
                If lBelgeTarih <> "" Then
                    If MsgBox("Bu belge " & lBelgeTarih & " tarihinde düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Elreto Uzlaştırmacı Uygulaması") = MsgBoxResult.Yes Then
                        Exit For
                    Else
                        GoTo Son
                    End If
                Else
                    If MsgBox("Bu belge daha önce düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Elreto Uzlaştırmacı Uygulaması") = MsgBoxResult.Yes Then
                        Exit For
                    Else
                        GoTo Son
                    End If
                End If
            Next
        Else
            GoTo Son
        End If
        If lMethod = 0 Then
            ' lEsasNo is passed along with the output path and the filled template.
            CreateUDF(lUDFFileName, lTemplate, lEsasNo)
        ElseIf lMethod = 1 Then
            Dim lEmbeddedDosya As Byte()
            ' Failure cleanup below deletes the file only when this call created it, so an
            ' existing document with the same name is left in place.
            Dim lDeleteFile As Boolean = Not File.Exists(lDocFileName)
            ' The embedded template bytes come from the "tutanak" resource. If the resource is
            ' missing, the method exits before anything is written.
            lEmbeddedDosya = CType(ResourceSet.GetObject("tutanak"), Byte())
            If lEmbeddedDosya Is Nothing Then GoTo Son
            File.WriteAllBytes(lDocFileName, lEmbeddedDosya)
            ' tutanak_content holds replacement document.xml text whose placeholders are wrapped
            ' in Ø. The unit name and the mediator name pass through SecurityElement.Escape so
            ' characters such as & or < cannot break the XML; the other values are inserted
            ' unescaped.
            Dim lDocContent As String = tutanak_content
            lDocContent = ReplaceStr(lDocContent, "ØsavcılıkØ", System.Security.SecurityElement.Escape(UpperText(lRow("birimAdi").Value.ToString, False)), 1, -1, CompareMethod.Text)
            lDocContent = ReplaceStr(lDocContent, "ØuzlaştırmanoØ", lRow("esasNo").Value.ToString, 1, -1, CompareMethod.Text)
            ' The same 31.12.3000 rule applies here: such a value becomes an empty date.
            lDocContent = ReplaceStr(lDocContent, "ØgörevtarihiØ", Tarihle(IIf(Strings.Left(lRow("gorevlendirmeTarihi").Value.ToString, 10) = "31.12.3000", "", lRow("gorevlendirmeTarihi").Value), False), 1, -1, CompareMethod.Text)
            lDocContent = ReplaceStr(lDocContent, "ØtarihØ", Tarihle(Now().ToString, False), 1, -1, CompareMethod.Text)
            lDocContent = ReplaceStr(lDocContent, "ØuzlaştırmacıØ", System.Security.SecurityElement.Escape(UpperText(Isim, False)), 1, -1, CompareMethod.Text)
            lDocContent = ReplaceStr(lDocContent, "ØsicilØ", Sicil, 1, -1, CompareMethod.Text)
            ' Clearing Err means the check further down sees only errors raised from here on,
            ' mainly from rewriting the zip.
            Err.Clear()
            If lDocContent <> "" Then
                ' A .docx is a zip archive. The entry whose bare name matches DOCUMENT.XML, in any
                ' case and any folder, is replaced.
                Using lFile As ZipArchive = ZipFile.Open(lDocFileName, ZipArchiveMode.Update)
                    For Each lFileEntry As ZipArchiveEntry In lFile.Entries
                        If UpperText(lFileEntry.Name, False) = "DOCUMENT.XML" Then
                            If Not lFileEntry Is Nothing Then
                                ' The entry is first truncated to zero length and then written
                                ' from the start. Without the truncation, content shorter than the
                                ' old XML would leave old bytes trailing at the end.
                                Using sw As StreamWriter = New StreamWriter(lFileEntry.Open())
                                    sw.BaseStream.SetLength(0)
                                    sw.Flush()
                                End Using
                                Using sw As StreamWriter = New StreamWriter(lFileEntry.Open())
                                    sw.BaseStream.Seek(0, SeekOrigin.Begin)
                                    sw.Write(lDocContent)
                                    sw.Flush()
                                End Using
                            End If
                        End If
                    Next
                End Using
            End If
            If Err.Number = 0 Then
                ' Word is launched when it is installed and the choice is empty or WORD; otherwise
                ' LibreOffice is launched under the same rule. lWhichApp holds WORD or LIBRE after
                ' any branch that reaches this point.
                If IsWordInstalled() And (lWhichApp = "" Or lWhichApp = "WORD") Then
                    Dim lProcInfo As New ProcessStartInfo
                    lProcInfo.WorkingDirectory = AppPath
                    lProcInfo.UseShellExecute = True
                    lProcInfo.FileName = To83(WordExe)
                    ' Word gets the /n switch followed by the document path in quotes, so paths
                    ' containing spaces stay one argument.
                    lProcInfo.Arguments = " /n " & Chr(34) & lDocFileName & Chr(34)
                    System.Diagnostics.Process.Start(lProcInfo)
                ElseIf IsLibreInstalled() And (lWhichApp = "" Or lWhichApp = "LIBRE") Then
                    Dim lProcInfo As New ProcessStartInfo
                    lProcInfo.WorkingDirectory = AppPath
                    lProcInfo.UseShellExecute = True
                    lProcInfo.FileName = To83(LibreExe)
                    ' LibreOffice gets -o followed by the quoted document path.
                    lProcInfo.Arguments = " -o " & Chr(34) & lDocFileName & Chr(34)
                    System.Diagnostics.Process.Start(lProcInfo)
                End If
            Else
                ' On error, the docx is removed only if it did not exist before this call, and
                ' then the user is told.
                If lDeleteFile = True Then My.Computer.FileSystem.DeleteFile(lDocFileName)
                MsgBox("Belge hazırlanırken bir hata oluştu.", MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması")
            End If

        End If
' Son is the single exit point; every GoTo lands here so the original cursor is put back.
Son:
        Me.Cursor = lCursor
    End Sub

End Class
