' Extracts per-row details for TarafList from a document attached to an evrak tree node whose text
' contains İddianame, and supplies helpers that test for or strip the characters held in Rakamlar
' and HarflerTR. GetAnaBaba takes the document text from the iddianame cell of the matching
' DosyaList row or, when that is empty, downloads the document, saves it under MyDocumentsPath and
' unzips its .udf archive to read content.xml. The text between the content tags is split into
' lines, and the first line naming each TarafList row's kisikurumAdi is normalized and written to
' both the grid and the Taraf table. Timers are stopped on entry and restarted at the single exit
' label, and the shared flags bCancel and CancelSelectedIndex are polled throughout so the user
' can abort.
Imports System.Data.SQLite
Imports System.IO
Imports System.IO.Compression

Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True as soon as any character of cText also occurs in Rakamlar, compared
    ''' case-insensitively; blank or whitespace-only text returns False without scanning.
    ''' </summary>
    Private Function IsContainNumber(cText As String) As Boolean
        On Error Resume Next
        If (cText.Trim = "") Then
            Return False
        End If
        For i As Integer = 1 To Len(cText)
            If (InStr(1, Rakamlar, Mid(cText, i, 1), CompareMethod.Text) > 0) Then
                Return True
            End If
        Next i
        Return False
    End Function

    ''' <summary>
    ''' Removes every character listed in Rakamlar from cText, repeating whole passes until
    ''' IsContainNumber reports none left, so the result holds no Rakamlar character; text without
    ''' any is returned unchanged.
    ''' </summary>
    Private Function ClearNumber(cText As String) As String
        On Error Resume Next
        Do While (IsContainNumber(cText))
            For j As Integer = 1 To Len(Rakamlar)
                cText = ReplaceStr(cText, Mid(Rakamlar, j, 1), "", 1, -1, CompareMethod.Text)
            Next j
        Loop
        Return cText
    End Function

    ''' <summary>
    ''' Same test as IsContainNumber but against the HarflerTR set, again case-insensitive with
    ''' blank input giving False.
    ''' </summary>
    Private Function IsContainChar(cText As String) As Boolean
        On Error Resume Next
        If (cText.Trim = "") Then
            Return False
        End If
        For i As Integer = 1 To Len(cText)
            If (InStr(1, HarflerTR, Mid(cText, i, 1), CompareMethod.Text) > 0) Then
                Return True
            End If
        Next i
        Return False
    End Function

    ''' <summary>
    ''' Strips every HarflerTR character from cText, looping until IsContainChar finds none; for
    ''' example, any character present in HarflerTR is dropped and the rest keep their order.
    ''' </summary>
    Private Function ClearChar(cText As String) As String
        On Error Resume Next
        Do While (IsContainChar(cText))
            For j As Integer = 1 To Len(HarflerTR)
                cText = ReplaceStr(cText, Mid(HarflerTR, j, 1), "", 1, -1, CompareMethod.Text)
            Next j
        Loop
        Return cText
    End Function

    Private Sub GetAnaBaba(gTC As String, gDosyaId As String, dNode As TreeNode)
        On Error Resume Next
        Dim gAnaEvrakId = ""
        Dim gEvrakId = ""
        Dim gEvrakText = ""
        Dim gEvrakText2 = ""
        Dim gIddianame = ""
        Dim rowIndex = -1
        ' The timer state returned here is handed back to StartTimers at ExitGetAnaBaba, which
        ' every exit path reaches.
        Dim aWasRunning = StopTimers()

        ' SelectedRow is 1-based, hence the -1; without an esasNo and evrakQueryId on the selected
        ' row no download path or query id can be formed.
        If ((DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("esasNo").Value.ToString.Trim = "") Or (DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("evrakQueryId").Value.ToString.Trim = "")) Then
            GoTo ExitGetAnaBaba
        End If

        ' Both spellings are checked because the node text may use either the dotted or the plain
        ' capital I.
        If (InStr(1, dNode.Text, "İddianame", CompareMethod.Text) > 0 Or InStr(1, dNode.Text, "Iddianame", CompareMethod.Text) > 0) Then

            For x As Integer = 0 To DosyaList.ListObject.Rows.Count - 1
                Application.DoEvents()
                If (bCancel = True) Then
                    GoTo ExitGetAnaBaba
                End If
                ' When CancelSelectedIndex is set the first row is taken at once, and later loops
                ' treat that flag as a request to stop.
                If (Convert.ToString(DosyaList.ListObject.Rows(x).Cells("tcme").Value) = gTC And Convert.ToString(DosyaList.ListObject.Rows(x).Cells("dosyaId").Value) = gDosyaId) Or CancelSelectedIndex = True Then
                    rowIndex = x
                    Exit For
                End If
            Next x

            Dim nVal = False
            ' Any row that already has bilgi means the work was done before, so the routine exits
            ' without parsing again.
            For x As Integer = 0 To TarafList.ListObject.Rows.Count - 1
                If (TarafList.ListObject.Rows(x).Cells("bilgi").Value.ToString.Trim <> "") Or CancelSelectedIndex = True Then
                    nVal = True
                    Exit For
                End If
            Next x

            If (nVal = True) Then
                GoTo ExitGetAnaBaba
            End If

            gIddianame = ""

            gIddianame = DosyaList.ListObject.Rows(rowIndex).Cells("iddianame").Value.ToString.Trim
            StatusLabel2.Image = PicLoading.Image
            StatusLabel2.AccessibleDescription = Now
            TimerCounter.Enabled = True
            StatusLabel2.Text = "Taraf bilgileri alınıyor..."
            ' Cached text skips the download and falls through to ParseContent, so it must hold the
            ' same <content> markup as content.xml.
            If (gIddianame <> "") Then
                gEvrakText = gIddianame
                gEvrakText2 = gEvrakText
            Else
                ' A download is attempted only when IsI and isConnected are set and no cancel is
                ' pending; otherwise the routine exits with nothing parsed.
                If (IsI = True And isConnected = True And CancelSelectedIndex = False) Then
                    Dim Anaevrak = Split(dNode.ToolTipText, vbCrLf)
                    For Each bb In Anaevrak
                        Application.DoEvents()
                        If (bCancel Or CancelSelectedIndex) Then
                            GoTo ExitGetAnaBaba
                        End If
                        ' Each tooltip line is matched by prefix; the id is the text after the
                        ' first colon, so "Evrak ID: 123" yields "123".
                        If (Strings.Left(bb.Trim, Len("Ana Evrak ID:")) = "Ana Evrak ID:") Then
                            gAnaEvrakId = Split(bb.Trim, ":")(1).Trim
                        End If

                        If (Strings.Left(bb.Trim, Len("Evrak ID:")) = "Evrak ID:") Then
                            gEvrakId = Split(bb.Trim, ":")(1).Trim
                        End If
                    Next bb

                    If (gEvrakId = "") Then
                        onEvrakDownload = False
                        GoTo ExitGetAnaBaba
                    End If

                    Dim dTNode As TreeNode = dNode
                    ' DPath becomes the node text plus optional Ana Evrak id plus Evrak id, then
                    ' each ancestor's text is prefixed with a backslash until the root node,
                    ' giving the relative folder and file stem used when saving.
                    Dim DPath As String = FixPath(dTNode.Text) & IIf(gAnaEvrakId <> "", " " & FixPath(gAnaEvrakId), "") & " " & FixPath(gEvrakId)
                    Do
                        dTNode = dTNode.Parent
                        If (dTNode Is EvrakTree.Nodes("root") Or dTNode Is Nothing Or CancelSelectedIndex = True) Then
                            Exit Do
                        Else
                            DPath = FixPath(dTNode.Text) & "\" & DPath
                        End If
                    Loop
                    ' Old files for this Evrak id are deleted, and the loop below waits up to 10
                    ' seconds for them to disappear so a stale file is not mistaken for the new
                    ' download.
                    Kill(DownloadPath & "\*" & gEvrakId & "*")
                    Dim dDate = Now
                    Do
                        Application.DoEvents()
                    Loop Until bCancel Or Dir(DownloadPath & "\*" & gEvrakId & "*") = "" Or CancelSelectedIndex = True Or Math.Abs(DateDiff(DateInterval.Second, dDate, Now)) >= 10

                    If (bCancel = True) Then
                        GoTo ExitGetAnaBaba
                    End If

                    onEvrakDownload = True
                    isDownloadBegin = False
                    ' Leftover evrak_<id>.* files are cleared so only the coming download matches
                    ' that pattern.
                    For Each dFile In Directory.GetFiles(DownloadPath, "evrak_" & gEvrakId & ".*", SearchOption.TopDirectoryOnly)
                        My.Computer.FileSystem.DeleteFile(dFile)
                    Next dFile

                    ' The second part of this value, the evrakQueryId, is read back as the dosyaId
                    ' query parameter in both URLs below.
                    EvrakTree.AccessibleDescription = DosyaList.ListObject.Rows(rowIndex).Cells("esasNo").Value.ToString.Trim & "|" & DosyaList.ListObject.Rows(rowIndex).Cells("evrakQueryId").Value.ToString.Trim

                    Dim evrakName = ""
                    evrakName = Chrome_Download_GetEvrakID("https://uzlastirmaci.uyap.gov.tr/download_document_brd.uyap?evrakId=" & ToUrl(gEvrakId) & "&dosyaId=" & ToUrl(Split(EvrakTree.AccessibleDescription, "|")(1)))
                    gEvrakText = ""
                    ' Chrome_Download saves into MyDocumentsPath\<esasNo with / turned into
                    ' ->\DPath and returns either text or the markers CANCEL or EXIT.
                    gEvrakText = Chrome_Download("https://uzlastirmaci.uyap.gov.tr/download_document_brd.uyap?evrakId=" & ToUrl(gEvrakId) & "&dosyaId=" & ToUrl(Split(EvrakTree.AccessibleDescription, "|")(1)), evrakName, MyDocumentsPath & "\" & ReplaceStr(DosyaList.ListObject.Rows(rowIndex).Cells("esasNo").Value.ToString.Trim, "/", "-", 1, -1, CompareMethod.Text) & "\" & DPath, False)

                    If (gEvrakText.ToString = "CANCEL") Then
                        GoTo ExitGetAnaBaba
                    End If

                    Dim retVal = ""
                    ' Saving runs before the EXIT check, so downloaded files are recorded even
                    ' when parsing is skipped.
                    retVal = SaveDownloadedFiles()
                    SaveFileTypes(retVal)

                    If (gEvrakText = "EXIT") Then
                        GoTo ExitGetAnaBaba
                    End If

                    ' Files sharing the DPath stem are scanned; only a .udf is opened, and the
                    ' first one holding content.xml is parsed.
                    For Each ret In Directory.GetFiles(MyDocumentsPath & "\" & ReplaceStr(DosyaList.ListObject.Rows(rowIndex).Cells("esasNo").Value.ToString.Trim, "/", "-", 1, -1, CompareMethod.Text), DPath & ".*", SearchOption.TopDirectoryOnly)
                        Application.DoEvents()
                        If (CancelSelectedIndex = True) Then
                            GoTo ExitGetAnaBaba
                        End If

                        ' The .udf is a zip archive; it is unpacked into a temp directory named
                        ' content.xml, emptied first so ExtractToDirectory finds no existing files
                        ' to clash with.
                        If (LCase(IO.Path.GetExtension(ret)) = ".udf") Then
                            If (Not My.Computer.FileSystem.DirectoryExists(IO.Path.GetTempPath & "\content.xml")) Then
                                My.Computer.FileSystem.CreateDirectory(IO.Path.GetTempPath & "\content.xml")
                            End If

                            For Each f In Directory.GetFiles(IO.Path.GetTempPath & "\content.xml", "*.*", SearchOption.TopDirectoryOnly)
                                Application.DoEvents()
                                If (CancelSelectedIndex = True) Then
                                    GoTo ExitGetAnaBaba
                                End If
                                My.Computer.FileSystem.DeleteFile(f)
                            Next f

                            ZipFile.ExtractToDirectory(ret, IO.Path.GetTempPath & "\content.xml")
                            If (My.Computer.FileSystem.FileExists(IO.Path.GetTempPath & "\content.xml\content.xml")) Then
                                gEvrakText = IO.File.ReadAllText(IO.Path.GetTempPath & "\content.xml\content.xml")
                                gEvrakText2 = gEvrakText
                                GoTo ParseContent
                            End If
                        End If
                    Next ret
                    GoTo ExitGetAnaBaba
                Else
                    GoTo ExitGetAnaBaba
                End If
            End If


ParseContent:
            ' Takes the text between the tags: with <content> at position 1 and </content> at 20,
            ' the start is 10 and the length 20-10=10, covering characters 10 to 19.
            Dim tbetween = Mid(gEvrakText, InStr(1, gEvrakText, "<content>") + Len("<content>"), InStr(1, gEvrakText, "</content>") - (InStr(1, gEvrakText, "<content>") + Len("<content>")))
            Dim dok_arr = Split(tbetween, vbLf)

            For k = 0 To TarafList.ListObject.Rows.Count - 1
                Application.DoEvents()
                If (CancelSelectedIndex = True) Then
                    GoTo ExitGetAnaBaba
                End If
                For j = dok_arr.GetLowerBound(0) To dok_arr.GetUpperBound(0)
                    Application.DoEvents()
                    If (CancelSelectedIndex = True) Then
                        GoTo ExitGetAnaBaba
                    End If

                    ' InStr returns the start position for an empty search string, so a blank
                    ' kisikurumAdi matches the first line.
                    If (InStr(1, dok_arr(j), TarafList.ListObject.Rows(k).Cells("kisikurumAdi").Value.ToString.Trim, CompareMethod.Text) > 0) Then
                        ' Normalization repeats until none of the patterns remain: "Ali  Veli / X
                        ' : Y" trims to "Ali Veli/X: Y"; apostrophes become <apos> and tabs become
                        ' spaces.
                        Do While ((InStr(1, dok_arr(j).Trim, "  ")) > 0 Or (InStr(1, dok_arr(j).Trim, " : ")) > 0 Or (InStr(1, dok_arr(j).Trim, " :")) > 0 Or (InStr(1, dok_arr(j).Trim, " / ")) > 0 Or (InStr(1, dok_arr(j).Trim, "/ ")) > 0 Or (InStr(1, dok_arr(j).Trim, " /")) > 0 Or (InStr(1, dok_arr(j).Trim, "'")) > 0 Or (InStr(1, dok_arr(j).Trim, vbTab)) > 0)
                            Application.DoEvents()
                            If (CancelSelectedIndex = True) Then
                                GoTo ExitGetAnaBaba
                            End If
                            dok_arr(j) = ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(dok_arr(j).Trim, "  ", " ", 1, -1, CompareMethod.Text), " : ", ": ", 1, -1, CompareMethod.Text), " :", ": ", 1, -1, CompareMethod.Text), " / ", "/", 1, -1, CompareMethod.Text), "/ ", "/", 1, -1, CompareMethod.Text), " /", "/", 1, -1, CompareMethod.Text), "'", "<apos>", 1, -1, CompareMethod.Text), vbTab, " ", 1, -1, CompareMethod.Text)
                        Loop
                        ' Only the first matching line is used per TarafList row, because the jump
                        ' to NextK below skips the remaining lines.
                        TarafList.ListObject.Rows(k).Cells("bilgi").Value = dok_arr(j).Trim

                        Dim varSQLCmd = New SQLiteCommand
                        With varSQLCmd
                            .Connection = Connection
                            .CommandType = CommandType.Text
                            ' The row is identified by tcme, dosyaId and guncelKisiKurumNo so
                            ' parties within the same file are updated separately.
                            .CommandText = "update Taraf set bilgi=@bilgi where tcme=@tcme and dosyaId=@dosyaId and guncelKisiKurumNo=@guncelKisiKurumNo"
                            .Parameters.AddWithValue("@bilgi", dok_arr(j).Trim)
                            .Parameters.AddWithValue("@tcme", gTC)
                            .Parameters.AddWithValue("@dosyaId", gDosyaId)
                            .Parameters.AddWithValue("@guncelKisiKurumNo", TarafList.ListObject.Rows(k).Cells("guncelKisiKurumNo").Value.ToString.Trim)
                            Using varSQLCmd
                                .ExecuteNonQuery()
                            End Using
                        End With
                        ' Row numbers passed here are 1-based, hence k + 1.
                        TarafList_SelectionChange(0, k + 1)
                        GoTo NextK
                    End If
                Next j
NextK:
            Next k

            ' When the text came from the cached cell this yields an empty string and nothing
            ' below runs; for downloaded text it becomes the raw content.
            gIddianame = IIf(gIddianame = "", gEvrakText2, "")
            If (gIddianame <> "") Then
                ' In this branch the grid cell receives the downloaded text while the stored
                ' iddianame column is set to an empty string.
                If (dok_arr.Count > 0) Then
                    DosyaList.ListObject.Rows(rowIndex).Cells("iddianame").Value = gIddianame
                    Using gSQLCmd = New SQLiteCommand
                        gSQLCmd.Connection = Connection
                        gSQLCmd.CommandType = CommandType.Text
                        gSQLCmd.CommandText = "update Dosya set iddianame='' where tcme=@tcme and dosyaId=@dosyaId"
                        gSQLCmd.Parameters.AddWithValue("@tcme", gTC)
                        gSQLCmd.Parameters.AddWithValue("@dosyaId", gDosyaId)
                        gSQLCmd.ExecuteNonQuery()
                    End Using
                Else
                    DosyaList.ListObject.Rows(rowIndex).Cells("iddianame").Value = gIddianame
                    Using gSQLCmd = New SQLiteCommand
                        gSQLCmd.Connection = Connection
                        gSQLCmd.CommandType = CommandType.Text
                        gSQLCmd.CommandText = "update Dosya set iddianame=" & IIf(gIddianame <> "", "@iddianame", "iddianame") & " where tcme=@tcme and dosyaId=@dosyaId"
                        gSQLCmd.Parameters.AddWithValue("@iddianame", gIddianame)
                        gSQLCmd.Parameters.AddWithValue("@tcme", gTC)
                        gSQLCmd.Parameters.AddWithValue("@dosyaId", gDosyaId)
                        gSQLCmd.ExecuteNonQuery()
                    End Using
                End If
            End If
        End If
' Every path, including cancels and the non-İddianame case, ends here to clear the loading
' indicator, stop TimerCounter and restore the timers saved at entry.
ExitGetAnaBaba:
        StatusLabel2.Image = Nothing
        StatusLabel2.AccessibleDescription = ""
        TimerCounter.Enabled = False
        StatusLabel2.Text = ""
        StartTimers(aWasRunning)
    End Sub

End Class
