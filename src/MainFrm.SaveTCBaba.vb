' Handles three jobs for the main form: it records which document types and file extensions each
' document query holds, it stores a party's T.C. number, and it stores a party's father's name.
' The document-type list is stored in the SQLite Dosya table and in the DosyaList grid. Shell
' icons for new extensions are cached in ImageList1, and the status bar and download counters are
' reset at the end. The party-row selection handler shows the selected row's info text. When some
' identity fields are blank, it passes that text on to SaveAnaBabaDoğum. SaveTC and SaveBaba clean
' their input, then update the TarafList grid row and the matching Taraf row, keyed by tcme,
' dosyaId and guncelKisiKurumNo.
Imports System.Xml.XPath
Imports System.Data.SQLite
Imports System.Security
Imports System.IO
Imports OpenQA.Selenium
Imports OpenQA.Selenium.PhantomJS
Imports OpenQA.Selenium.Chrome
Imports OpenQA.Selenium.IE
Imports OpenQA.Selenium.Firefox
Imports System.Security.Cryptography
Imports System.Runtime.InteropServices

Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Parses "~"-separated entries of the form evrakQueryId=evraktype=filetype. Each query's
    ''' entries are merged into one ";"-joined string and written out whenever the query id changes
    ''' and after the last entry. For example, "5=PDF=pdf~5=UDF=udf~7=X=" writes
    ''' "5=PDF=pdf;5=UDF=udf" for query 5 when 7 arrives, assuming row 5 held nothing before. It
    ''' then writes "7=X=" for query 7 at the end.
    ''' </summary>
    Private Sub SaveFileTypes(sendfiletypes As String)
        ' Any failing statement is skipped and execution carries on with the next one, so
        ' malformed entries do not stop the loop.
        On Error Resume Next

        If sendfiletypes.Trim = "" Then Exit Sub
        Dim evrakQueryIdOld = ""
        Dim evraktypes = ""
        Dim evrakQueryId, evraktype, filetype, filetypetmp

        Dim derkaplar As String() = Split(sendfiletypes, "~")
        For derkap As Integer = derkaplar.GetLowerBound(0) To derkaplar.GetUpperBound(0)
            Application.DoEvents()

            ' The values are reset per entry. An entry with only two parts fails on the third
            ' Split index and keeps filetype as "", so it is treated as the "generic" icon.
            evraktype = ""
            filetype = ""
            evrakQueryId = Split(derkaplar(derkap), "=")(0).Trim
            evraktype = Split(derkaplar(derkap), "=")(1).Trim
            filetype = Split(derkaplar(derkap), "=")(2).Trim

            filetypetmp = filetype
            ' To get the shell icon for an extension, a one-byte file named after it is written to
            ' AppPath, queried with SHGetFileInfo and deleted again. For example, "pdf" becomes
            ' "pdf.pdf", and an empty extension becomes a file named "generic". The icon is stored
            ' under that key and its native handle is released after the copy is added.
            If Not ImageList1.Images.ContainsKey(IIf(filetype = "", "generic", filetype)) Then
                shinfo = New SHFILEINFO
                IO.File.WriteAllText(AppPath & "\" & IIf(filetype = "", "generic", filetype) & IIf(filetype = "", "", "." & filetype), "1")

                Dim JRConv = (AppPath & "\" & IIf(filetype = "", "generic", filetype) & IIf(filetype = "", "", "." & filetype))
                SHGetFileInfo(JRConv, FILE_ATTRIBUTE_NORMAL, shinfo, Marshal.SizeOf(shinfo), SHGFI_ICON)

                My.Computer.FileSystem.DeleteFile(AppPath & "\" & IIf(filetype = "", "generic", filetype) & IIf(filetype = "", "", "." & filetype))

                ImageList1.Images.Add(IIf(filetype = "", "generic", filetype), Icon.FromHandle(shinfo.hIcon))
                DestroyIcon(shinfo.hIcon)
                shinfo = New SHFILEINFO
            End If

            ' The folder icon is taken from the Windows directory once and cached under the key
            ' "folder".
            If Not ImageList1.Images.ContainsKey("folder") Then
                filetypetmp = Environment.GetFolderPath(Environment.SpecialFolder.Windows)
                shinfo = New SHFILEINFO
                SHGetFileInfo(filetypetmp, FILE_ATTRIBUTE_NORMAL, shinfo, Marshal.SizeOf(shinfo), SHGFI_ICON)
                ImageList1.Images.Add("folder", Icon.FromHandle(shinfo.hIcon))
                DestroyIcon(shinfo.hIcon)
                shinfo = New SHFILEINFO
            End If
            filetypetmp = filetype

            If evrakQueryId <> "" And evraktype <> "" Then
                ' Tree node images are refreshed only when the whole input string contains the
                ' selected DosyaList row's dosyaId followed by "=".
                If InStr(1, sendfiletypes, DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("dosyaId").Value.ToString.Trim & "=") > 0 Then
                    GetRealNodeForImage(EvrakTree.Nodes("Dosyadaki Tüm Evraklar"), evraktype, filetypetmp)
                    GetRealNodeForImage(EvrakTree.Nodes("Son Eklenen 20 Evrak"), evraktype, filetypetmp)
                End If

                ' A new query id first flushes the accumulated string of the previous id to the
                ' database and its grid row. It then seeds the string from the new id's current
                ' evrakTypes cell, so entries already stored are kept.
                If evrakQueryId <> evrakQueryIdOld Then
                    If evraktypes <> "" Then
                        Using Command As New SQLiteCommand
                            Command.Connection = Connection
                            Command.CommandType = CommandType.Text
                            Command.CommandText = "update Dosya set evraktypes=@evraktypes where evrakQueryId=@evrakQueryId"
                            Command.Parameters.AddWithValue("@evraktypes", evraktypes)
                            Command.Parameters.AddWithValue("@evrakQueryId", evrakQueryIdOld)

                            Command.ExecuteNonQuery()
                        End Using

                        For i = 0 To DosyaList.ListObject.Rows.Count - 1
                            Application.DoEvents()

                            If DosyaList.ListObject.Rows(i).Cells("evrakQueryId").Value.ToString = evrakQueryIdOld Then
                                DosyaList.ListObject.Rows(i).Cells("evrakTypes").Value = evraktypes
                                Exit For
                            End If
                        Next
                    End If

                    evraktypes = ""
                    For i = 0 To DosyaList.ListObject.Rows.Count - 1
                        Application.DoEvents()

                        If DosyaList.ListObject.Rows(i).Cells("evrakQueryId").Value.ToString = evrakQueryId Then
                            evraktypes = DosyaList.ListObject.Rows(i).Cells("evrakTypes").Value.ToString
                            If String.IsNullOrEmpty(evraktypes) Then
                                evraktypes = ""
                                Exit For
                            End If
                            Exit For
                        End If
                    Next
                End If

                ' The triple is appended only if it is not already present, compared
                ' case-insensitively. Repeated input therefore does not duplicate entries.
                If InStr(1, evraktypes, evrakQueryId & "=" & evraktype & "=" & filetype, CompareMethod.Text) <= 0 Then evraktypes &= IIf(evraktypes <> "", ";", "") & evrakQueryId & "=" & evraktype & "=" & filetype

                ' The final flush runs inside the non-empty id and type check. It happens only
                ' when the last entry itself has both values.
                If derkap >= derkaplar.GetUpperBound(0) And evraktypes <> "" Then
                    Using Command As New SQLiteCommand
                        Command.Connection = Connection
                        Command.CommandType = CommandType.Text
                        Command.CommandText = "update Dosya set evraktypes=@evraktypes where evrakQueryId=@evrakQueryId"
                        Command.Parameters.AddWithValue("@evraktypes", evraktypes)
                        Command.Parameters.AddWithValue("@evrakQueryId", evrakQueryId)

                        Command.ExecuteNonQuery()
                    End Using

                    For i = 0 To DosyaList.ListObject.Rows.Count - 1
                        Application.DoEvents()

                        If DosyaList.ListObject.Rows(i).Cells("evrakQueryId").Value.ToString = evrakQueryId Then
                            DosyaList.ListObject.Rows(i).Cells("evrakTypes").Value = evraktypes
                            Exit For
                        End If
                    Next
                End If

                evrakQueryIdOld = evrakQueryId
            End If
        Next

        StatusLabel4.Image = Nothing
        ToolStripProgressBar1.ProgressBar.Value = 0
        ToolStripProgressBar1.ProgressBar.Visible = False

        If isConnected = True Then
            StatusLabel4.ForeColor = Color.DarkGreen

            ' The label width is the measured text width plus 2 pixels, with a minimum of 65.
            StatusLabel4.Width = IIf(TextRenderer.MeasureText("Portal Aktif", StatusLabel4.Font).Width + 2 < 65, 65, TextRenderer.MeasureText("Portal Aktif", StatusLabel4.Font).Width + 2)

            StatusLabel4.Text = "Portal Aktif"
        Else
            StatusLabel4.ForeColor = Color.DarkRed

            StatusLabel4.Width = IIf(TextRenderer.MeasureText("Portal Pasif", StatusLabel4.Font).Width + 2 < 65, 65, TextRenderer.MeasureText("Portal Pasif", StatusLabel4.Font).Width + 2)

            StatusLabel4.Text = "Portal Pasif"

            ' The session id is cleared whenever the portal is reported as disconnected.
            JSESSIONID = ""
        End If

        ' A summary is shown only for a bulk download of more than one document. A non-empty
        ' EvrakMenu.Tag selects the messages that report failed documents.
        If Downloading = "ALL" Then
            If DownloadWillCount > 1 Then
                If EvrakMenu.Tag <> "" Then
                    If DownloadedCount <= 0 Then
                        MsgBox("Seçilen klasör içindeki " & DownloadWillCount & " adet evrakın hiçbiri kaydedilemedi.", MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması")
                    Else
                        MsgBox("Seçilen klasör içindeki " & DownloadWillCount & " adet evrakın " & DownloadedCount & " adedinin kaydedilmesi tamamlandı." & Chr(13) & Chr(10) & "Ancak " & DownloadWillCount - DownloadedCount & " evrakın kaydedilmesi başarısız oldu.", MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması")
                    End If
                Else
                    MsgBox("Seçilen klasör içindeki " & DownloadedCount & " adet evrakın kaydedilmesi tamamlandı.", MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması")
                End If
            End If
        End If

        ' The counters and mode are cleared so the next download starts from zero.
        DownloadedCount = 0
        DownloadWillCount = 0
        Downloading = ""

    End Sub

    ''' <summary>
    ''' lRow is 1-based, so every grid access uses lRow - 1.
    ''' </summary>
    Private Sub TarafList_SelectionChange(ByVal OldRow As Long, ByVal lRow As Long) Handles TarafList.SelectionChange
        On Error Resume Next

        TarafList(OldRow).Refresh()
        TarafList(lRow).Refresh()

        Dim bilgi = ""

        ' The stored info text encodes apostrophes as "<apos>", and they are restored here before
        ' display.
        bilgi = ReplaceStr(TarafList.ListObject.Rows(lRow - 1).Cells("bilgi").Value.ToString.Trim, "<apos>", "'", 1, -1, CompareMethod.Text)

        If InStr(1, bilgi, ":") > 0 Then
            Dim MyStart = InStr(1, bilgi, TarafList.ListObject.Rows(lRow - 1).Cells("bilgi").Value.ToString.Trim)
            Dim PointStart = InStr(1, bilgi, ":")
            If PointStart < MyStart Then bilgi = Mid(bilgi, InStr(1, bilgi, ":") + 1).Trim
        End If

        TxtBilgi.Text = bilgi

        ' The info panel and its splitter are shown only when there is text to show.
        PanelBilgi.Visible = If(TxtBilgi.Text <> "", True, False)
        HSplit1.Visible = PanelBilgi.Visible

        If bilgi <> "" Then
            ' If any of father, mother, birthplace or birth date is blank, the info text is handed
            ' to SaveAnaBabaDoğum with the zero-based row index and False as its last argument.
            If TarafList.ListObject.Rows(lRow - 1).Cells("baba").Value.ToString.Trim = "" Or TarafList.ListObject.Rows(lRow - 1).Cells("ana").Value.ToString.Trim = "" Or TarafList.ListObject.Rows(lRow - 1).Cells("doğumyeri").Value.ToString.Trim = "" Or TarafList.ListObject.Rows(lRow - 1).Cells("doğumtarihi").Value.ToString.Trim = "" Then
                SaveAnaBabaDoğum(TarafList.ListObject.Rows(lRow - 1).Cells("tcme").Value.ToString, TarafList.ListObject.Rows(lRow - 1).Cells("dosyaId").Value.ToString, lRow - 1, bilgi, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the cleaned number when it is saved. It returns Nothing when validation fails or the
    ''' change is declined.
    ''' </summary>
    Private Function SaveTC(bilgi As String, lRow As String, Optional IsShowMessage As Boolean = True) As String
        On Error Resume Next

        Dim Bilgix = ""
        ' Keeps only the characters found in Rakamlar, so "TC: 123 45" becomes "12345" before
        ' validation.
        For i = 1 To Len(bilgi)
            If InStr(1, Rakamlar, Mid(bilgi, i, 1), CompareMethod.Text) > 0 Then Bilgix += Mid(bilgi, i, 1)
        Next

        bilgi = Bilgix

        ' CheckTC returns an empty string for a valid number; anything else is the message shown
        ' to the user.
        Dim mret = CheckTC(bilgi)

        If mret <> "" Then
            MsgBox(mret, MsgBoxStyle.OkOnly, "Elreto Uzlaştırmacı Uygulaması")
        Else
            bilgi = bilgi.Trim()

            ' Confirmation is asked only when the row already holds a different non-empty number.
            If TarafList.ListObject.Rows(lRow - 1).Cells("tcNo").Value.ToString.Trim <> "" And TarafList.ListObject.Rows(lRow - 1).Cells("tcNo").Value <> bilgi Then
                Dim wSilinentbl = MsgBox("Seçili tarafın T.C. Kimlik Numarası '" & bilgi & "' olarak değiştirilecek. Emin misiniz?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "Elreto Uzlaştırmacı Uygulaması")
                If wSilinentbl <> MsgBoxResult.Yes Then
                    Exit Function
                End If
            End If

            TarafList.ListObject.Rows(lRow - 1).Cells("tcNo").Value = bilgi

            ' The grid cell is updated first. The Taraf row is then matched on the same three key
            ' cells that identify this party in the grid.
            Using Command As New SQLiteCommand
                Command.Connection = Connection
                Command.CommandType = CommandType.Text
                Command.CommandText = "update Taraf set tcNo=@tcNo where tcme=@tcme and dosyaId=@dosyaId and guncelKisiKurumNo=@guncelKisiKurumNo"
                Command.Parameters.AddWithValue("@tcNo", bilgi)
                Command.Parameters.AddWithValue("@tcme", TarafList.ListObject.Rows(lRow - 1).Cells("tcme").Value.ToString.Trim)
                Command.Parameters.AddWithValue("@dosyaId", TarafList.ListObject.Rows(lRow - 1).Cells("dosyaId").Value.ToString.Trim)
                Command.Parameters.AddWithValue("@guncelKisiKurumNo", TarafList.ListObject.Rows(lRow - 1).Cells("guncelKisiKurumNo").Value.ToString.Trim)

                Command.ExecuteNonQuery()
            End Using

            TarafList.ReDraw(lRow, True)

            Return bilgi
        End If
    End Function

    ''' <summary>
    ''' Returns the normalized upper-case name when it is saved. It returns Nothing if the name
    ''' holds a disallowed character or the user declines the change.
    ''' </summary>
    Private Function SaveBaba(bilgi As String, lRow As String, Optional IsShowMessage As Boolean = True) As String
        On Error Resume Next

        ' The loop repeats until no double spaces, ablative suffixes ("'den", "'dan" and their
        ' spaced forms), the words "oğlu"/"kızı" or "<apos>" markers remain. Each pass can expose
        ' a new match.
        While InStr(1, bilgi, "  ") > 0 Or InStr(1, bilgi, "'den", CompareMethod.Text) > 0 Or InStr(1, bilgi, "'dan", CompareMethod.Text) > 0 Or InStr(1, bilgi, "' den", CompareMethod.Text) > 0 Or InStr(1, bilgi, "' dan", CompareMethod.Text) > 0 Or InStr(1, bilgi, "oğlu", CompareMethod.Text) > 0 Or InStr(1, bilgi, "kızı", CompareMethod.Text) > 0 Or InStr(1, bilgi, "<apos>") > 0
            bilgi = ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(bilgi, "  ", " ", 1, -1, CompareMethod.Text), "' den", "", 1, -1, CompareMethod.Text), "' dan", "", 1, -1, CompareMethod.Text), "'den", "", 1, -1, CompareMethod.Text), "'dan", "", 1, -1, CompareMethod.Text), "oğlu", "", 1, -1, CompareMethod.Text), "kızı", "", 1, -1, CompareMethod.Text), "<apos>", "'", 1, -1, CompareMethod.Text).Trim()
        End While

        ' Anything from the first remaining apostrophe onward is dropped. For example, "Ali'nin
        ' oğlu" becomes "Ali'nin" in the loop, then "Ali" here.
        If InStr(1, bilgi, "'") > 0 Then bilgi = ReplaceStr(Strings.Left(bilgi, (InStr(1, bilgi, "'") - 1)), "'", "", 1, -1, CompareMethod.Text).Trim

        bilgi = UpperText(bilgi, False)
        bilgi = bilgi.Trim

        ' Every character must be in HarflerTR and must not be in Rakamlar. An empty name has no
        ' characters to check and passes.
        For i = 1 To Len(bilgi)
            If InStr(1, HarflerTR, Mid(bilgi, i, 1)) <= 0 Or InStr(1, Rakamlar, Mid(bilgi, i, 1)) > 0 Then
                If IsShowMessage = True Then MsgBox("Geçersiz isim.", MsgBoxStyle.OkOnly, "Elreto Uzlaştırmacı Uygulaması")
                Exit Function
            End If
        Next

        ' The existing value is compared after applying UpperText to it as well. With
        ' IsShowMessage False, a different existing name is overwritten without asking.
        If TarafList.ListObject.Rows(lRow - 1).Cells("baba").Value.ToString.Trim <> "" And UpperText(TarafList.ListObject.Rows(lRow - 1).Cells("baba").Value.ToString, False) <> bilgi Then
            If IsShowMessage = True Then
                Dim wSilinentbl = MsgBox("Seçili tarafın Baba Adı '" & bilgi & "' olarak değiştirilecek. Emin misiniz?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "Elreto Uzlaştırmacı Uygulaması")
                If wSilinentbl <> MsgBoxResult.Yes Then
                    Exit Function
                End If
            End If
        End If

        TarafList.ListObject.Rows(lRow - 1).Cells("baba").Value = bilgi

        Using Command As New SQLiteCommand
            Command.Connection = Connection
            Command.CommandType = CommandType.Text
            Command.CommandText = "update Taraf set baba=@baba where tcme=@tcme and dosyaId=@dosyaId and guncelKisiKurumNo=@guncelKisiKurumNo"
            Command.Parameters.AddWithValue("@baba", bilgi)
            Command.Parameters.AddWithValue("@tcme", TarafList.ListObject.Rows(lRow - 1).Cells("tcme").Value.ToString.Trim)
            Command.Parameters.AddWithValue("@dosyaId", TarafList.ListObject.Rows(lRow - 1).Cells("dosyaId").Value.ToString.Trim)
            Command.Parameters.AddWithValue("@guncelKisiKurumNo", TarafList.ListObject.Rows(lRow - 1).Cells("guncelKisiKurumNo").Value.ToString.Trim)

            Command.ExecuteNonQuery()
        End Using

        TarafList.ReDraw(lRow, True)

        ' The result is returned by assigning to the function name.
        SaveBaba = bilgi

    End Function
End Class
