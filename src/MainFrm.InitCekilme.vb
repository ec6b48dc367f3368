' Builds a withdrawal letter for the case in one row of DosyaList and saves it under a folder
' named after that case's esasNo inside MyDocumentsPath. The output is a .udf from CreateUDF, a
' .docx made from an embedded template, or a .tif from CreateTIF, chosen by lMethod. Before
' writing, each branch looks for an earlier file of the same kind and asks the user whether to
' continue. For .docx, the word-processor choice can come from a per-user SQLite setting, and the
' new file is then opened in that program. Errors do not stop the run, and every early exit jumps
' to the label that restores the cursor.
Imports System.IO
Imports System.IO.Compression
Imports System.Runtime.InteropServices
Imports System.Xml
Imports System.Data.SQLite

Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' lRowDosya is 1-based, so row n of DosyaList is Rows(n - 1). lMethod 0 gives .udf, 1 gives
    ''' .docx and 2 gives .tif; any other value makes the folders but writes no document.
    ''' </summary>
    Private Sub InitÇekilme(lRowDosya As Long, Optional lMethod As Integer = 1)

        ' Under Resume Next a failing step just moves on, so a missing cell or an I/O error does
        ' not end the method. Only the zip rewrite is checked afterwards, through Err.Number.
        On Error Resume Next

        ' Saved so that defaultExit can put it back on every path, including each GoTo.
        Dim oldCursor As Cursor = Cursor
        Cursor = Cursors.WaitCursor

        With DosyaList.ListObject.Rows(lRowDosya - 1).Cells
            ' Slashes cannot appear in a folder name, so an esasNo of "12/34" becomes the folder
            ' "12-34".
            Dim pBelgeAdi = ReplaceStr(.Item("esasNo").Value, "/", "-", 1, -1, vbTextCompare)

            ' The root folder is made first, then the case folder. Both calls succeed if the
            ' folder already exists, and the GetFiles calls below need the folder to be there.
            My.Computer.FileSystem.CreateDirectory(MyDocumentsPath)
            My.Computer.FileSystem.CreateDirectory(MyDocumentsPath & "\" & pBelgeAdi)

            ' Each name is "çekilme", two spaces and a formatted timestamp, so the "çekilme *"
            ' pattern below finds them. Only the name for the chosen lMethod is used.
            Dim udfFileName As String = MyDocumentsPath & "\" & pBelgeAdi & "\çekilme " & " " & Tarihle(Now.ToString, False) & ".udf"
            Dim docFileName As String = MyDocumentsPath & "\" & pBelgeAdi & "\çekilme " & " " & Tarihle(Now.ToString, False) & ".docx"
            Dim tifFileName As String = MyDocumentsPath & "\" & pBelgeAdi & "\çekilme " & " " & Tarihle(Now.ToString, False) & ".tif"

            ' Markup with bracketed placeholders used by the .udf and .tif outputs. The .docx
            ' branch fills its own template instead.
            Dim StrCekilme =
                "<paragraph Alignment=""1""><structure>T.C.<bold=""true""></structure></paragraph>" & vbCrLf &
                "<paragraph Alignment=""1""><structure>[savcılık]<bold=""true""></structure></paragraph>" & vbCrLf &
                "<paragraph Alignment=""1""><structure>UZLAŞTIRMA BÜROSUNA<bold=""true""></structure></paragraph>" & vbCrLf &
                "" & vbCrLf &
                "" & vbCrLf &
                "<paragraph Alignment=""3"" FirstLineIndent=""35.0"">Konu: [uzlaştırmano] Sayılı Dosya Görevden Çekilme</paragraph>" & vbCrLf &
                "" & vbCrLf &
                "<paragraph Alignment=""3"" FirstLineIndent=""35.0""><structure>[uzlaştırmano]<bold=""true""></structure> sayılı uzlaştırma dosyasında [görevtarihi] tarihi itibariyle uzlaştırmacı olarak görevlendirilmiş bulunmaktayım.</paragraph>" & vbCrLf &
                "" & vbCrLf &
                "<paragraph Alignment=""3"" FirstLineIndent=""35.0"">Uzlaştırmacı, Ceza Muhakemesinde Uzlaştırma Yönetmeliğinin 28 sayılı maddesi kapsamında hâkimin davaya bakamayacağı haller ve hâkimin reddi sebepleri ile bağlı tutulmuştur. Bu nedenle 6100 sayılı Hukuk Muhakemeleri Kanununun 34 ve 36 sayılı maddelerinde yer verilmiş olan yasaklılık ve ret sebeplerini dikkate alarak ilgili dosyadan çekildiğimi bildiririm.</paragraph>" & vbCrLf &
                "" & vbCrLf &
                "<paragraph Alignment=""3"" FirstLineIndent=""35.0"">Gereği arz olunur. [tarih]</paragraph>" & vbCrLf &
                "" & vbCrLf &
                "" & vbCrLf &
                "" & vbCrLf &
                "" & vbCrLf &
                "<paragraph Alignment=""1"" FirstLineIndent=""170.0"">[uzlaştırmacı]</paragraph>" & vbCrLf &
                "<paragraph Alignment=""1"" FirstLineIndent=""170.0"">[sicil]</paragraph>" & vbCrLf &
                "<paragraph Alignment=""1"" FirstLineIndent=""170.0"">Uzlaştırmacı</paragraph>"

            Dim oldDoneDates() As String = New String(-1) {}
            Dim oldDatesDir() As String = New String(-1) {}

            ' vbBinaryCompare makes each bracketed placeholder match only with its exact case.
            StrCekilme = ReplaceStr(StrCekilme, "[savcılık]", UpperText(.Item("birimAdi").Value.ToString, False), 1, -1, vbBinaryCompare)

            StrCekilme = ReplaceStr(StrCekilme, "[uzlaştırmano]", .Item("esasNo").Value.ToString, 1, -1, vbBinaryCompare)

            ' When the first ten characters of the stored assignment date equal the sentinel
            ' value, an empty string goes to Tarihle instead, so no stored date from the
            ' placeholder reaches the letter.
            StrCekilme = ReplaceStr(StrCekilme, "[görevtarihi]", Tarihle(IIf(Strings.Left(.Item("gorevlendirmeTarihi").Value.ToString, 10) = "31.12.3000", "", .Item("gorevlendirmeTarihi").Value.ToString), False), 1, -1, vbBinaryCompare)

            StrCekilme = ReplaceStr(StrCekilme, "[tarih]", Tarihle(Now.ToString, False), 1, -1, vbBinaryCompare)

            StrCekilme = ReplaceStr(StrCekilme, "[uzlaştırmacı]", UpperText(Isim, False), 1, -1, vbBinaryCompare)

            StrCekilme = ReplaceStr(StrCekilme, "[sicil]", Sicil, 1, -1, vbBinaryCompare)

            Dim pNamePattern = "çekilme *"
            Dim pBelgeTipi
            Dim userDefaultApp = ""

            ' Each branch checks only for earlier files with its own extension, so an old .udf
            ' does not trigger the prompt when a .docx is being made.
            If lMethod = 0 Then
                pBelgeTipi = ".udf"
                Dim fFiles() As String = System.IO.Directory.GetFiles(MyDocumentsPath & "\" & pBelgeAdi, pNamePattern & pBelgeTipi, IO.SearchOption.TopDirectoryOnly)
                For Each File As String In fFiles
                    File = System.IO.Path.GetFileName(File)
                    Application.DoEvents()

                    ' Removing "çekilme" and the extension and then trimming leaves the timestamp.
                    ' For example, "çekilme  D.udf" becomes "  D.udf", then "  D", then "D", which
                    ' goes into the prompt.
                    Dim DateDir = ReplaceStr(ReplaceStr(File, "çekilme", "", 1, -1, vbTextCompare), pBelgeTipi, "", 1, -1, vbTextCompare).Trim
                    If DateDir <> "" Then
                        ' Both answers leave the loop at the first match, so the user is asked at
                        ' most once. No leaves through defaultExit before anything is written.
                        If MsgBox("Bu belge " & DateDir & " tarihinde düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Elreto Uzlaştırmacı Uygulaması") = MsgBoxResult.Yes Then
                            Exit For
                        Else
                            GoTo defaultExit
                        End If
                    Else
                        If MsgBox("Bu belge daha önce düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Elreto Uzlaştırmacı Uygulaması") = MsgBoxResult.Yes Then
                            Exit For
                        Else
                            GoTo defaultExit
                        End If
                    End If
                Next
            ElseIf lMethod = 1 Then
                userDefaultApp = ""

                ' If both programs are present, the stored per-user preference decides, or else
                ' the user is asked. If only one is present, that one is used. If neither is
                ' present, a message is shown and the method ends.
                If IsWordInstalled() And IsLibreInstalled() Then
                    userDefaultApp = ""
                    Using commandd As SQLite.SQLiteCommand = New SQLite.SQLiteCommand
                        commandd.Connection = Connection
                        commandd.CommandType = CommandType.Text
                        ' The inner ifnull turns a missing user row into ''. If the tc table has
                        ' no rows at all, the scalar is Nothing, and VB's = "" still counts that
                        ' as empty, so the user is asked.
                        commandd.CommandText = "SELECT ifnull((select defaultdoc from tc where tcme=@tcme),'') AS defaultdoc FROM tc LIMIT 1"
                        commandd.Parameters.AddWithValue("@tcme", txtTC.Text)
                        userDefaultApp = commandd.ExecuteScalar
                    End Using

                    If userDefaultApp = "" Then
                        Dim oUyg = MsgBoxResult.Cancel

                        ' The three labels take the place of Yes, No and Cancel in that order. The
                        ' result is tested against MsgBoxResult, whose Yes and No values are the
                        ' same as DialogResult's.
                        oUyg = MessageBoxEx("WORD|LIBRE|Vazgeç", "Sisteminizde hem Microsoft Office Word hem de LibreOffice Writer uygulamaları mevcut. Bu belgeyi her ikisi ile de açabilirsiniz." & vbCrLf & vbCrLf & "Hangi uygulamayı kullanmak istersiniz?", "Elreto Uzlaştırmacı Uygulaması", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)

                        If oUyg = MsgBoxResult.Yes Then
                            userDefaultApp = "WORD"
                        ElseIf oUyg = MsgBoxResult.No Then
                            userDefaultApp = "LIBRE"
                        Else
                            GoTo defaultExit
                        End If

                        oUyg = MsgBoxResult.Cancel

                        ' The choice is stored only when the user agrees. The UPDATE changes only
                        ' an existing row whose tcme equals txtTC.Text; it adds no row.
                        oUyg = MsgBox("Bundan sonra, bu tip belgeleri açmak için " & userDefaultApp & " uygulamasını varsayılan olarak kullanmak ister misiniz?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Elreto Uzlaştırmacı Uygulaması")

                        If oUyg = MsgBoxResult.Yes Then
                            'update user table using new userDefaultApp
                            Using command As SQLite.SQLiteCommand = New SQLite.SQLiteCommand
                                command.Connection = Connection
                                command.CommandType = CommandType.Text
                                command.CommandText = "update tc set defaultdoc=@defaultdoc where tcme=@tcme"
                                command.Parameters.AddWithValue("@defaultdoc", userDefaultApp)
                                command.Parameters.AddWithValue("@tcme", txtTC.Text)
                                command.ExecuteNonQuery()
                            End Using
                        End If
                    End If
                Else
                    If IsWordInstalled() Then
                        userDefaultApp = "WORD"
                    ElseIf IsLibreInstalled() Then
                        userDefaultApp = "LIBRE"
                    Else
                        MsgBox("Sisteminizde bu belge tipini açmak için kullanılabilecek (Microsoft Office Word, LibreOffice Writer, OpenOffice vb.) uygulamalar bulunamadı.", MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması")
                        GoTo defaultExit
                    End If
                End If

                ' The duplicate check runs after the program is chosen, so answering No here still
                ' keeps a preference that was just saved.
                pBelgeTipi = ".docx"
                Dim fFiles() As String = System.IO.Directory.GetFiles(MyDocumentsPath & "\" & pBelgeAdi, pNamePattern & pBelgeTipi, IO.SearchOption.TopDirectoryOnly)

                For Each File As String In fFiles
                    File = System.IO.Path.GetFileName(File)
                    Application.DoEvents()

                    Dim DateDir = ReplaceStr(ReplaceStr(File, "çekilme", "", 1, -1, vbTextCompare), pBelgeTipi, "", 1, -1, vbTextCompare).Trim
                    If DateDir <> "" Then
                        If MsgBox("Bu belge " & DateDir & " tarihinde düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Elreto Uzlaştırmacı Uygulaması") = MsgBoxResult.Yes Then
                            Exit For
                        Else
                            GoTo defaultExit
                        End If
                    Else
                        If MsgBox("Bu belge daha önce düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Elreto Uzlaştırmacı Uygulaması") = MsgBoxResult.Yes Then
                            Exit For
                        Else
                            GoTo defaultExit
                        End If
                    End If
                Next

            ElseIf lMethod = 2 Then
                pBelgeTipi = ".tif"
                Dim fFiles() As String = System.IO.Directory.GetFiles(MyDocumentsPath & "\" & pBelgeAdi, pNamePattern & pBelgeTipi, IO.SearchOption.TopDirectoryOnly)
                For Each File As String In fFiles
                    File = System.IO.Path.GetFileName(File)
                    Application.DoEvents()

                    Dim DateDir = ReplaceStr(ReplaceStr(File, "çekilme", "", 1, -1, vbTextCompare), pBelgeTipi, "", 1, -1, vbTextCompare).Trim
                    If DateDir <> "" Then
                        If MsgBox("Bu belge " & DateDir & " tarihinde düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Elreto Uzlaştırmacı Uygulaması") = MsgBoxResult.Yes Then
                            Exit For
                        Else
                            GoTo defaultExit
                        End If
                    Else
                        If MsgBox("Bu belge daha önce düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Elreto Uzlaştırmacı Uygulaması") = MsgBoxResult.Yes Then
                            Exit For
                        Else
                            GoTo defaultExit
                        End If
                    End If
                Next
            End If

            If lMethod = 0 Then
                CreateUDF(udfFileName, StrCekilme, CStr(pBelgeAdi))
            ElseIf lMethod = 1 Then
                ' Read before WriteAllBytes replaces the file, so the cleanup on failure deletes
                ' only a file this call created.
                Dim docFileIsNew = Not File.Exists(docFileName)

                ' The raw .docx template comes from the resource set. If it is missing, the method
                ' exits without writing a file.
                Dim bytes As Byte() = ResourceSet.GetObject("cekilme")
                If bytes Is Nothing Then
                    GoTo defaultExit
                End If

                File.WriteAllBytes(docFileName, bytes)

                ' cekilme_content holds the document XML with Ø-delimited placeholders, matched
                ' without regard to case. The unit name and the Isim value go through
                ' SecurityElement.Escape so that characters such as & or < keep the XML
                ' well-formed.
                Dim cekilmeContent As String = cekilme_content
                cekilmeContent = ReplaceStr(cekilmeContent, "ØsavcılıkØ", System.Security.SecurityElement.Escape(UpperText(.Item("birimAdi").Value.ToString, False)), 1, -1, vbTextCompare)

                cekilmeContent = ReplaceStr(cekilmeContent, "ØuzlaştırmanoØ", .Item("esasNo").Value.ToString, 1, -1, vbTextCompare)

                cekilmeContent = ReplaceStr(cekilmeContent, "ØgörevtarihiØ", Tarihle(IIf(Strings.Left(.Item("gorevlendirmeTarihi").Value.ToString, 10) = "31.12.3000", "", .Item("gorevlendirmeTarihi").Value), False), 1, -1, vbTextCompare)

                cekilmeContent = ReplaceStr(cekilmeContent, "ØtarihØ", Tarihle(Now.ToString, False), 1, -1, vbTextCompare)

                cekilmeContent = ReplaceStr(cekilmeContent, "ØuzlaştırmacıØ", System.Security.SecurityElement.Escape(UpperText(Isim, False)), 1, -1, vbTextCompare)

                cekilmeContent = ReplaceStr(cekilmeContent, "ØsicilØ", Sicil, 1, -1, vbTextCompare)

                ' Clearing here means the Err.Number test further down reflects only the zip
                ' rewrite. If the content is empty, the template stays unchanged and is still
                ' opened.
                Err.Clear()

                If cekilmeContent <> "" Then
                    Using archive As ZipArchive = ZipFile.Open(docFileName, ZipArchiveMode.Update)
                        For Each entry As ZipArchiveEntry In archive.Entries
                            ' entry.Name leaves out the folder, and upper-casing makes the match
                            ' case-insensitive, so word/document.xml is found.
                            If UpperText(entry.Name, False) = "DOCUMENT.XML" Then
                                If entry IsNot Nothing Then
                                    ' The first stream only truncates the entry; without this,
                                    ' shorter new XML would leave the end of the old XML behind
                                    ' it. It is disposed before the entry is opened again, because
                                    ' in Update mode an entry allows only one open stream at a
                                    ' time.
                                    Using sw1 As New StreamWriter(entry.Open())
                                        sw1.BaseStream.SetLength(0)
                                        sw1.Flush()
                                    End Using

                                    ' A StreamWriter built on a stream without an encoding writes
                                    ' UTF-8 without a byte-order mark.
                                    Using sw As New StreamWriter(entry.Open())
                                        sw.BaseStream.Seek(0, SeekOrigin.Begin)
                                        sw.Write(cekilmeContent)
                                        sw.Flush()
                                    End Using
                                End If
                            End If
                        Next
                    End Using
                End If

                If Err.Number = 0 Then
                    ' Word is used when the preference is WORD or empty; otherwise Libre is tried.
                    ' If the preference names a program that is no longer detected, nothing is
                    ' launched.
                    If IsWordInstalled() And (userDefaultApp = "" Or userDefaultApp = "WORD") Then
                        Dim psi As System.Diagnostics.ProcessStartInfo = New System.Diagnostics.ProcessStartInfo
                        With psi
                            .WorkingDirectory = AppPath
                            .UseShellExecute = True
                            .FileName = To83(WordExe)
                            ' The path is wrapped in quotes so that folders containing spaces stay
                            ' one argument; the executable path goes through To83 first.
                            .Arguments = " /n """ & docFileName & """"
                        End With
                        System.Diagnostics.Process.Start(psi)
                    ElseIf IsLibreInstalled() And (userDefaultApp = "" Or userDefaultApp = "LIBRE") Then
                        Dim psi As System.Diagnostics.ProcessStartInfo = New System.Diagnostics.ProcessStartInfo
                        With psi
                            .WorkingDirectory = AppPath
                            .UseShellExecute = True
                            .FileName = To83(LibreExe)
                            .Arguments = " -o """ & docFileName & """"
                        End With
                        System.Diagnostics.Process.Start(psi)
                    End If
                Else
                    ' A .docx that existed before this call stays on disk; only a newly created
                    ' one is removed before the user is told.
                    If docFileIsNew = True Then
                        My.Computer.FileSystem.DeleteFile(docFileName)
                    End If

                    MsgBox("Belge hazırlanırken bir hata oluştu.", MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması")
                End If
            ElseIf lMethod = 2 Then
                CreateTIF(tifFileName, StrCekilme, CStr(pBelgeAdi))
            End If
        End With


' The target of every early exit and the normal end, so the cursor is always restored.
defaultExit:

        Cursor = oldCursor
    End Sub

End Class
