' Reads a prosecutor name and a list of offence names from a case document and stores them for one
' record. Given the document's tree node, a record's tcme and its dosyaId, it finds the matching
' list row and reads the document IDs from the node's tooltip. It then takes the document text
' from the row's cached görevlendirmetutanağı column, or downloads the document and unzips a .udf
' file to read its content.xml. The text is parsed for the name inside <imza> and the names inside
' <SucAdi> tags, and the results go to the grid row, the Dosya and Savcılar tables, the prosecutor
' combo and the text boxes. Timers are stopped on entry and restarted at Bitir, which every path
' reaches.
Imports System.Data.SQLite
Imports System.IO
Imports System.IO.Compression
Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

    Private Sub GetSavcıName(gTC As String, gDosyaId As String, ByVal dNode As TreeNode)
        ' With this in place, a runtime error in any statement does not abort the method;
        ' execution resumes at the following statement.
        On Error Resume Next
        ' These Object locals start as "" so that the later comparisons with "" work before
        ' anything is assigned. idx stays -1 when no row matches.
        Dim AnaEvrakId As Object = ""
        Dim EvrakId As Object = ""
        Dim savciAdi As Object = ""
        Dim suclar As Object = ""
        Dim cachedTutanak As Object = ""
        Dim DocContent As Object = ""
        Dim catchstr As Object = ""
        Dim idx As Object = -1
        ' bg keeps whatever StopTimers returns and is passed back to StartTimers at Bitir.
        Dim bg As Object = StopTimers()
        ' SelectedRow is 1-based, hence the -1. The method stops at once if the selected row has a
        ' blank esasNo or evrakQueryId.
        If Me.DosyaList.ListObject.Rows(Me.DosyaList.SelectedRow - 1).Cells("esasNo").Value.ToString.Trim = "" Or Me.DosyaList.ListObject.Rows(Me.DosyaList.SelectedRow - 1).Cells("evrakQueryId").Value.ToString.Trim = "" Then GoTo Bitir

        ' And binds tighter than Or, so each line is one pair of required substrings, written with
        ' or without Turkish letters. vbTextCompare makes the match case-insensitive.
        If InStr(1, dNode.Text, "Uzlaştırmacı Görevlendirme", vbTextCompare) > 0 And InStr(1, dNode.Text, "Teslim Tutanağı", vbTextCompare) > 0 Or
            InStr(1, dNode.Text, "Uzlastirmaci Gorevlendirme", vbTextCompare) > 0 And InStr(1, dNode.Text, "Teslim Tutanagi", vbTextCompare) > 0 Or
            InStr(1, dNode.Text, "Uzlastirmaci Görevlendirme", vbTextCompare) > 0 And InStr(1, dNode.Text, "Teslim Tutanaği", vbTextCompare) > 0 Then
            ' Finds the row whose tcme and dosyaId equal the arguments. DoEvents keeps the UI
            ' responsive, so bCancel and CancelSelectedIndex can change during the scan.
            For m As Integer = 0 To Me.DosyaList.ListObject.Rows.Count - 1
                Application.DoEvents()
                If bCancel Then GoTo Bitir
                If (Convert.ToString(Me.DosyaList.ListObject.Rows(m).Cells("tcme").Value) = gTC And
                    Convert.ToString(Me.DosyaList.ListObject.Rows(m).Cells("dosyaId").Value) = gDosyaId) Or CancelSelectedIndex Then
                    idx = m
                    Exit For
                End If
            Next

            ' Stops when both savcı and suç are already filled, so a record that has both is never
            ' processed again.
            If Me.DosyaList.ListObject.Rows(idx).Cells("savcı").Value.ToString.Trim <> "" And Me.DosyaList.ListObject.Rows(idx).Cells("suç").Value.ToString.Trim <> "" Or CancelSelectedIndex Then GoTo Bitir

            Dim myArr() As String = Nothing
            ' The tooltip holds one field per line. For the line "Evrak ID: 42", the text after
            ' the first colon gives EvrakId = "42". Prefixes are checked with Left, so "Ana Evrak
            ' ID:" lines do not match the "Evrak ID:" test.
            myArr = Split(dNode.ToolTipText, vbCrLf)
            For Each mstr In myArr
                Application.DoEvents()
                If bCancel Or CancelSelectedIndex Then GoTo Bitir
                If Strings.Left(mstr.Trim, Len("Ana Evrak ID:")) = "Ana Evrak ID:" Then
                    AnaEvrakId = Split(mstr.Trim, ":")(1).Trim
                End If
                If Strings.Left(mstr.Trim, Len("Evrak ID:")) = "Evrak ID:" Then
                    EvrakId = Split(mstr.Trim, ":")(1).Trim
                End If
            Next
            ' At least one of the two IDs is needed to build the save path.
            If EvrakId = "" And AnaEvrakId = "" Then
                onEvrakDownload = False
                GoTo Bitir
            End If
            Dim yolw As Object = dNode
            ' Builds the path below root. For parent "A", node "B", AnaEvrakId "1" and EvrakId "2" the
            ' result is "A\B 1 2", with each part passed through FixPath.
            Dim zolw As Object = FixPath(yolw.Text) & IIf(AnaEvrakId <> "", " " & FixPath(AnaEvrakId), "") & " " & FixPath(EvrakId)
            ' Climbs the tree and prepends each ancestor's text with "\". It stops below the root
            ' node or at a node with no parent, so the root's text is never included.
            Do
                yolw = yolw.Parent
                If yolw Is EvrakTree.Nodes("root") Or yolw Is Nothing Or CancelSelectedIndex Then Exit Do
                zolw = FixPath(yolw.Text) & "\" & zolw
            Loop
            cachedTutanak = ""
            ' A non-empty cached value means the document was fetched before, and no download is
            ' made.
            cachedTutanak = Me.DosyaList.ListObject.Rows(idx).Cells("görevlendirmetutanağı").Value.ToString.Trim
            ' Shows the loading state and records the start time in AccessibleDescription while
            ' TimerCounter runs. Bitir clears all four.
            StatusLabel2.Image = PicLoading.Image
            StatusLabel2.AccessibleDescription = Now
            TimerCounter.Enabled = True
            StatusLabel2.Text = "Dosya bilgileri alınıyor..."
            If cachedTutanak <> "" Then
                DocContent = cachedTutanak
                catchstr = DocContent
            Else
                ' A download needs IsI and isConnected to be true and a non-empty EvrakId.
                ' AnaEvrakId alone is not enough here.
                If IsI = False Or isConnected = False Or CancelSelectedIndex Or EvrakId = "" Then GoTo Bitir
                ' Kill removes every file in DownloadPath whose name contains EvrakId. The loop
                ' below waits until none is listed, a cancel flag is set, or 10 seconds pass.
                Kill(DownloadPath & "\" & "*" & EvrakId & "*")

                Dim mt4 As Object = Now
                Do
                    Application.DoEvents()
                Loop Until bCancel Or Dir(DownloadPath & "\" & "*" & EvrakId & "*", vbNormal) = "" Or CancelSelectedIndex Or Math.Abs(DateDiff(DateInterval.Second, mt4, Now)) >= 10
                If bCancel Or CancelSelectedIndex Then GoTo Bitir

                onEvrakDownload = True
                isDownloadBegin = False
                ' Also deletes earlier evrak_<EvrakId>.* files, so a stale copy cannot be picked
                ' up.
                For Each chrmDocFile As String In Directory.GetFiles(DownloadPath, "evrak_" & EvrakId & ".*", SearchOption.TopDirectoryOnly)
                    My.Computer.FileSystem.DeleteFile(chrmDocFile)
                Next

                ' Stores "esasNo|evrakQueryId"; the part after "|" is sent as dosyaId. For
                ' "12/5|987" the request carries dosyaId=987.
                EvrakTree.AccessibleDescription = Me.DosyaList.ListObject.Rows(idx).Cells("esasNo").Value.ToString.Trim + "|" + Me.DosyaList.ListObject.Rows(idx).Cells("evrakQueryId").Value.ToString.Trim
                Dim mstr4 As Object = ""
                ' The value from Chrome_Download_GetEvrakID is handed to Chrome_Download together
                ' with the target path. That path is MyDocumentsPath, then esasNo with "/" turned
                ' into "-", then zolw. A result of "CANCEL" ends the method.
                mstr4 = Chrome_Download_GetEvrakID("https://uzlastirmaci.uyap.gov.tr/download_document_brd.uyap?evrakId=" & ToUrl(EvrakId) & "&dosyaId=" & ToUrl(Split(EvrakTree.AccessibleDescription, "|")(1)))
                DocContent = ""
                DocContent = Chrome_Download("https://uzlastirmaci.uyap.gov.tr/download_document_brd.uyap?evrakId=" & ToUrl(EvrakId) & "&dosyaId=" & ToUrl(Split(EvrakTree.AccessibleDescription, "|")(1)), mstr4, MyDocumentsPath & "\" & ReplaceStr(Me.DosyaList.ListObject.Rows(idx).Cells("esasNo").Value.ToString.Trim, "/", "-", 1, -1, vbTextCompare) & "\" & zolw, False)
                If DocContent.ToString = "CANCEL" Then GoTo Bitir

                Dim mstr5 = ""
                ' Downloaded files are saved and their types recorded before the "EXIT" check, so
                ' this runs even when the method then stops.
                mstr5 = SaveDownloadedFiles()
                SaveFileTypes(mstr5)
                If DocContent = "EXIT" Or CancelSelectedIndex Then GoTo Bitir

                For Each chrmDocFile As String In Directory.GetFiles(MyDocumentsPath & "\" & ReplaceStr(Me.DosyaList.ListObject.Rows(idx).Cells("esasNo").Value.ToString.Trim, "/", "-", 1, -1, vbTextCompare), zolw & ".*", SearchOption.TopDirectoryOnly)
                    Application.DoEvents()
                    If CancelSelectedIndex Then GoTo Bitir
                    ' A .udf file is opened as a zip archive. Top-level files in the temp
                    ' extraction folder are deleted first because ExtractToDirectory fails when a
                    ' target file already exists. The first .udf that yields content.xml supplies
                    ' the text; if none does, the method ends without caching or saving anything.
                    If LCase(System.IO.Path.GetExtension(chrmDocFile)) = ".udf" Then
                        If Not My.Computer.FileSystem.DirectoryExists(Path.GetTempPath & "\content.xml") Then
                            My.Computer.FileSystem.CreateDirectory(Path.GetTempPath & "\content.xml")
                        End If
                        For Each FoundFile As String In Directory.GetFiles(Path.GetTempPath & "\content.xml", "*.*", SearchOption.TopDirectoryOnly)
                            My.Computer.FileSystem.DeleteFile(FoundFile)
                        Next

                        ZipFile.ExtractToDirectory(chrmDocFile, Path.GetTempPath & "\content.xml")

                        If My.Computer.FileSystem.FileExists(Path.GetTempPath & "\content.xml\content.xml") Then
                            DocContent = File.ReadAllText(Path.GetTempPath & "\content.xml\content.xml")
                            catchstr = DocContent
                            GoTo IcerikAlindi
                        End If

                    End If
                Next
                GoTo Bitir
            End If
IcerikAlindi:
            ' Looks for the first <imza> after <isimler> and keeps the text up to </imza>. The
            ' offset 6 is the length of "<imza>".
            Dim qxq1 As Object = InStr(1, catchstr, "<isimler>", vbTextCompare)
            If qxq1 > 0 Then
                qxq1 = InStr(qxq1, catchstr, "<imza>", vbTextCompare)
                If qxq1 > 0 Then
                    Dim qxq2 As Object = InStr(qxq1 + 6, catchstr, "</imza>", vbTextCompare)
                    If qxq2 > 0 Then
                        DocContent = Mid(catchstr, qxq1 + 6, (qxq2 - qxq1 - 6))
                        ' If "Savcı" is missing, qxq1 is 0, the loop does not run, and savciAdi
                        ' stays empty.
                        qxq1 = InStr(1, DocContent, "Savcı", vbTextCompare)
                        ' Walks back from "Savcı" to the nearest character found in Rakamlar; its
                        ' position becomes qxq3. The inner loop then walks further back to the
                        ' first character found in neither Harfler nor Rakamlar, at qxq2. The name
                        ' is the text in between: for qxq2 = 10 and qxq3 = 20 it covers characters
                        ' 11 to 20.
                        For qxq As Object = qxq1 To 1 Step -1
                            Application.DoEvents()
                            If CancelSelectedIndex Then GoTo Bitir
                            If InStr(1, Rakamlar, Mid(DocContent, qxq, 1)) > 0 Then
                                Dim qxq3 As Object = qxq
                                For qxq2 = qxq3 To 1 Step -1
                                    Application.DoEvents()
                                    If CancelSelectedIndex Then GoTo Bitir
                                    If InStr(1, Harfler, Mid(DocContent, qxq2, 1)) <= 0 And InStr(1, Rakamlar, Mid(DocContent, qxq2, 1)) <= 0 Then
                                        savciAdi = UpperText(Mid(DocContent, qxq2 + 1, qxq3 - qxq2).Trim, False)
                                        GoTo SavciAlindi
                                    ElseIf savciAdi = "" And Mid(DocContent, qxq2, 3) = "&gt" Then
                                        savciAdi = UpperText(Mid(DocContent, qxq2 + 3, qxq3 - (qxq2 + 2)).Trim, False)
                                        GoTo SavciAlindi
                                    End If
                                Next
                            End If
                        Next
                    End If
                End If
            End If
' Reached whether or not a name was found, so offence parsing always runs.
SavciAlindi:
            suclar = ""
            Dim myArr2() As String = Nothing
            ' Splitting on "<SucAdi>" leaves each offence name at the start of a piece, ending at
            ' "</SucAdi>".
            myArr2 = Split(catchstr, "<SucAdi>", -1)
            For xxx = myArr2.GetLowerBound(0) To myArr2.GetUpperBound(0)
                Application.DoEvents()
                If CancelSelectedIndex Then GoTo Bitir
                Dim bbb As Object = ""
                bbb = Mid(myArr2(xxx), 1, InStr(1, myArr2(xxx), "</SucAdi>") - 1).Trim
                If bbb <> "" Then
                    ' Cuts the legal reference off an offence name; "Hırsızlık TCK 141" becomes
                    ' "Hırsızlık". The markers need surrounding spaces and match in any case.
                    qxq1 = InStr(1, bbb, " türk ceza kanunu ", vbTextCompare)
                    If qxq1 > 0 Then
                        bbb = Strings.Left(bbb, (qxq1 - 1)).Trim
                    End If
                    qxq1 = InStr(1, bbb, " tck ", vbTextCompare)
                    If qxq1 > 0 Then
                        bbb = Strings.Left(bbb, (qxq1 - 1)).Trim
                    End If
                    qxq1 = InStr(1, bbb, " t.c.k ", vbTextCompare)
                    If qxq1 > 0 Then
                        bbb = Strings.Left(bbb, (qxq1 - 1)).Trim
                    End If
                    ' Both sides are wrapped in ", " and "," so only whole names match. For
                    ' suclar "Hırsızlık, Tehdit", ", Tehdit," is found and Tehdit is not added
                    ' again.
                    If InStr(1, ", " & suclar & ",", ", " & bbb & ",", vbTextCompare) <= 0 Then suclar &= IIf(suclar <> "", ", ", "") & bbb
                End If
            Next

            ' Collapses runs of spaces to one, repeating until no double space remains.
            While InStr(1, savciAdi, "  ") > 0
                Application.DoEvents()
                If CancelSelectedIndex Then GoTo Bitir
                savciAdi = ReplaceStr(savciAdi, "  ", " ", 1, -1, vbTextCompare)
            End While

            ' Text that came from the cache becomes "" and downloaded text is kept. Only newly
            ' downloaded content is written back as cache.
            cachedTutanak = IIf(cachedTutanak = "", catchstr, "")
            ' With a name found, the row and database get the parsed values and the cached
            ' document column is cleared. Names longer than 30 characters are stored as "". When
            ' suclar is empty, "suç=suç" leaves the existing value unchanged.
            If savciAdi <> "" Or suclar <> "" Or cachedTutanak <> "" Then
                If savciAdi <> "" Then
                    Me.DosyaList.ListObject.Rows(idx).Cells("savcı").Value = IIf(Len(savciAdi) <= 30, savciAdi, "")
                    If suclar <> "" Then
                        Me.DosyaList.ListObject.Rows(idx).Cells("suç").Value = suclar
                    End If
                    Dim Command As SQLiteCommand = New SQLiteCommand()
                    Command.Connection = Connection
                    Command.CommandType = CommandType.Text
                    Command.CommandText = "update Dosya set suç=" & IIf(suclar <> "", "@suc", "suç") & ", savcı=@savci, görevlendirmetutanağı='' where tcme=@tcme and dosyaId=@dosyaId"
                    If suclar <> "" Then Command.Parameters.AddWithValue("@suc", suclar)
                    Command.Parameters.AddWithValue("@savci", IIf(Len(savciAdi) <= 30, savciAdi, ""))
                    Command.Parameters.AddWithValue("@tcme", gTC)
                    Command.Parameters.AddWithValue("@dosyaId", gDosyaId)
                    Command.ExecuteNonQuery()
                    Command.Dispose()

                    Command = New SQLiteCommand()
                    Command.Connection = Connection
                    Command.CommandType = CommandType.Text
                    Command.CommandText = "insert into Savcılar (tcme,savcı) values (@tcme,@savci)"
                    Command.Parameters.AddWithValue("@tcme", gTC)
                    Command.Parameters.AddWithValue("@savci", IIf(Len(savciAdi) <= 30, savciAdi, ""))
                    Command.ExecuteNonQuery()
                    Command.Dispose()

                    Command = New SQLiteCommand()
                    Command.Connection = Connection
                    Command.CommandType = CommandType.Text
                    ' Reloads the prosecutor combo ordered by tcme, then by name with Turkish
                    ' letters mapped to ASCII, so accented names sort beside plain ones.
                    Command.CommandText = "select * from Savcılar where ifnull(savcı,'')<>'' order by tcme, replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(savcı,'Ç','C'),'ç','c'),'Ğ','G'),'ğ','g'),'ı','i'),'İ','I'),'Ö','O'),'ö','o'),'Ş','S'),'ş','s'),'Ü','U'),'ü','u')"
                    MainModule.Command = Command
                    ' rd is shared, so any reader still open is closed before a new one is
                    ' assigned.
                    If rd IsNot Nothing Then
                        If Not rd.IsClosed Then
                            rd.Close()
                        End If
                    End If
                    rd = MainModule.Command.ExecuteReader
                    ' The combo is cleared only when rows exist, and a blank first entry is added.
                    If rd.HasRows Then
                        Me.txtSavcı.Items.Clear()
                        Me.txtSavcı.Items.Add("")
                        Do While rd.Read
                            Application.DoEvents()
                            If bCancel Or CancelSelectedIndex Then Exit Do
                            Me.txtSavcı.Items.Add(rd("savcı"))
                        Loop
                    End If
                    rd.Close()
                    MainModule.Command.Dispose()
                    ' DoEvents may have let the user select another record meanwhile. The text
                    ' boxes are updated only if the selection still points to the record processed
                    ' here.
                    If Convert.ToString(Me.DosyaList.ListObject.Rows(Me.DosyaList.SelectedRow - 1).Cells("tcme").Value) = gTC And
                        Convert.ToString(Me.DosyaList.ListObject.Rows(Me.DosyaList.SelectedRow - 1).Cells("dosyaId").Value) = gDosyaId Then
                        If savciAdi <> "" Then
                            Me.txtSavcı.Text = IIf(Len(savciAdi) <= 30, savciAdi, "")
                            Me.txtSavcı.AccessibleDescription = Me.txtSavcı.Text
                        End If
                        If suclar <> "" Then
                            Me.txtSuç.Text = suclar
                            Me.txtSuç.AccessibleDescription = Me.txtSuç.Text
                        End If
                    End If
                Else
                    ' Without a name, the parsed offences and any newly downloaded text are
                    ' stored. A later call then reads the document from the cache instead of
                    ' downloading it again. Columns with no new value are set to themselves.
                    If savciAdi <> "" Then
                        Me.DosyaList.ListObject.Rows(idx).Cells("savcı").Value = IIf(Len(savciAdi) <= 30, savciAdi, "")
                    End If
                    If suclar <> "" Then
                        Me.DosyaList.ListObject.Rows(idx).Cells("suç").Value = suclar
                    End If
                    Dim Command As SQLiteCommand = New SQLiteCommand()
                    Command.Connection = Connection
                    Command.CommandType = CommandType.Text
                    Command.CommandText = "update Dosya set suç=" & IIf(suclar <> "", "@suc", "suç") & ", görevlendirmetutanağı=" & IIf(cachedTutanak <> "", "@tutanak", "görevlendirmetutanağı") & " where tcme=@tcme and dosyaId=@dosyaId"
                    If suclar <> "" Then Command.Parameters.AddWithValue("@suc", suclar)
                    If cachedTutanak <> "" Then Command.Parameters.AddWithValue("@tutanak", cachedTutanak)
                    Command.Parameters.AddWithValue("@tcme", gTC)
                    Command.Parameters.AddWithValue("@dosyaId", gDosyaId)
                    Command.ExecuteNonQuery()
                    Command.Dispose()
                    If Convert.ToString(Me.DosyaList.ListObject.Rows(Me.DosyaList.SelectedRow - 1).Cells("tcme").Value) = gTC And
                        Convert.ToString(Me.DosyaList.ListObject.Rows(Me.DosyaList.SelectedRow - 1).Cells("dosyaId").Value) = gDosyaId Then
                        If savciAdi <> "" Then
                            Me.txtSavcı.Text = IIf(Len(savciAdi) <= 30, savciAdi, "")
                            Me.txtSavcı.AccessibleDescription = Me.txtSavcı.Text
                        End If
                        If suclar <> "" Then
                            Me.txtSuç.Text = suclar
                            Me.txtSuç.AccessibleDescription = Me.txtSuç.Text
                        End If
                    End If
                End If
            End If
        End If

' Every exit reaches this point. It clears the loading state, stops TimerCounter and restarts the
' timers stopped on entry.
Bitir:
        StatusLabel2.Image = Nothing
        StatusLabel2.AccessibleDescription = ""
        TimerCounter.Enabled = False
        StatusLabel2.Text = ""
        StartTimers(bg)
    End Sub

End Class
