' Builds a handover document for one mediation file row and saves it in a per-case folder under
' MyDocumentsPath, as a .udf, a .tif or a .docx depending on lMethod. Row values fill placeholders
' in two kinds of template. Bracketed tags go into an inline paragraph markup string that is
' passed to CreateUDF or CreateTIF. Ø-delimited tags go into one of two document.xml strings,
' which are written into a .docx copied from the "tutanak" resource. Before anything is written,
' an existing file of the same kind in the case folder triggers a confirmation prompt. For the
' .docx, the editor is chosen from the installed ones or from a default stored in the SQLite tc
' table against the txtTC value, and the busy cursor is restored on every exit path.
Imports Elreto.InitModule
Imports Elreto.MainModule
Imports System.Data.SqlClient
Imports System.Data.SQLite
Imports System.Data.OleDb
Imports System.IO
Imports System.IO.Compression


Imports Spire.Pdf
Imports Spire.Doc
Imports System.Drawing
Imports System.Drawing.Printing
Imports OpenQA.Selenium
Imports System.Web


Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports Microsoft.Office.Interop.Word
Imports OpenQA.Selenium.Chrome
Imports OpenQA.Selenium.PhantomJS
Imports System.IO.Compression.ZipFile
Imports OpenQA.Selenium.Support.UI
Imports System.Net.WebRequestMethods

Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

#Region " Kayıtlar ve Uzlaştırma Doldurma Sihirbazı, Batch Yaz "

    ''' <summary>
    ''' lRowDosya is one-based: the With block reads row lRowDosya - 1, so 1 selects Rows(0).
    ''' lMethod 0 writes a .udf, 2 writes a .tif, and 1 writes a .docx and opens it. Any other value
    ''' fills the text and returns without writing anything. Under On Error Resume Next, a failing
    ''' statement is skipped and execution continues with the next one.
    ''' </summary>
    Private Sub InitTutanakTeslimMüzekkere(lRowDosya As Long, Optional lMethod As Integer = 1)
        'lRowDosya = Kayıt Seçilmediyse 0, Seçiliyse ROW Geliyor
        'lMethod = 0 Toplu / 1 Word Aç / 2 TIF Oluştur

        On Error Resume Next

        Dim SecCursor As Cursor

        ' The current cursor is kept so that each Exit Sub below, and the normal end, can put it
        ' back after the wait cursor.
        SecCursor = Me.Cursor
        Me.Cursor = Cursors.WaitCursor

        With Me.DosyaList.ListObject.Rows(lRowDosya - 1).Cells
            ' Slashes in the file number become dashes because the number names a folder; for
            ' example 12/34 gives the folder 12-34.
            Dim esasNo = ReplaceStr(.Item("esasNo").Value, "/", "-", 1, -1, CompareMethod.Text)

            ' The base folder is created first and then the case folder; CreateDirectory has no
            ' effect when the folder already exists.
            My.Computer.FileSystem.CreateDirectory(MyDocumentsPath)
            My.Computer.FileSystem.CreateDirectory(MyDocumentsPath & "\" & esasNo)

            Dim lSaveName, lSaveNameDocx, lTiffSaveName As String

            ' All three names share the prefix, two spaces and the Tarihle text for the current
            ' time, and differ only in extension; the prefix is what the Wildcard search below
            ' matches.
            lSaveName = MyDocumentsPath & "\" & esasNo & "\" & "tutanakteslimmüzekkere " & " " & Tarihle(Now.ToString, False) & ".udf"
            lSaveNameDocx = MyDocumentsPath & "\" & esasNo & "\" & "tutanakteslimmüzekkere " & " " & Tarihle(Now.ToString, False) & ".docx"
            lTiffSaveName = MyDocumentsPath & "\" & esasNo & "\" & "tutanakteslimmüzekkere " & " " & Tarihle(Now.ToString, False) & ".tif"

            ' This default label stays when raporSonuc is empty or outside 1 to 6; Val of an empty
            ' string is 0, so a null cell also keeps it. Example: a cell holding "3" selects
            ' OLUMSUZ.
            Dim lSonuc As Object = "SONUÇ"

            If Val(Convert.ToString(.Item("raporSonuc").Value)) = 1 Then lSonuc = "EDİMSİZ ve OLUMLU"
            If Val(Convert.ToString(.Item("raporSonuc").Value)) = 2 Then lSonuc = "EDİMLİ ve OLUMLU"
            If Val(Convert.ToString(.Item("raporSonuc").Value)) = 3 Then lSonuc = "OLUMSUZ"
            If Val(Convert.ToString(.Item("raporSonuc").Value)) = 4 Then lSonuc = "EDİMSİZ ve KISMİ OLUMLU"
            If Val(Convert.ToString(.Item("raporSonuc").Value)) = 5 Then lSonuc = "EDİMLİ ve KISMİ OLUMLU"
            If Val(Convert.ToString(.Item("raporSonuc").Value)) = 6 Then lSonuc = "TEKLİF AŞAMASINDA OLUMSUZ"

            ' Paragraph markup with square-bracket placeholders. This string is only handed to
            ' CreateUDF and CreateTIF (methods 0 and 2); the .docx path fills its own templates
            ' further down.
            Dim bTutanak As String = "<paragraph Alignment=""1""><structure>T.C.<bold=""true""></structure></paragraph>" & vbCrLf
            bTutanak = bTutanak & "<paragraph Alignment=""1""><structure>[savcılıkbaşlık]<bold=""true""></structure></paragraph>" & vbCrLf
            bTutanak = bTutanak & "<paragraph Alignment=""1""><structure>UZLAŞTIRMA BÜROSUNA<bold=""true""></structure></paragraph>" & vbCrLf & vbCrLf & vbCrLf
            bTutanak = bTutanak & "<paragraph Alignment=""0"" TabSet=""123.0:0:0"" Hanging=""150.0"">Uzlaştırma No" & vbTab & ": [uzlaştırmano]</paragraph>" & vbCrLf

            ' The prosecution number and court lines are added only when mahkeme is non-empty;
            ' otherwise the [esas] and [mahkeme] tags never appear, and their replacements below
            ' change nothing.
            If .Item("mahkeme").Value.ToString <> "" Then bTutanak = bTutanak & "<paragraph Alignment=""0"" TabSet=""123.0:0:0"" Hanging=""150.0"">Kovuşturma No" & vbTab & ": [esas]</paragraph>" & vbCrLf & "<paragraph Alignment=""0"" TabSet=""123.0:0:0"" Hanging=""150.0"">Mahkeme Adı" & vbTab & ": [mahkeme]</paragraph>" & vbCrLf
            bTutanak = bTutanak & "<paragraph Alignment=""0"" TabSet=""123.0:0:0"" Hanging=""150.0"">Konu" & vbTab & ": Uzlaştırma Dosyasının Teslimi</paragraph>" & vbCrLf & vbCrLf & vbCrLf & vbCrLf
            bTutanak = bTutanak & "<paragraph Alignment=""3"" FirstLineIndent=""35.0"">[savcılık] Uzlaştırma Bürosu tarafından, [uzlaştırmano] sayılı Uzlaştırma Dosyası için [görevtarihi] tarihinde uzlaştırmacı olarak görevlendirildim.</paragraph>" & vbCrLf & vbCrLf
            bTutanak = bTutanak & "<paragraph Alignment=""3"" FirstLineIndent=""35.0"">İlgili Uzlaştırma Dosyası kapsamında Ceza Muhakemesinde Uzlaştırma Yönetmeliği'ne uygun olarak taraflar davet edilmiş, yapılan müzakereler neticesinde, taraflar arasındaki uzlaşma süreci <structure>[sonuç]<bold=""true""></structure> olarak sonuçlanmış olup, ilgili Uzlaştırma Raporu tarafımdan tanzim edilmiştir.</paragraph>" & vbCrLf & vbCrLf
            bTutanak = bTutanak & "<paragraph Alignment=""3"" FirstLineIndent=""35.0"">Tarafıma teslim edilen evraklar ve uzlaşma işlemleri kapsamında düzenlenen evrak asılları ekte sunulmuştur.</paragraph>" & vbCrLf & vbCrLf
            bTutanak = bTutanak & "<paragraph Alignment=""3"" FirstLineIndent=""35.0"">Gereği arz olunur. [tarih]</paragraph>" & vbCrLf & vbCrLf & vbCrLf & vbCrLf & vbCrLf
            bTutanak = bTutanak & "<paragraph Alignment=""1"" FirstLineIndent=""170.0"">[uzlaştırmacı]</paragraph>" & vbCrLf
            bTutanak = bTutanak & "<paragraph Alignment=""1"" FirstLineIndent=""170.0"">[sicil]</paragraph>" & vbCrLf
            bTutanak = bTutanak & "<paragraph Alignment=""1"" FirstLineIndent=""170.0"">Uzlaştırmacı</paragraph>" & vbCrLf & vbCrLf & vbCrLf
            bTutanak = bTutanak & "<paragraph Alignment=""3"">Eki: Uzlaşma Evrakları.</paragraph>" & vbCrLf & vbCrLf & vbCrLf & vbCrLf & vbCrLf & vbCrLf
            bTutanak = bTutanak & "<paragraph Alignment=""1""><structure>ONAY<bold=""true""></structure></paragraph>" & vbCrLf
            bTutanak = bTutanak & "<paragraph Alignment=""1""><structure>..../..../20....<bold=""true""></structure></paragraph>" & vbCrLf
            bTutanak = bTutanak & "<paragraph Alignment=""1""><structure>................<bold=""true""></structure></paragraph>" & vbCrLf
            bTutanak = bTutanak & "<paragraph Alignment=""1""><structure>Cumhuriyet Savcısı<bold=""true""></structure></paragraph>"

            Dim bDatalar(), bButonlar() As String
            ReDim bDatalar(-1)
            ReDim bButonlar(-1)

            ' Tags are replaced case-sensitively (CompareMethod.Binary), every occurrence from
            ' position 1 (count -1), so [uzlaştırmano], which appears twice, is filled in both
            ' places.
            bTutanak = ReplaceStr(bTutanak, "[savcılıkbaşlık]", UpperText(.Item("birimAdi").Value.ToString, False), 1, -1, CompareMethod.Binary)
            bTutanak = ReplaceStr(bTutanak, "[savcılık]", UpperText(.Item("birimAdi").Value.ToString, True), 1, -1, CompareMethod.Binary)
            bTutanak = ReplaceStr(bTutanak, "[mahkeme]", .Item("mahkeme").Value.ToString, 1, -1, CompareMethod.Binary)
            bTutanak = ReplaceStr(bTutanak, "[esas]", .Item("mahkemeNo").Value.ToString, 1, -1, CompareMethod.Binary)
            bTutanak = ReplaceStr(bTutanak, "[uzlaştırmano]", .Item("esasNo").Value.ToString, 1, -1, CompareMethod.Binary)
            ' When the first ten characters of gorevlendirmeTarihi equal 31.12.3000, Tarihle gets
            ' an empty string instead of the stored value.
            bTutanak = ReplaceStr(bTutanak, "[görevtarihi]", Tarihle(IIf(Strings.Left(.Item("gorevlendirmeTarihi").Value.ToString, 10) = "31.12.3000", "", .Item("gorevlendirmeTarihi").Value.ToString), False), 1, -1, CompareMethod.Binary)
            bTutanak = ReplaceStr(bTutanak, "[sonuç]", lSonuc, 1, -1, CompareMethod.Binary)
            bTutanak = ReplaceStr(bTutanak, "[tarih]", Tarihle(Now.ToString, False), 1, -1, CompareMethod.Binary)
            bTutanak = ReplaceStr(bTutanak, "[uzlaştırmacı]", UpperText(Isim, False), 1, -1, CompareMethod.Binary)
            bTutanak = ReplaceStr(bTutanak, "[sicil]", Sicil, 1, -1, CompareMethod.Binary)

            ' Matches earlier files of this document kind in the case folder, since each saved
            ' name starts with this prefix followed by a space.
            Dim Wildcard = "tutanakteslimmüzekkere *"
            Dim Selected As Object

            ' Each branch first looks for existing files with its own extension; lMethod 1 also
            ' settles which editor will open the .docx.
            If lMethod = 0 Then
                Dim lFileExt = ".udf"
                Dim lFSpec As String

                ' Only the first matching file prompts: No restores the cursor and returns, Yes
                ' leaves the loop. The date shown is the file name minus the prefix and extension,
                ' trimmed; for a name made of the prefix, two spaces, text D and .udf, lFileDate
                ' is D. If nothing remains, a generic message is used instead.
                For Each lFSpec In Directory.GetFiles(MyDocumentsPath & "\" & esasNo, Wildcard & lFileExt, SearchOption.TopDirectoryOnly)
                    lFSpec = Path.GetFileName(lFSpec)
                    ' The prefix and extension are stripped without regard to case
                    ' (CompareMethod.Text).
                    Dim lFileDate = ReplaceStr(ReplaceStr(lFSpec, "tutanakteslimmüzekkere", "", 1, -1, CompareMethod.Text), lFileExt, "", 1, -1, CompareMethod.Text).Trim
                    If lFileDate <> "" Then
                        If MsgBox("Bu belge " & lFileDate & " tarihinde düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", vbQuestion + vbYesNo, "Elreto Uzlaştırmacı Uygulaması") <> vbYes Then
                            Me.Cursor = SecCursor
                            Exit Sub
                        Else
                            Exit For
                        End If
                    Else
                        If MsgBox("Bu belge daha önce düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", vbQuestion + vbYesNo, "Elreto Uzlaştırmacı Uygulaması") <> vbYes Then
                            Me.Cursor = SecCursor
                            Exit Sub
                        Else
                            Exit For
                        End If
                    End If
                Next

            ElseIf lMethod = 1 Then
                Selected = ""

                ' With both editors present, a stored default for the current txtTC value is
                ' looked up before the user is asked.
                If IsWordInstalled() And IsLibreInstalled() Then
                    Selected = ""

                    Dim cmdSQLSelect As New SQLiteCommand
                    cmdSQLSelect.Connection = Connection
                    cmdSQLSelect.CommandType = System.Data.CommandType.Text

                    ' ifnull makes the query return an empty string when no tc row has this tcme;
                    ' the outer FROM tc LIMIT 1 only supplies a single result row to carry that
                    ' value.
                    cmdSQLSelect.CommandText = "SELECT ifnull((select defaultdoc from tc where tcme=@tcme),'') AS defaultdoc FROM tc LIMIT 1"
                    cmdSQLSelect.Parameters.AddWithValue("@tcme", txtTC.Text)
                    Using siccmd As SQLiteCommand = cmdSQLSelect
                        Selected = siccmd.ExecuteScalar()
                    End Using

                    ' With no stored default, the user picks an editor. MessageBoxEx is given the
                    ' labels WORD, LIBRE and Vazgeç: Yes maps to WORD and No to LIBRE, while
                    ' anything else restores the cursor and returns.
                    If Selected = "" Then
                        Dim x = vbCancel

                        x = MessageBoxEx("WORD|LIBRE|Vazgeç",
                                         "Sisteminizde hem Microsoft Office Word hem de LibreOffice Writer uygulamaları mevcut. Bu belgeyi her ikisi ile de açabilirsiniz." & vbCrLf & vbCrLf &
                                         "Hangi uygulamayı kullanmak istersiniz?",
                                         "Elreto Uzlaştırmacı Uygulaması",
                                         MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)

                        If x = vbYes Then
                            Selected = "WORD"
                        ElseIf x = vbNo Then
                            Selected = "LIBRE"
                        Else
                            Me.Cursor = SecCursor
                            Exit Sub
                        End If

                        x = vbCancel
                        ' The choice is saved only if the user agrees. The statement updates
                        ' existing tc rows for this tcme and inserts none, so with no matching row
                        ' nothing is stored.
                        x = MsgBox("Bundan sonra, bu tip belgeleri açmak için " & Selected & " uygulamasını varsayılan olarak kullanmak ister misiniz?", vbQuestion + vbYesNo, "Elreto Uzlaştırmacı Uygulaması")

                        If x = vbYes Then
                            Dim cmdSQLUpdate As New SQLiteCommand
                            cmdSQLUpdate.Connection = Connection
                            cmdSQLUpdate.CommandType = System.Data.CommandType.Text

                            cmdSQLUpdate.CommandText = "update tc set defaultdoc=@defaultdoc where tcme=@tcme"
                            cmdSQLUpdate.Parameters.AddWithValue("@defaultdoc", Selected)
                            cmdSQLUpdate.Parameters.AddWithValue("@tcme", txtTC.Text)
                            Using siccmd As SQLiteCommand = cmdSQLUpdate
                                siccmd.ExecuteNonQuery()
                            End Using
                        End If
                    End If

                ElseIf IsWordInstalled() Then
                    ' With a single editor installed there is no prompt, and the stored default is
                    ' not read.
                    Selected = "WORD"

                ElseIf IsLibreInstalled() Then
                    Selected = "LIBRE"

                Else
                    ' No editor was found, so the user is told and the method returns before any
                    ' file is written.
                    MsgBox("Sisteminizde bu belge tipini açmak için kullanılabilecek (Microsoft Office Word, LibreOffice Writer, OpenOffice vb.) uygulamalar bulunamadı.", vbInformation, "Elreto Uzlaştırmacı Uygulaması")
                    Me.Cursor = SecCursor
                    Exit Sub
                End If

                Dim lFileExt = ".docx"
                Dim lFSpec As String

                ' The same first-match confirmation as in the .udf branch, applied to earlier
                ' .docx files.
                For Each lFSpec In Directory.GetFiles(MyDocumentsPath & "\" & esasNo, Wildcard & lFileExt, SearchOption.TopDirectoryOnly)
                    lFSpec = Path.GetFileName(lFSpec)
                    Dim lFileDate = ReplaceStr(ReplaceStr(lFSpec, "tutanakteslimmüzekkere", "", 1, -1, CompareMethod.Text), lFileExt, "", 1, -1, CompareMethod.Text).Trim
                    If lFileDate <> "" Then
                        If MsgBox("Bu belge " & lFileDate & " tarihinde düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", vbQuestion + vbYesNo, "Elreto Uzlaştırmacı Uygulaması") <> vbYes Then
                            Me.Cursor = SecCursor
                            Exit Sub
                        Else
                            Exit For
                        End If
                    Else
                        If MsgBox("Bu belge daha önce düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", vbQuestion + vbYesNo, "Elreto Uzlaştırmacı Uygulaması") <> vbYes Then
                            Me.Cursor = SecCursor
                            Exit Sub
                        Else
                            Exit For
                        End If
                    End If
                Next


            ElseIf lMethod = 2 Then
                Dim lFileExt = ".tif"
                Dim lFSpec As String

                ' The same first-match confirmation, applied to earlier .tif files.
                For Each lFSpec In Directory.GetFiles(MyDocumentsPath & "\" & esasNo, Wildcard & lFileExt, SearchOption.TopDirectoryOnly)
                    lFSpec = Path.GetFileName(lFSpec)
                    Dim lFileDate = ReplaceStr(ReplaceStr(lFSpec, "tutanakteslimmüzekkere", "", 1, -1, CompareMethod.Text), lFileExt, "", 1, -1, CompareMethod.Text).Trim
                    If lFileDate <> "" Then
                        If MsgBox("Bu belge " & lFileDate & " tarihinde düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", vbQuestion + vbYesNo, "Elreto Uzlaştırmacı Uygulaması") <> vbYes Then
                            Me.Cursor = SecCursor
                            Exit Sub
                        Else
                            Exit For
                        End If
                    Else
                        If MsgBox("Bu belge daha önce düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", vbQuestion + vbYesNo, "Elreto Uzlaştırmacı Uygulaması") <> vbYes Then
                            Me.Cursor = SecCursor
                            Exit Sub
                        Else
                            Exit For
                        End If
                    End If
                Next

            Else
                ' An unknown lMethod value returns here, after the text was filled but before any
                ' file check or write.
                Me.Cursor = SecCursor
                Exit Sub
            End If

            ' Methods 0 and 2 end here; only method 1 continues to the .docx steps below.
            If lMethod = 0 Then
                CreateUDF(lSaveName, bTutanak, esasNo)
                Me.Cursor = SecCursor
                Exit Sub
            End If

            If lMethod = 2 Then
                CreateTIF(lTiffSaveName, bTutanak, esasNo)
                Me.Cursor = SecCursor
                Exit Sub
            End If

            ' This is recorded before the template is written, so a failed fill below deletes the
            ' file only if this run created it.
            Dim SilDosyaYok As Object = System.IO.File.Exists(lSaveNameDocx) = False
            Dim bTutanakBytes As Byte()
            ' The resource bytes are a .docx package used as the starting file; if the resource
            ' yields Nothing, nothing is written or opened and no message appears.
            bTutanakBytes = CType(ResourceSet.GetObject("tutanak"), Byte())

            If Not bTutanakBytes Is Nothing Then
                System.IO.File.WriteAllBytes(lSaveNameDocx, bTutanakBytes)

                Dim bIcerik As String = ""

                ' The court version of document.xml is used when mahkeme has text, otherwise the
                ' office version, mirroring the conditional court lines in bTutanak.
                If .Item("mahkeme").Value.ToString <> "" Then
                    bIcerik = tutanakteslimmüzekkeremahkeme_content
                Else
                    bIcerik = tutanakteslimmüzekkeresavcılık_content
                End If

                ' Placeholders here are wrapped in Ø and matched ignoring case. Free text such as
                ' the unit name, court name and mediator name goes through SecurityElement.Escape,
                ' so characters like & or < become XML entities instead of breaking document.xml.
                bIcerik = ReplaceStr(bIcerik, "ØsavcılıkbaşlıkØ", System.Security.SecurityElement.Escape(UpperText(.Item("birimAdi").Value.ToString, False)), 1, -1, CompareMethod.Text)
                bIcerik = ReplaceStr(bIcerik, "ØsavcılıkØ", System.Security.SecurityElement.Escape(UpperText(.Item("birimAdi").Value.ToString, True)), 1, -1, CompareMethod.Text)
                bIcerik = ReplaceStr(bIcerik, "ØuzlaştırmanoØ", .Item("esasNo").Value.ToString, 1, -1, CompareMethod.Text)
                bIcerik = ReplaceStr(bIcerik, "ØmahkemeØ", System.Security.SecurityElement.Escape(.Item("mahkeme").Value.ToString), 1, -1, CompareMethod.Text)
                bIcerik = ReplaceStr(bIcerik, "ØesasØ", .Item("mahkemeNo").Value.ToString, 1, -1, CompareMethod.Text)
                bIcerik = ReplaceStr(bIcerik, "ØgörevtarihiØ", Tarihle(IIf(Strings.Left(.Item("gorevlendirmeTarihi").Value.ToString, 10) = "31.12.3000", "", .Item("gorevlendirmeTarihi").Value.ToString), False), 1, -1, CompareMethod.Text)
                bIcerik = ReplaceStr(bIcerik, "ØsonuçØ", lSonuc, 1, -1, CompareMethod.Text)
                bIcerik = ReplaceStr(bIcerik, "ØtarihØ", Tarihle(Now.ToString, False), 1, -1, CompareMethod.Text)
                bIcerik = ReplaceStr(bIcerik, "ØuzlaştırmacıØ", System.Security.SecurityElement.Escape(UpperText(Isim, False)), 1, -1, CompareMethod.Text)
                bIcerik = ReplaceStr(bIcerik, "ØsicilØ", Sicil, 1, -1, CompareMethod.Text)

                Dim arText As String
                arText = bIcerik

                ' Clearing Err here means the Err.Number check below reflects only the archive
                ' update, not errors skipped earlier in the method.
                Err.Clear()
                If arText <> "" Then
                    ' Opening in Update mode lets an entry be rewritten in place; disposing the
                    ' archive at End Using writes the changes back to the .docx file.
                    Using lArchive As ZipArchive = System.IO.Compression.ZipFile.Open(lSaveNameDocx, ZipArchiveMode.Update)
                        For Each entry As ZipArchiveEntry In lArchive.Entries
                            If UpperText(entry.Name, False) = "DOCUMENT.XML" Then
                                If Not entry Is Nothing Then
                                    Using s As New StreamWriter(entry.Open)
                                        ' The first writer truncates the entry to zero length. The
                                        ' new text is then written through a fresh stream, so no
                                        ' bytes of a longer original XML remain after it.
                                        s.BaseStream.SetLength(0)
                                        s.Flush()
                                    End Using

                                    Using s As New StreamWriter(entry.Open)
                                        s.BaseStream.Seek(0, SeekOrigin.Begin)
                                        ' The new XML is written with the StreamWriter's default
                                        ' UTF-8 encoding.
                                        s.Write(arText)
                                        s.Flush()
                                    End Using
                                End If
                            End If
                        Next
                    End Using
                End If

                ' Err.Number is zero only when every statement of the archive update ran without
                ' error.
                If Err.Number = 0 Then
                    ' Word is tried first and opens when it is installed and Selected is empty or
                    ' WORD. Otherwise the LIBRE branch is checked, and if neither condition holds
                    ' the file stays saved but unopened.
                    If IsWordInstalled() And (Selected = "" Or Selected = "WORD") Then
                        Dim pinfo As System.Diagnostics.ProcessStartInfo = New System.Diagnostics.ProcessStartInfo()
                        pinfo.WorkingDirectory = AppPath
                        pinfo.UseShellExecute = True
                        ' The executable path is passed through To83, and the document path is
                        ' quoted in the arguments so that spaces in it stay part of one argument.
                        pinfo.FileName = To83(WordExe)
                        pinfo.Arguments = " /n """ & lSaveNameDocx & """"
                        System.Diagnostics.Process.Start(pinfo)

                    ElseIf IsLibreInstalled() And (Selected = "" Or Selected = "LIBRE") Then
                        Dim pinfo As System.Diagnostics.ProcessStartInfo = New System.Diagnostics.ProcessStartInfo()
                        pinfo.WorkingDirectory = AppPath
                        pinfo.UseShellExecute = True
                        pinfo.FileName = To83(LibreExe)
                        ' The LIBRE executable gets the quoted document path after -o, in the same
                        ' way as the WORD branch.
                        pinfo.Arguments = " -o """ & lSaveNameDocx & """"
                        System.Diagnostics.Process.Start(pinfo)

                    End If

                Else
                    ' On failure the .docx is removed only if it did not exist before this run,
                    ' and a message is shown either way.
                    If SilDosyaYok = True Then My.Computer.FileSystem.DeleteFile(lSaveNameDocx)
                    MsgBox("Belge hazırlanırken bir hata oluştu.", vbInformation, "Elreto Uzlaştırmacı Uygulaması")
                End If
            End If
        End With

        ' Normal end; restores the cursor saved at the start.
        Me.Cursor = SecCursor
    End Sub


#End Region


End Class
