' Handles shutdown and the periodic portal checks of the main form. On closing, when a web
' connection is open, it logs the session end in the remote database through GetResultFromElreto,
' then releases the SQLite objects, tidies local files, stops the Chrome driver processes and ends
' the process. CheckSession requests a status document through Chrome_Response, retrying up to
' three times, and turns the outcome into isConnected, the connect button text and a status label.
' CheckGelen calls CheckSession first, then fetches the incoming job list, turns it into CSV with
' "~" separators and keeps a compact record list on BtnGelen. Both checks pause the timers with
' StopTimers and restore them with StartTimers on each exit except the bCancel one, and GetMyInfos
' pulls name and id fields from a JSON response by plain text search.
Imports System.ComponentModel
Imports System.Data.SQLite
Imports System.IO
Imports System.IO.Compression
Imports OpenQA.Selenium
Imports OpenQA.Selenium.Chrome


Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' On Error Resume Next lets each remaining cleanup step run even when an earlier one throws,
    ''' so closing continues through the database writes, file work and process killing.
    ''' </summary>
    Private Sub MainFrm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        On Error Resume Next
        If ConnectionWebOpen Then
            ''sql kayıt
            Dim varc As Object = False
            Dim returnCode As RESULTAREO
            returnCode = New RESULTAREO
            ' The kod row is deleted only when both tc and connectedtc are empty; a positive
            ' RowNumber means such an unclaimed row existed, and then every event for that kod is
            ' deleted instead of logging a close. Replace doubles single quotes so each value
            ' stays inside its SQL string literal.
            returnCode = GetResultFromElreto("set", "delete from kod where kod='" & Replace(Kodum, "'", "''") & "' and isnull(tc,'')='' and isnull(connectedtc,'')=''", "csv", False)
            If returnCode.Status = True And returnCode.RowNumber > 0 Then
                varc = True
            End If

            If varc = True Then
                '''delete 
                varc = False
                returnCode = New RESULTAREO
                returnCode = GetResultFromElreto("set", "delete from olay where kod='" & Replace(Kodum, "'", "''") & "'", "csv", False)
                If returnCode.Status = True And returnCode.RowNumber > 0 Then
                    varc = True
                End If
            Else
                ' Otherwise the close time is read from the server clock; buZaman is cleared first
                ' so an empty or failed query can be detected below.
                buZaman = ""
                varc = False
                returnCode = New RESULTAREO
                returnCode = GetResultFromElreto("get", "select CONVERT(varchar,GETDATE(),104)+' '+CONVERT(varchar,GETDATE(),108) as buzaman", "csv", False)
                If returnCode.Status = True And returnCode.RowNumber > 0 Then
                    m_rdRows = New String() {}
                    ' The CSV result starts with a header line, so data rows begin at index 1 and
                    ' an upper bound of 0 means no data; the loop keeps the value from the last
                    ' non-blank row.
                    m_rdRows = Split(returnCode.Result, vbCrLf)
                    If m_rdRows.GetUpperBound(0) > 0 Then
                        varc = True
                        For i = 1 To m_rdRows.GetUpperBound(0)
                            If m_rdRows(i).Trim = "" Then Continue For
                            ' Either cancel flag leaves the whole handler here, so none of the
                            ' later cleanup steps run.
                            If bCancel Or bCancelLoad Then
                                Exit Sub
                            End If
                            buZaman = rdElreto(i, "buzaman")
                        Next
                    End If
                End If
                If buZaman = "" Then
                    ' The local fallback builds the same dd.MM.yyyy HH:mm:ss shape as SQL styles
                    ' 104 and 108 combined; for example day 5, month 3, hour 9 and second 7 become
                    ' "05.03.", "09:" and ":07".
                    buZaman = Now.Day.ToString.PadLeft(2, "0") & "." & Now.Month.ToString.PadLeft(2, "0") & "." & Now.Year.ToString & _
                              " " & Now.Hour.ToString.PadLeft(2, "0") & ":" & Now.Minute.ToString.PadLeft(2, "0") & ":" & Now.Second.ToString.PadLeft(2, "0")
                End If
                varc = False
                returnCode = New RESULTAREO
                ' Insert and update form a pair: when the insert reports no affected row or fails,
                ' the existing CLOSE event for this kod is overwritten with the same values. In
                ' both cases iopen gets the same fixed datetime.
                returnCode = GetResultFromElreto("set", "insert into olay (kod,zaman,olay,version,computername,username,ip,iopen) " & _
                                              "values ('" & Replace(Kodum, "'", "''") & "','" & Replace(buZaman, "'", "''") & "','CLOSE','" & Replace(MyVer, "'", "''") & "','" & Replace(MyComputerName, "'", "''") & "','" & Replace(MyUserName, "'", "''") & "','" & Replace(MyIP, "'", "''") & "',convert(datetime,'01.01.2000',104))", "csv", False)
                If returnCode.Status = True And returnCode.RowNumber > 0 Then
                    varc = True
                End If
                If varc = False Then
                    varc = False
                    returnCode = New RESULTAREO
                    returnCode = GetResultFromElreto("set", "update olay set zaman='" & Replace(buZaman, "'", "''") & "', version='" & Replace(MyVer, "'", "''") & "', computername='" & Replace(MyComputerName, "'", "''") & "', username='" & Replace(MyUserName, "'", "''") & "', ip='" & Replace(MyIP, "'", "''") & "', iopen=convert(datetime,'01.01.2000',104) " & _
                                                  "where kod='" & Replace(Kodum, "'", "''") & "' and olay='CLOSE'", "csv", False)
                    If returnCode.Status = True And returnCode.RowNumber > 0 Then
                        varc = True
                    End If

                End If
                varc = False
                returnCode = New RESULTAREO
                ' In this branch the OPEN event of the kod always gets the fixed iopen value too,
                ' regardless of how the CLOSE write went.
                returnCode = GetResultFromElreto("set", "update olay set iopen=convert(datetime,'01.01.2000',104) where kod='" & Replace(Kodum, "'", "''") & "' and olay='OPEN'", "csv", False)
                If returnCode.Status = True And returnCode.RowNumber > 0 Then
                    varc = True
                End If
            End If
        End If
        ' Local resources are released whether or not a web connection existed; each command is
        ' cancelled before disposal so any running statement is stopped first.
        If rd IsNot Nothing Then
            rd.Close()
            rd.Dispose()
            rd = Nothing
        End If
        If Command IsNot Nothing Then
            Command.Cancel()
            Command.Dispose()
            Command = Nothing
        End If
        If Command1 IsNot Nothing Then
            Command1.Cancel()
            Command1.Dispose()
            Command1 = Nothing
        End If
        Connection.Close()
        ' ClearAllPools after each Close drops pooled SQLite handles, so the database files are no
        ' longer held open when their attributes are changed and the extra file is deleted below.
        SQLiteConnection.ClearAllPools()
        Connection = Nothing
        ConnectionYedek.Close()
        SQLiteConnection.ClearAllPools()
        ConnectionYedek = Nothing
        ' The main database file is marked read-only, hidden and system, and the second .db file
        ' is removed.
        If My.Computer.FileSystem.FileExists(AppPath & "\Elreto.db") Then
            File.SetAttributes(AppPath & "\Elreto.db", FileAttributes.ReadOnly Or FileAttributes.Hidden Or FileAttributes.System)
        End If
        If My.Computer.FileSystem.FileExists(AppPath & "\ElretoEmpty.db") Then
            My.Computer.FileSystem.DeleteFile(AppPath & "\ElretoEmpty.db")
        End If
        ' Kill with a wildcard deletes every file directly inside DownloadPath.
        Kill(DownloadPath & "\*")
        ProcessList.Items.Clear()
        ' The cancel flags are raised before the browser is stopped so loops that poll them stop
        ' too.
        bCancel = True
        bCancelLoad = True
        CancelConnect = True
        HiddenContents()
        If driver IsNot Nothing Then
            ' Quit is called only when GetPID returns a nonzero value for MeHWND(0); the driver
            ' reference is cleared either way.
            If GetPID(MeHWND(0)) <> 0 Then driver.Quit()
        End If
        driver = Nothing
        If service IsNot Nothing Then
            If service.IsRunning Then service.Dispose()
        End If

        ' Leftover driver processes are matched by the executable's name without extension; when
        ' that name lacks "_test", processes with "_test" appended are killed as well, so a driver
        ' named "chromedriver" also removes "chromedriver_test".
        Dim sz As String = Path.GetFileNameWithoutExtension(ChromeDriverExe)

        For Each proc As System.Diagnostics.Process In System.Diagnostics.Process.GetProcessesByName(sz)
            proc.Kill()
        Next

        If InStr(1, sz, "_test", CompareMethod.Text) <= 0 Then
            For Each proc As System.Diagnostics.Process In System.Diagnostics.Process.GetProcessesByName(sz & "_test")
                proc.Kill()
            Next
        End If
        ' End stops the process even if other loops or handlers are still running. (Application.Exit
        ' here would raise this handler again, and Mono, unlike .NET, does not stop the recursion.)
        End
    End Sub

    ''' <summary>
    ''' Returns True only when the status request yields a usable response; with IsI False no
    ''' request is made and the session counts as inactive.
    ''' </summary>
    Private Function CheckSession() As Boolean
        On Error Resume Next
        Dim isConnectedTemp As Object
        Dim ConnControl As Integer = 1
        Dim sourceCode As String = ""
        Dim timerenabled As Object = StopTimers()
        If CheckChrome(False, False) = False Then
            StartTimers(timerenabled)
            Exit Function
        End If
        StatusLabel4.ForeColor = Color.DarkRed
        ' The label is text width plus 2 pixels, but never narrower than 65.
        StatusLabel4.Width = IIf(TextRenderer.MeasureText("Kontrol...", StatusLabel4.Font).Width + 2 < 65, 65, TextRenderer.MeasureText("Kontrol...", StatusLabel4.Font).Width + 2)
        StatusLabel4.Text = "Kontrol..."
        isConnectedTemp = False
        CheckSession = False
        If bCancel = True Then
            TimerProcess.Enabled = False
            TimerMain.Enabled = False
            Exit Function
        End If
        If IsI = False Then
            GoTo Devam1
        End If

' ConnControl starts at 1 and rises on each empty, errorCode or nosessionobject response, so at
' most three requests are made and the third failure falls to Devam1 with isConnectedTemp False. A
' "CANCEL" response ends the check without touching state.
RetryCounter:
        isConnectedTemp = False
        sourceCode = Chrome_Response("https://uzlastirmaci.uyap.gov.tr/getUzlastirmaciDurumveKomisyonBilgileri.ajx")

        If sourceCode = "CANCEL" Then
            StartTimers(timerenabled)
            Exit Function
        End If
        If sourceCode = "" Or InStr(1, sourceCode, "errorCode", CompareMethod.Text) > 0 Or
        InStr(1, sourceCode, "nosessionobject", CompareMethod.Text) > 0 Then
            If ConnControl < 3 Then
                ConnControl += 1
                GoTo RetryCounter
            Else
                GoTo Devam1
            End If
        End If
        isConnectedTemp = True
        JSESSIONID = ""
        ' On success the JSESSIONID cookie is copied from the driver for later use.
        JSESSIONID = driver.Manage.Cookies.GetCookieNamed("JSESSIONID").Value.ToString.Trim
Devam1:
        ' Only a change from connected to not connected asks the user about reconnecting and calls
        ' BtnConnect_Click directly; other outcomes just copy the result and refresh the controls.
        If (isConnected) And (isConnectedTemp = False) Then
            isConnected = isConnectedTemp
            CheckEnableds()
            If MsgBox("Portal oturumunuz aktif değil. Yeniden bağlanmak ister misiniz?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Elreto Uzlaştırmacı Uygulaması") = MsgBoxResult.Yes Then
                BtnConnect_Click(Nothing, Nothing)

            End If
        ElseIf isConnectedTemp = True Then
            isConnected = isConnectedTemp
            CheckEnableds()
        ElseIf isConnectedTemp = False Then
            JSESSIONID = ""
            isConnected = isConnectedTemp
            CheckEnableds()
        End If
        If isConnected Then
            ' The button text is left unchanged while it reads "İptal"; otherwise it reflects the
            ' new state.
            btnConnect.Text = IIf(btnConnect.Text <> "İptal", "Çıkış", btnConnect.Text)
            StatusLabel4.ForeColor = Color.DarkGreen
            StatusLabel4.Width = IIf(TextRenderer.MeasureText("Portal Aktif", StatusLabel4.Font).Width + 2 < 65, 65, TextRenderer.MeasureText("Portal Aktif", StatusLabel4.Font).Width + 2)
            StatusLabel4.Text = "Portal Aktif"
        Else
            btnConnect.Text = IIf(btnConnect.Text <> "İptal", "Bağlan", btnConnect.Text)
            StatusLabel4.ForeColor = Color.DarkRed
            StatusLabel4.Width = IIf(TextRenderer.MeasureText("Portal Pasif", StatusLabel4.Font).Width + 2 < 65, 65, TextRenderer.MeasureText("Portal Pasif", StatusLabel4.Font).Width + 2)
            StatusLabel4.Text = "Portal Pasif"
            JSESSIONID = ""

        End If
        ' Connect stays enabled only when IsI is True, the trimmed TC text has 11 characters,
        ' CheckTC returns an empty string for it, and a password is entered or manual mode is
        ' checked.
        Dim retcode = CheckTC(txtTC.Text)
        btnConnect.Enabled = IsI And txtTC.Text.Trim <> "" And retcode = "" And Len(txtTC.Text.Trim) = 11 And (txtPass.Text.Trim <> "" Or chkManual.CheckState = CheckState.Checked)
        CheckSession = isConnectedTemp
        StartTimers(timerenabled)
    End Function

    ''' <summary>
    ''' Runs only while Isim is empty, so the first response that has both names sets it once. Each
    ''' value is found by searching for the quoted key followed by :" and reading up to the next
    ''' quote, so "adi":"X" gives X.
    ''' </summary>
    Private Sub GetMyInfos(responsem As String)
        On Error Resume Next
        If Isim <> "" Then Exit Sub
        Dim name As Object = ""
        Dim surname As Object = ""
        Dim ii As Object = ""
        Dim ix As Object = 0
        Dim iy As Object
        ix = InStr(1, responsem, """tcKimlikNo"":""", CompareMethod.Text)
        If ix > 0 Then
            iy = 0
            iy = InStr(ix + """tcKimlikNo"":""".Length, responsem, """", CompareMethod.Text)
            If iy > 0 Then
                Call Mid(responsem, ix + """tcKimlikNo"":""".Length, iy - (ix + """tcKimlikNo"":""".Length)).Trim()
            End If
        End If
        ix = 0
        ix = InStr(1, responsem, """adi"":""", CompareMethod.Text)
        If ix > 0 Then
            iy = 0
            iy = InStr(ix + """adi"":""".Length, responsem, """", CompareMethod.Text)
            If iy > 0 Then
                name = Mid(responsem, ix + """adi"":""".Length, iy - (ix + """adi"":""".Length)).Trim
            End If
        End If
        ix = 0
        ix = InStr(1, responsem, """soyadi"":""", CompareMethod.Text)
        If ix > 0 Then
            iy = 0
            iy = InStr(ix + """soyadi"":""".Length, responsem, """", CompareMethod.Text)
            If iy > 0 Then
                surname = Mid(responsem, ix + """soyadi"":""".Length, iy - (ix + """soyadi"":""".Length)).Trim
            End If
        End If
        If name <> "" And surname <> "" Then Isim = name & " " & surname
        ix = 0
        ' This id is unquoted in the response, so it is read up to the next comma;
        ' "uzlastirmaciId":42, gives "42", and Sicil changes only when something was found.
        ix = InStr(1, responsem, """uzlastirmaciId"":", CompareMethod.Text)
        If ix > 0 Then
            iy = 0
            iy = InStr(ix + """uzlastirmaciId"":".Length, responsem, ",", CompareMethod.Text)
            If iy > 0 Then
                ii = Mid(responsem, ix + """uzlastirmaciId"":".Length, iy - (ix + """uzlastirmaciId"":".Length)).Trim
            End If
        End If
        If ii <> "" Then Sicil = ii
    End Sub

    ''' <summary>
    ''' Returns True when at least one incoming record was built. It needs IsI and an active session
    ''' from CheckSession, and the response must contain gorevlendirmeTarihi or birimId to be
    ''' parsed.
    ''' </summary>
    Private Function CheckGelen() As Boolean
        On Error Resume Next
        CheckGelen = False
        Dim timerenabled As Object = StopTimers()
        If bCancel = True Then
            TimerProcess.Enabled = False
            TimerMain.Enabled = False
            Exit Function
        End If
        If CheckChrome(False, False) = False Then
            StartTimers(timerenabled)
            Exit Function
        End If
        BtnGelen.ForeColor = Color.DarkGreen
        BtnGelen.Text = "Kontrol..."
        BtnGelen.Enabled = True
        Dim sourceCode As String = ""
        Dim retS As String = ""
        If IsI = False Then
            GoTo Devam12
        End If
        If CheckSession() = False Then
            GoTo Devam12
        End If
        sourceCode = Chrome_Response("https://uzlastirmaci.uyap.gov.tr/uzl_gelen_isleri_sorgula.ajx")
        If sourceCode.ToString = "CANCEL" Then
            GoTo Devam12
        End If
        If sourceCode = "" Or (InStr(1, sourceCode, "gorevlendirmeTarihi", CompareMethod.Text) <= 0 And InStr(1, sourceCode, "birimId", CompareMethod.Text) <= 0) Then GoTo Devam12
        ' The first CSV row holds column names, and each later row's fields are matched to them by
        ' position after splitting on "~".
        Dim csvRows() As String = JSonToCSV(sourceCode, "~").Split(vbCrLf)
        Dim columnNames() As String = csvRows(0).Split("~")
        Dim tarih As Object
        Dim birimId As Object
        Dim birimadi As Object
        Dim dosyaId As Object
        Dim dosyaNo As Object
        Dim tarihTemp As Object
        Dim gun, ay, yil, saat, dakika, saniye As Object
        Dim k As Integer
        retS = ""
        For i = 1 To csvRows.GetUpperBound(0)
            tarih = ""
            birimId = ""
            birimadi = ""
            dosyaId = ""
            dosyaNo = ""
            For j As Integer = columnNames.GetLowerBound(0) To columnNames.GetUpperBound(0)
                Select Case columnNames(j).Trim
                    Case "gorevlendirmeTarihi"
                        tarihTemp = ""
                        tarihTemp = csvRows(i).Split("~")(j).Trim
                        ' Ten passes collapse runs of double spaces so CDate can parse the text,
                        ' which is then rewritten as dd.MM.yyyy HH:mm:ss.
                        For k = 1 To 10
                            tarihTemp = ReplaceStr(tarihTemp, "  ", " ", 1, -1, CompareMethod.Text).Trim
                        Next k
                        gun = CDate(tarihTemp).Day.ToString.PadLeft(2, "0")
                        ay = CDate(tarihTemp).Month.ToString.PadLeft(2, "0")
                        yil = CDate(tarihTemp).Year.ToString
                        saat = CDate(tarihTemp).Hour.ToString.PadLeft(2, "0")
                        dakika = CDate(tarihTemp).Minute.ToString.PadLeft(2, "0")
                        saniye = CDate(tarihTemp).Second.ToString.PadLeft(2, "0")
                        tarihTemp = gun & "." & ay & "." & yil & " " & saat & ":" & dakika & ":" & saniye
                        tarih = tarihTemp
                    Case "birimId"
                        birimId = csvRows(i).Split("~")(j).Trim
                    Case "birimAdi"
                        birimadi = csvRows(i).Split("~")(j).Trim
                    Case "dosyaId"
                        dosyaId = csvRows(i).Split("~")(j).Trim
                    Case "dosyaNo"
                        dosyaNo = csvRows(i).Split("~")(j).Trim
                End Select
            Next j
            ' Each record is "index=birimId=dosyaNo=dosyaId=birimadi=tarih" with the index
            ' starting at 0, records joined by CRLF; a column missing from the header leaves its
            ' field empty, e.g. "0==12=34=X=" when birimId and the date are absent.
            retS &= IIf(retS <> "", vbCrLf, "") & (i - 1) & "=" & birimId & "=" & dosyaNo & "=" & dosyaId & "=" & birimadi & "=" & tarih
        Next i
        If retS.Trim = "" Then
            GoTo Devam12
        End If
        CheckGelen = True
        Dim retVal = Split(retS, vbCrLf)
        If retVal.Count <= 0 Then GoTo Devam12
        ' The record list is kept in AccessibleDescription, the count is shown in the button text,
        ' and the panel is placed right-aligned one pixel below the button.
        BtnGelen.AccessibleDescription = retS
        BtnGelen.ForeColor = Color.Red
        BtnGelen.Text = "Gelen İşler (" & retVal.Count & ")"
        PanelGelen.Left = BtnGelen.Right - PanelGelen.Width
        PanelGelen.Top = BtnGelen.Bottom + 1
        retVal = Nothing
        retVal = Nothing
        StartTimers(timerenabled)
        Exit Function
' Every failed or empty check lands here, clearing the stored list and restoring the plain button
' before the timers restart.
Devam12:
        retVal = Nothing
        retVal = Nothing
        BtnGelen.AccessibleDescription = ""
        BtnGelen.ForeColor = Color.Black
        BtnGelen.Text = "Gelen İşler"
        StartTimers(timerenabled)
    End Function

    ''' <summary>
    ''' Highlights the hovered label in gLbl and gives every other label the panel colour; a sender
    ''' not in gLbl gives IndexOf -1, so all are reset.
    ''' </summary>
    Private Sub Lbl_MouseEnter(sender As Object, e As EventArgs)
        On Error Resume Next
        For i As Integer = gLbl.GetLowerBound(0) To gLbl.GetUpperBound(0)
            If i = Array.IndexOf(gLbl, CType(sender, Label)) Then
                gLbl(i).BackColor = Color.LightBlue
            Else
                gLbl(i).BackColor = PanelGelen.BackColor
            End If
        Next
    End Sub
End Class
