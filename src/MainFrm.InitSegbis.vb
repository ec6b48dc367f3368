' Produces a request, addressed to the mediation office, to hold a SEGBİS video interview with a
' case party who is in a prison, in one of three outputs picked by lMethod. The form's panels are
' disabled while a DoEvents loop waits for a date/time panel to set SegbisTarihSaatReturn. The
' case row and party row are then read from the two grid lists and their values are put into a
' template's placeholder tokens. If the case folder already holds a file for the party, the user
' must confirm before a new one is written. The UDF and TIF outputs take the bracket-token markup;
' the DOCX output rewrites document.xml inside a resource template and opens the file in Word or
' LibreOffice.
Imports System.Data.SQLite
Imports OpenQA.Selenium
Imports System.IO
Imports OpenQA.Selenium.Chrome
Imports System.IO.Compression
Imports System.Xml
Imports OpenQA.Selenium.PhantomJS
Imports System.Runtime.InteropServices

Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' lRowDosya and lRowTaraf are 1-based row numbers in DosyaList and TarafList. lMethod is 0 for
    ''' UDF, 1 for DOCX and 2 for TIF; any other value only restores the cursor. Because of On Error
    ''' Resume Next, a failing statement is skipped and the next one runs, so a variable can keep
    ''' its earlier value.
    ''' </summary>
    Private Sub InitSegbis(lRowDosya As Long, lRowTaraf As Long, Optional lMethod As Integer = 1)
        'lMethod = 0: UDF
        'lMethod = 1: WORD-DOCX
        'lMethod = 2: TIF

        On Error Resume Next

        ' The panels stay disabled until the wait loop below ends, so only the date/time panel
        ' accepts input in the meantime.
        Panel1.Enabled = False
        Panel2.Enabled = False
        PanelT.Enabled = False

        ' The wait loop stops only when this holds a non-empty value, so it is cleared first. A
        ' value left over from an earlier call would skip the prompt.
        SegbisTarihSaatReturn = ""
        ' Centres the panel on the form. For example, a form 1000 wide and a panel 400 wide give
        ' Left = 500 - 200 = 300.
        PanelTarihSaat.Left = CInt((Me.Width / 2) - (PanelTarihSaat.Width / 2))
        PanelTarihSaat.Top = CInt((Me.Height / 2) - (PanelTarihSaat.Height / 2))
        ' The default date is tomorrow as dd.MM.yyyy, with day and month padded to two digits, so
        ' day 5 becomes "05".
        TxtSegbisTarih.Text = CStr(Now.AddDays(1).Day).PadLeft(2, "0") + "." + CStr(Now.AddDays(1).Month).PadLeft(2, "0") + "." + CStr(Now.AddDays(1).Year)
        ' The default time is now, written as hh.mm with a dot between hours and minutes.
        TxtSegbisSaat.Text = CStr(Now.Hour).PadLeft(2, "0") + "." + CStr(Now.Minute).PadLeft(2, "0")
        Dim lTarih As String = TxtSegbisTarih.Text
        Dim lSaat As String = TxtSegbisSaat.Text

        PanelTarihSaat.Visible = True
        PanelTarihSaat.BringToFront()
        TxtSegbisTarih.SelectionStart = 0
        TxtSegbisTarih.SelectAll()
        TxtSegbisSaat.SelectionStart = 0
        TxtSegbisSaat.SelectAll()
        TxtSegbisTarih.Focus()

        ' Each pass processes pending window messages, so the panel's controls can handle input
        ' and set SegbisTarihSaatReturn. The loop spins until something sets it.
        Do
            Application.DoEvents()
        Loop While SegbisTarihSaatReturn = ""

        Panel1.Enabled = True
        Panel2.Enabled = True
        PanelT.Enabled = True

        ' A cancel returns here, before the cursor is changed, so nothing needs restoring.
        If SegbisTarihSaatReturn = "CANCEL" Then Exit Sub

        ' The return string holds the date in its first 10 characters and the time after them. For
        ' "dd.MM.yyyy hh.mm", Mid from position 11 gives " hh.mm", and Trim leaves "hh.mm".
        lTarih = Strings.Left(SegbisTarihSaatReturn, 10).Trim
        lSaat = Mid(SegbisTarihSaatReturn, 11).Trim

        ' The cursor saved here is put back at ExitSub, which the remaining paths reach through
        ' GoTo.
        Dim lCursor As Cursor = Me.Cursor
        Me.Cursor = Cursors.WaitCursor

        Dim lRowDosyaCell As DataGridViewCellCollection
        Dim lRowTarafCell As DataGridViewCellCollection

        ' The 1-based row numbers are converted to the grids' 0-based row indexes.
        lRowDosyaCell = DosyaList.ListObject.Rows(lRowDosya - 1).Cells
        lRowTarafCell = TarafList.ListObject.Rows(lRowTaraf - 1).Cells

        ' The case number names the folder, with "/" replaced so it is valid in a path; for
        ' example, "12/345" becomes the folder "12-345".
        Dim lDosyaPath As String = ReplaceStr(lRowDosyaCell.Item("esasNo").Value, "/", "-", 1, -1, CompareMethod.Text)

        ' The base folder is created first, then the case folder inside it; an existing folder is
        ' left as it is.
        My.Computer.FileSystem.CreateDirectory(MyDocumentsPath)
        My.Computer.FileSystem.CreateDirectory(MyDocumentsPath & "\" & lDosyaPath)

        ' The three paths share the name "segbis <party> <stamp>" and differ only in extension.
        ' Only the one matching lMethod is used.
        Dim PathUDF As String = MyDocumentsPath & "\" & lDosyaPath & "\" & "segbis " & FixPath(lRowTarafCell.Item("kisiKurumAdi").Value & "") & " " & Tarihle(Now.ToString) & ".udf"
        Dim PathDOCX As String = MyDocumentsPath & "\" & lDosyaPath & "\" & "segbis " & FixPath(lRowTarafCell.Item("kisiKurumAdi").Value & "") & " " & Tarihle(Now.ToString) & ".docx"
        Dim PathTIF As String = MyDocumentsPath & "\" & lDosyaPath & "\" & "segbis " & FixPath(lRowTarafCell.Item("kisiKurumAdi").Value & "") & " " & Tarihle(Now.ToString) & ".tif"

        Dim lCezaevi As String = ""
        ' The cezaevi field holds several values joined by "<#>". Part 0 is the prison name and
        ' part 2 is the status word used for [hükümlü]. If there are fewer than three parts, the
        ' indexing fails and lHukumlu stays "".
        lCezaevi = UpperText(Split(lRowTarafCell.Item("cezaevi").Value.ToString, "<#>")(0))
        Dim lHukumlu As String = ""
        lHukumlu = UpperText(Split(lRowTarafCell.Item("cezaevi").Value.ToString, "<#>")(2))

        ' This is UDF paragraph markup with bracketed tokens. The TIF branch uses the same filled
        ' text.
        Dim lSegbisContentUDF As String = "<paragraph Alignment=""1""><structure>T.C.<bold=""true""></structure></paragraph>" & vbCrLf &
                                          "<paragraph Alignment=""1""><structure>[savcılık]<bold=""true""></structure></paragraph>" & vbCrLf &
                                          "<paragraph Alignment=""1""><structure>UZLAŞTIRMA BÜROSUNA<bold=""true""></structure></paragraph>" & vbCrLf & vbCrLf & vbCrLf &
                                          "<paragraph Alignment=""3"" FirstLineIndent=""35.0"">Konu: [uzlaştırmano] Sayılı Dosya SEGBİS Görüşme Talebi.</paragraph>" & vbCrLf & vbCrLf &
                                          "<paragraph Alignment=""3"" FirstLineIndent=""35.0"">Tarafıma [görevtarihi] tarihinde havale edilen, dosya suretini teslim alarak uzlaştırma sürecini başlatmış olduğum <structure>[uzlaştırmano]<bold=""true""></structure> sayılı uzlaştırma dosyası kapsamında, taraf olarak bulunan [sıfat] <structure>[taraf]<bold=""true""></structure> [tcnoin], <structure>[cezaevi]<bold=""true""></structure>'nda <structure>[hükümlü]<bold=""true""></structure> olarak bulunmaktadır. Adı geçen ile SEGBİS sistemi üzerinden görüşme yapılacağından <structure>[gün]<bold=""true""></structure> günü saat <structure>[saat]<bold=""true""></structure> itibariyle SEGBİS sistemiyle görüşmek üzere hazır edilmesi hususunda;</paragraph>" & vbCrLf & vbCrLf &
                                          "<paragraph Alignment=""3"" FirstLineIndent=""35.0"">Gereği arz olunur. [tarih]</paragraph>" & vbCrLf & vbCrLf & vbCrLf & vbCrLf & vbCrLf &
                                          "<paragraph Alignment=""1"" FirstLineIndent=""170.0"">[uzlaştırmacı]</paragraph>" & vbCrLf &
                                          "<paragraph Alignment=""1"" FirstLineIndent=""170.0"">[sicil]</paragraph>" & vbCrLf &
                                          "<paragraph Alignment=""1"" FirstLineIndent=""170.0"">Uzlaştırmacı</paragraph>" & vbCrLf & vbCrLf & vbCrLf & vbCrLf &
                                          "<paragraph Alignment=""0""><structure>Uzlaştırmacı İrtibat Bilgisi:<bold=""true""></structure></paragraph>" & vbCrLf &
                                          "<paragraph Alignment=""0"">[adresim]</paragraph>" & vbCrLf &
                                          "<paragraph Alignment=""0"">[telefonum]</paragraph>"
        Dim lSegbisContentTifBelgePasif = New String() {}
        Dim lSegbisContentTifBelgeFused = New String() {}

        ' Every occurrence of each token is replaced with a case-sensitive comparison.
        ' [uzlaştırmano] appears twice, and both places get the case number.
        lSegbisContentUDF = ReplaceStr(lSegbisContentUDF, "[savcılık]", UpperText(lRowDosyaCell.Item("birimAdi").Value.ToString), 1, -1, CompareMethod.Binary)
        lSegbisContentUDF = ReplaceStr(lSegbisContentUDF, "[uzlaştırmano]", lRowDosyaCell.Item("esasNo").Value.ToString, 1, -1, CompareMethod.Binary)
        ' An assignment date starting with "31.12.3000" is treated as unset and is passed to
        ' Tarihle as an empty value.
        lSegbisContentUDF = ReplaceStr(lSegbisContentUDF, "[görevtarihi]", Tarihle(IIf(Strings.Left(lRowDosyaCell.Item("gorevlendirmeTarihi").Value.ToString.Trim, 10) = "31.12.3000", "", lRowDosyaCell.Item("gorevlendirmeTarihi").Value), False), 1, -1, CompareMethod.Binary)
        lSegbisContentUDF = ReplaceStr(lSegbisContentUDF, "[sıfat]", UpperText(lRowTarafCell.Item("tarafSifati").Value.ToString), 1, -1, CompareMethod.Binary)
        lSegbisContentUDF = ReplaceStr(lSegbisContentUDF, "[taraf]", UpperText(lRowTarafCell.Item("kisikurumAdi").Value.ToString), 1, -1, CompareMethod.Binary)
        ' The identity number is wrapped in parentheses before it goes into the sentence.
        lSegbisContentUDF = ReplaceStr(lSegbisContentUDF, "[tcnoin]", "(" & lRowTarafCell.Item("tcNo").Value.ToString & ")", 1, -1, CompareMethod.Binary)
        lSegbisContentUDF = ReplaceStr(lSegbisContentUDF, "[cezaevi]", lCezaevi, 1, -1, CompareMethod.Binary)
        lSegbisContentUDF = ReplaceStr(lSegbisContentUDF, "[hükümlü]", lHukumlu, 1, -1, CompareMethod.Binary)
        lSegbisContentUDF = ReplaceStr(lSegbisContentUDF, "[gün]", lTarih, 1, -1, CompareMethod.Binary)
        lSegbisContentUDF = ReplaceStr(lSegbisContentUDF, "[saat]", lSaat, 1, -1, CompareMethod.Binary)
        lSegbisContentUDF = ReplaceStr(lSegbisContentUDF, "[tarih]", Tarihle(Now.ToString), 1, -1, CompareMethod.Binary)
        lSegbisContentUDF = ReplaceStr(lSegbisContentUDF, "[uzlaştırmacı]", UpperText(Isim), 1, -1, CompareMethod.Binary)
        lSegbisContentUDF = ReplaceStr(lSegbisContentUDF, "[sicil]", Sicil, 1, -1, CompareMethod.Binary)
        lSegbisContentUDF = ReplaceStr(lSegbisContentUDF, "[adresim]", UpperText(Adresim), 1, -1, CompareMethod.Binary)
        lSegbisContentUDF = ReplaceStr(lSegbisContentUDF, "[telefonum]", Telefonum, 1, -1, CompareMethod.Binary)

        ' Matches earlier files for the same party in this case folder: the name, a space and a
        ' dd.MM.yyyy stamp, so another party whose name begins with this one is not matched.
        Dim FileNameSegbis As String = "segbis " & FixPath(lRowTarafCell.Item("kisiKurumAdi").Value & "") & " ??.??.????"

        ' Each branch first looks for earlier files of its extension for this party, then writes
        ' the new one.
        If lMethod = 0 Then 'UDF oluştur
            Dim lExt As String = ".udf"
            ' In the search pattern, each "?" matches exactly one character, so only names ending
            ' in a full stamp pattern are listed.
            Dim Files() As String = System.IO.Directory.GetFiles(MyDocumentsPath & "\" & lDosyaPath, FileNameSegbis & lExt, SearchOption.TopDirectoryOnly)
            For Each File As String In Files
                File = System.IO.Path.GetFileName(File)
                ' Removing the "segbis <party>" prefix and the extension leaves only the stamp.
                ' For "segbis X dd.MM.yyyy.udf", that is "dd.MM.yyyy", which the message then
                ' shows.
                Dim lResBelge As String = ReplaceStr(ReplaceStr(File, "segbis " & FixPath(lRowTarafCell.Item("kisiKurumAdi").Value & ""), "", 1, -1, CompareMethod.Text), lExt, "", 1, -1, CompareMethod.Text).Trim
                ' Only the first match is asked about. Answering yes leaves the loop, and
                ' answering no skips creating the file.
                If lResBelge <> "" Then
                    If MsgBox("Bu belge " & lResBelge & " tarihinde düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", vbQuestion + vbYesNo, "Elreto Uzlaştırmacı Uygulaması") <> vbYes Then
                        GoTo ExitSub
                    Else
                        Exit For
                    End If
                Else
                    If MsgBox("Bu belge daha önce düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", vbQuestion + vbYesNo, "Elreto Uzlaştırmacı Uygulaması") <> vbYes Then
                        GoTo ExitSub
                    Else
                        Exit For
                    End If
                End If
            Next
            ' CreateUDF receives the filled markup and the case folder name.
            CreateUDF(PathUDF, lSegbisContentUDF, lDosyaPath)
            GoTo ExitSub
        ElseIf lMethod = 1 Then 'WORD oluştur
            Dim lWorLibre As String = ""
            ' When both editors are present, the choice stored for the current txtTC value is
            ' used. The user is asked only when nothing is stored.
            If IsWordInstalled() And IsLibreInstalled() Then
                lWorLibre = ""
                Dim command As SQLiteCommand = New SQLiteCommand
                command.Connection = Connection
                command.CommandType = CommandType.Text
                ' The outer query returns one row of table tc, and the subquery picks this user's
                ' defaultdoc, with '' when no row matches. If tc is empty, ExecuteScalar returns
                ' Nothing, which VB compares as equal to "".
                command.CommandText = "SELECT ifnull((select defaultdoc from tc where tcme=@tcme),'') AS defaultdoc FROM tc LIMIT 1"
                command.Parameters.AddWithValue("@tcme", txtTC.Text)
                Using com As SQLiteCommand = command
                    lWorLibre = com.ExecuteScalar
                End Using
                If lWorLibre = "" Then
                    Dim msgResult2 As Object = MsgBoxResult.Cancel
                    ' The three custom labels map onto the Yes/No/Cancel results: Yes means Word,
                    ' No means LibreOffice, and anything else ends the call.
                    msgResult2 = MessageBoxEx("WORD|LIBRE|Vazgeç", "Sisteminizde hem Microsoft Office Word hem de LibreOffice Writer uygulamaları mevcut. Bu belgeyi her ikisi ile de açabilirsiniz." & vbCrLf & vbCrLf & "Hangi uygulamayı kullanmak istersiniz?", "Elreto Uzlaştırmacı Uygulaması", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                    If msgResult2 = MsgBoxResult.Yes Then
                        lWorLibre = "WORD"
                    ElseIf msgResult2 = MsgBoxResult.No Then
                        lWorLibre = "LIBRE"
                    Else
                        GoTo ExitSub
                    End If
                    msgResult2 = MsgBoxResult.Cancel
                    ' If the user agrees, the choice is stored so that later calls skip this
                    ' question.
                    msgResult2 = MsgBox("Bundan sonra, bu tip belgeleri açmak için " & lWorLibre & " uygulamasını varsayılan olarak kullanmak ister misiniz?", vbQuestion + vbYesNo, "Elreto Uzlaştırmacı Uygulaması")
                    If msgResult2 = MsgBoxResult.Yes Then
                        Dim command2 As SQLiteCommand = New SQLiteCommand
                        command2.Connection = Connection
                        command2.CommandType = CommandType.Text
                        ' The UPDATE changes only an existing tc row for this txtTC value; it
                        ' never inserts one.
                        command2.CommandText = "update tc set defaultdoc=@defaultdoc where tcme=@tcme"
                        command2.Parameters.AddWithValue("@defaultdoc", lWorLibre)
                        command2.Parameters.AddWithValue("@tcme", txtTC.Text)
                        Using com As SQLiteCommand = command2
                            com.ExecuteNonQuery()
                        End Using
                    End If
                End If
            ElseIf IsWordInstalled() Then
                ' With only one editor installed, it is used without asking.
                lWorLibre = "WORD"
            ElseIf IsLibreInstalled() Then
                lWorLibre = "LIBRE"
            Else
                MsgBox("Sisteminizde bu belge tipini açmak için kullanılabilecek (Microsoft Office Word, LibreOffice Writer, OpenOffice vb.) uygulamalar bulunamadı.", MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması")
                GoTo ExitSub
            End If
            ' The same check for earlier files as in the UDF branch, here for .docx.
            Dim lExt As String = ".docx"
            Dim Files() As String = System.IO.Directory.GetFiles(MyDocumentsPath & "\" & lDosyaPath, FileNameSegbis & lExt, SearchOption.TopDirectoryOnly)
            For Each File As String In Files
                File = System.IO.Path.GetFileName(File)
                Dim lResBelge As String = ReplaceStr(ReplaceStr(File, "segbis " & FixPath(lRowTarafCell.Item("kisiKurumAdi").Value & ""), "", 1, -1, CompareMethod.Text), lExt, "", 1, -1, CompareMethod.Text).Trim
                If lResBelge <> "" Then
                    If MsgBox("Bu belge " & lResBelge & " tarihinde düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", vbQuestion + vbYesNo, "Elreto Uzlaştırmacı Uygulaması") <> vbYes Then
                        GoTo ExitSub
                    Else
                        Exit For
                    End If
                Else
                    If MsgBox("Bu belge daha önce düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", vbQuestion + vbYesNo, "Elreto Uzlaştırmacı Uygulaması") <> vbYes Then
                        GoTo ExitSub
                    Else
                        Exit For
                    End If
                End If
            Next

            ' This is True only if the file did not exist before, so the failure path below
            ' deletes only a file this call created.
            Dim lRewrite As Boolean = Not System.IO.File.Exists(PathDOCX)
            ' The DOCX template comes from resources as bytes. If it is missing, no file is
            ' written.
            Dim fileOrgin As Byte() = ResourceSet.GetObject("segbis")
            If fileOrgin Is Nothing Then GoTo ExitSub

            ' The template is written to the output path, replacing any existing file of the same
            ' name.
            System.IO.File.WriteAllBytes(PathDOCX, fileOrgin)

            ' segbis_content holds document.xml text with tokens wrapped in "Ø". Most values pass
            ' through SecurityElement.Escape, so characters such as &, < and > do not break the
            ' XML.
            Dim lSegbisContent As String = segbis_content
            lSegbisContent = ReplaceStr(lSegbisContent, "ØsavcılıkØ", System.Security.SecurityElement.Escape(UpperText(lRowDosyaCell.Item("birimAdi").Value.ToString)), 1, -1, CompareMethod.Text)
            lSegbisContent = ReplaceStr(lSegbisContent, "ØuzlaştırmanoØ", System.Security.SecurityElement.Escape(lRowDosyaCell.Item("esasNo").Value.ToString), 1, -1, CompareMethod.Text)
            lSegbisContent = ReplaceStr(lSegbisContent, "ØgörevtarihiØ", Tarihle(IIf(Strings.Left(lRowDosyaCell.Item("gorevlendirmeTarihi").Value.ToString.Trim, 10) = "31.12.3000", "", lRowDosyaCell.Item("gorevlendirmeTarihi").Value), False), 1, -1, CompareMethod.Text)
            lSegbisContent = ReplaceStr(lSegbisContent, "ØsıfatØ", System.Security.SecurityElement.Escape(UpperText(lRowTarafCell.Item("tarafSifati").Value.ToString)), 1, -1, CompareMethod.Text)
            lSegbisContent = ReplaceStr(lSegbisContent, "ØtarafØ", System.Security.SecurityElement.Escape(UpperText(lRowTarafCell.Item("kisiKurumAdi").Value.ToString)), 1, -1, CompareMethod.Text)
            lSegbisContent = ReplaceStr(lSegbisContent, "ØtcnoinØ", System.Security.SecurityElement.Escape("(" & lRowTarafCell.Item("tcNo").Value.ToString & ")"), 1, -1, CompareMethod.Text)
            lSegbisContent = ReplaceStr(lSegbisContent, "ØcezaeviØ", System.Security.SecurityElement.Escape(lCezaevi), 1, -1, CompareMethod.Text)
            lSegbisContent = ReplaceStr(lSegbisContent, "ØhükümlüØ", System.Security.SecurityElement.Escape(lHukumlu), 1, -1, CompareMethod.Text)
            lSegbisContent = ReplaceStr(lSegbisContent, "ØgünØ", System.Security.SecurityElement.Escape(lTarih), 1, -1, CompareMethod.Text)
            lSegbisContent = ReplaceStr(lSegbisContent, "ØsaatØ", System.Security.SecurityElement.Escape(lSaat), 1, -1, CompareMethod.Text)
            lSegbisContent = ReplaceStr(lSegbisContent, "ØtarihØ", Tarihle(Now.ToString), 1, -1, CompareMethod.Text)
            lSegbisContent = ReplaceStr(lSegbisContent, "ØuzlaştırmacıØ", System.Security.SecurityElement.Escape(UpperText(Isim)), 1, -1, CompareMethod.Text)
            lSegbisContent = ReplaceStr(lSegbisContent, "ØsicilØ", System.Security.SecurityElement.Escape(Sicil), 1, -1, CompareMethod.Text)
            lSegbisContent = ReplaceStr(lSegbisContent, "ØadresimØ", System.Security.SecurityElement.Escape(UpperText(Adresim)), 1, -1, CompareMethod.Text)
            lSegbisContent = ReplaceStr(lSegbisContent, "ØtelefonumØ", System.Security.SecurityElement.Escape(Telefonum), 1, -1, CompareMethod.Text)

            ' The error state is cleared here, so the Err.Number test below reflects only the
            ' archive rewrite.
            Err.Clear()
            If lSegbisContent <> "" Then
                ' The archive is opened in Update mode so one entry can be replaced in place. The
                ' entry is matched by its name without folder, compared in upper case.
                Using lZip As ZipArchive = ZipFile.Open(PathDOCX, ZipArchiveMode.Update)
                    For Each file As ZipArchiveEntry In lZip.Entries
                        If UpperText(file.Name) = "DOCUMENT.XML" Then
                            If file IsNot Nothing Then
                                ' The first writer cuts the entry to zero length, and the second
                                ' writes the new text from the start. Without the cut, content
                                ' shorter than the template's would leave old trailing bytes and
                                ' corrupt the XML.
                                Using lSW As New StreamWriter(file.Open())
                                    lSW.BaseStream.SetLength(0)
                                    lSW.Flush()
                                End Using
                                Using lSW As New StreamWriter(file.Open())
                                    lSW.BaseStream.Seek(0, SeekOrigin.Begin)
                                    lSW.Write(lSegbisContent)
                                    lSW.Flush()
                                End Using
                            End If
                        End If
                    Next
                End Using
            End If

            ' Word is tried before LibreOffice. Each launch gets the quoted path as its argument
            ' and then jumps to ExitSub, so only one editor starts.
            If Err.Number = 0 Then
                If (IsWordInstalled() And (lWorLibre = "" Or lWorLibre = "WORD")) Then
                    Dim oProcessStartInfo As New ProcessStartInfo
                    oProcessStartInfo.WorkingDirectory = AppPath
                    oProcessStartInfo.UseShellExecute = True
                    ' The executable path is passed through To83 before the shell starts it.
                    oProcessStartInfo.FileName = To83(WordExe)
                    oProcessStartInfo.Arguments = " /n " & Chr(34) & PathDOCX & Chr(34)
                    System.Diagnostics.Process.Start(oProcessStartInfo)
                    GoTo ExitSub
                End If
                If (IsLibreInstalled() And (lWorLibre = "" Or lWorLibre = "LIBRE")) Then
                    Dim oProcessStartInfo As New ProcessStartInfo
                    oProcessStartInfo.WorkingDirectory = AppPath
                    oProcessStartInfo.UseShellExecute = True
                    oProcessStartInfo.FileName = To83(LibreExe)
                    oProcessStartInfo.Arguments = " -o " & Chr(34) & PathDOCX & Chr(34)
                    System.Diagnostics.Process.Start(oProcessStartInfo)
                    GoTo ExitSub
                End If
            Else
                ' When the rewrite failed, a file this call created is removed, so a broken
                ' document is not left behind.
                If lRewrite = True Then My.Computer.FileSystem.DeleteFile(PathDOCX)
                MsgBox("Belge hazırlanırken bir hata oluştu.", MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması")
            End If
            GoTo ExitSub
        ElseIf lMethod = 2 Then 'TIF oluştur
            Dim lExt As String = ".tif"
            Dim Files() As String = System.IO.Directory.GetFiles(MyDocumentsPath & "\" & lDosyaPath, FileNameSegbis & lExt, SearchOption.TopDirectoryOnly)
            For Each File As String In Files
                File = System.IO.Path.GetFileName(File)
                Dim lResBelge As String = ReplaceStr(ReplaceStr(File, "segbis " & FixPath(lRowTarafCell.Item("kisiKurumAdi").Value & ""), "", 1, -1, CompareMethod.Text), lExt, "", 1, -1, CompareMethod.Text).Trim
                If lResBelge <> "" Then
                    If MsgBox("Bu belge " & lResBelge & " tarihinde düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", vbQuestion + vbYesNo, "Elreto Uzlaştırmacı Uygulaması") <> vbYes Then
                        GoTo ExitSub
                    Else
                        Exit For
                    End If
                Else
                    If MsgBox("Bu belge daha önce düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", vbQuestion + vbYesNo, "Elreto Uzlaştırmacı Uygulaması") <> vbYes Then
                        GoTo ExitSub
                    Else
                        Exit For
                    End If
                End If
            Next
            CreateTIF(PathTIF, lSegbisContentUDF, lDosyaPath)
            GoTo ExitSub
        Else
            ' Any other lMethod value makes no document.
            GoTo ExitSub
        End If

' Every path that passed the date prompt ends here, and the saved cursor is restored. The panels
' were already re-enabled after the wait loop.
ExitSub:
        Me.Cursor = lCursor
    End Sub

End Class
