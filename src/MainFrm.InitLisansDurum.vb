Imports System.Data.SQLite

Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reconciles the licence state kept in the local kod table with the remote server, whose calls
    ''' go through GetResultFromElreto. When no code exists it creates a new one. It then shows the
    ''' code and licence in LblKod and LblLisans, enforces the 30-day trial or the one-year licence
    ''' term, and records an OPEN event. When the app is licensed to an owner, it deletes every
    ''' other user's folders and rows. Its results land in shared module fields (Kodum, Lisans,
    ''' IlkZaman, LisansZaman, Sahip, Zaman, Kaynak) that the rest of the form reads.
    ''' </summary>
    Private Sub InitLisansDurum()
        ' Any failing statement is skipped and execution goes on. Err is only read later, when
        ' WriteLog records it and when the no-connection message shows Err.Description.
        On Error Resume Next
        ' The returned value is handed back to StartTimers just before the cancel exit in the
        ' code-generation loop, the two expiry exits and the cancel exit in the tc reader loop.
        Dim iTimers As Object = StopTimers()
        Dim sModuleName As Object = ""
        Dim data As Object
        Dim dataNext As Object
        Dim datInsert As Object
        Dim buzaman As Object
        Dim bTmp As Object
        Dim cTmp As Object
        Dim eTmp As Object
        Dim s As Object
        Dim kod As Object
        Dim onayicheck As Object
        ' ConnectionWebOpen is sampled once here. Creating a new code, correcting the recorded
        ' source, logging the OPEN event and the final server refresh all run only when this
        ' snapshot is True.
        Dim onaycheck As Boolean = ConnectionWebOpen
        Dim bChk As Boolean = False
        ' Each remote call fills a RESULTAREO. Throughout the method, a call counts as successful
        ' only when Status is True and RowNumber is above zero.
        Dim areoinfo As RESULTAREO
        areoinfo = New RESULTAREO
        '##### kod bilgileri ana sunucudan konrol ediliyor #####

        Dim cmd As New SQLiteCommand
        cmd.Connection = Connection
        cmd.CommandType = CommandType.Text
        ' Only the first row of the local kod table is read, so one code per installation is
        ' assumed.
        cmd.CommandText = "select * from kod LIMIT 1"
        ' Command and rd are shared with other code, so a reader still open from elsewhere is
        ' closed before rd is reassigned.
        Command = cmd
        '-- cleanup
        If Not rd Is Nothing Then
            If Not rd.IsClosed Then
                rd.Close()
            End If
        End If
        rd = Command.ExecuteReader
        '-- is there data
        If rd.HasRows Then
            '-- get data
            rd.Read()
            Kodum = rd("kod").ToString.Trim
            Lisans = CBool(rd("lisans"))
            IlkZaman = rd("ilkzaman").ToString.Trim
            LisansZaman = rd("lisanszaman").ToString.Trim
            ' An owner already set in Sahip takes precedence over the one stored in the row.
            If Sahip = "" Then Sahip = rd("tc").ToString.Trim
            Zaman = rd("zaman").ToString.Trim
            Kaynak = rd("kaynak").ToString.Trim
        End If
        rd.Close()
        Command.Dispose()
        Dim MyAddr As String = ""
        ' InStr returns 0 when the domain text is absent, so MyAddr is MERKEZ unless ThisDomain
        ' contains that domain, compared case-insensitively. The value is later compared with the
        ' stored Kaynak to detect a change of network.
        If InStr(1, ThisDomain, "adalet.gov.tr", vbTextCompare) <= 0 Then MyAddr = "MERKEZ" Else MyAddr = "ADALET"
        ' With a code on file, the server row is fetched first so that a licence date extended on
        ' the server reaches this machine.
        If MainModule.Kodum <> "" Then
            bChk = False
            areoinfo = New RESULTAREO
            ' The CSV reply is split on CRLF. Each loop starts at index 1 and requires an upper
            ' bound above 0, so the first line is never read as data, and rdElreto(i, name) reads
            ' a named column from line i.
            areoinfo = MainModule.GetResultFromElreto("get", "select top 1 * from kod where kod='" & SqlStr(MainModule.Kodum) & "'", "csv", False)
            If areoinfo.Status And areoinfo.RowNumber > 0 Then
                '-- get data
                m_rdRows = New String() {}
                m_rdRows = Split(areoinfo.Result, vbCrLf)
                ' bChk becomes True as soon as the reply has two or more lines, even if those
                ' lines turn out blank. Only when it stays False is the row treated as missing on
                ' the server.
                If m_rdRows.GetUpperBound(0) > 0 Then
                    bChk = True
                    'result
                    Dim i As Integer
                    For i = 1 To m_rdRows.GetUpperBound(0)
                        If m_rdRows(i).Trim = "" Then Continue For
                        If bCancel Or bCancelLoad Then
                            Return
                        End If
                        '-- get data
                        If TrDate(rdElreto(i, "lisanszaman")) > TrDate(LisansZaman) Then
                            ' Only a strictly later server date replaces the local one, so a local
                            ' licence date is never moved backwards by this step.
                            LisansZaman = rdElreto(i, "lisanszaman")
                        End If
                    Next
                End If
            End If
            ' The server has no usable row for this code. An insert is tried first, then an update
            ' with the same values, and if that also fails the same update is sent once more.
            If Not bChk Then
                bChk = False
                areoinfo = New RESULTAREO
                ' Values are embedded as SQL literals. SqlStr and Replace both double single
                ' quotes, while the address has its quotes turned into spaces and is upper-cased
                ' through UpperText.
                areoinfo = MainModule.GetResultFromElreto("set", "insert into kod (kod,ilkzaman,lisanszaman,tc,lisans,zaman,isim,sicil,telefon,adres,computername,username,ip,kaynak) values ('" & SqlStr(MainModule.Kodum) & "','" & SqlStr(IlkZaman) & "','" & SqlStr(LisansZaman) & "','" & SqlStr(Sahip) & "'," & IIf(Lisans = True, "1", "0") & ",'" & SqlStr(Zaman) & "','" & Replace(Isim, "'", "''") & "','" & Replace(Sicil, "'", "''") & "','" & Replace(Telefonum, "'", "''") & "','" & UpperText(ReplaceStr(Adresim, "'", " ", 1, -1, vbTextCompare), True) & "','" & SqlStr(MyComputerName) & "','" & SqlStr(MyUserName) & "','" & SqlStr(MyIP) & "','" & SqlStr(MyKaynak) & "')", "csv", False)
                If areoinfo.Status And areoinfo.RowNumber > 0 Then
                    bChk = True
                End If
                If Not bChk Then
                    ' sModuleName stays empty, so the IIf parts add nothing and the log entry
                    ' carries only this method's name.
                    WriteLog(Err(), sModuleName & IIf(sModuleName <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(sModuleName <> "", ")", ""), "")
                    bChk = False
                    areoinfo = New RESULTAREO
                    areoinfo = MainModule.GetResultFromElreto("set", "update kod set kod='" & SqlStr(MainModule.Kodum) & "', ilkzaman='" & SqlStr(IlkZaman) & "', lisanszaman='" & SqlStr(LisansZaman) & "', tc='" & SqlStr(Sahip) & "', lisans=" & IIf(Lisans = True, "1", "0") & ", zaman='" & SqlStr(Zaman) & "', isim='" & Replace(Isim, "'", "''") & "', sicil='" & Replace(Sicil, "'", "''") & "', telefon='" & Replace(Telefonum, "'", "''") & "', adres='" & UpperText(ReplaceStr(Adresim, "'", " ", 1, -1, vbTextCompare), True) & "', computername='" & SqlStr(MyComputerName) & "', username='" & SqlStr(MyUserName) & "', ip='" & SqlStr(MyIP) & "', kaynak='" & SqlStr(MyKaynak) & "' where kod='" & SqlStr(MainModule.Kodum) & "'", "csv", False)
                    If areoinfo.Status And areoinfo.RowNumber > 0 Then
                        bChk = True
                    End If
                    If Not bChk Then
                        WriteLog(Err(), sModuleName & IIf(sModuleName <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(sModuleName <> "", ")", ""), "")
                        bChk = False
                        areoinfo = New RESULTAREO
                        areoinfo = MainModule.GetResultFromElreto("set", "update kod set kod='" & SqlStr(MainModule.Kodum) & "', ilkzaman='" & SqlStr(IlkZaman) & "', lisanszaman='" & SqlStr(LisansZaman) & "', tc='" & SqlStr(Sahip) & "', lisans=" & IIf(Lisans = True, "1", "0") & ", zaman='" & SqlStr(Zaman) & "', isim='" & Replace(Isim, "'", "''") & "', sicil='" & Replace(Sicil, "'", "''") & "', telefon='" & Replace(Telefonum, "'", "''") & "', adres='" & UpperText(ReplaceStr(Adresim, "'", " ", 1, -1, vbTextCompare), True) & "', computername='" & SqlStr(MyComputerName) & "', username='" & SqlStr(MyUserName) & "', ip='" & SqlStr(MyIP) & "', kaynak='" & SqlStr(MyKaynak) & "' where kod='" & SqlStr(MainModule.Kodum) & "'", "csv", False)
                        If areoinfo.Status And areoinfo.RowNumber > 0 Then
                            bChk = True
                        End If
                    End If
                End If
                ' Reached only when the server lacked the row. The local source is set to MyAddr
                ' whether or not the server calls succeeded.
                cmd = New SQLiteCommand
                cmd.Connection = Connection
                cmd.CommandType = CommandType.Text
                cmd.CommandText = "update kod set kaynak=@kaynak where kod=@kod"
                cmd.Parameters.AddWithValue("@kaynak", MyAddr)
                cmd.Parameters.AddWithValue("@kod", MainModule.Kodum)
                Using cmd
                    cmd.ExecuteNonQuery()
                End Using
            End If
            ' A licensed or owned code has its local row rewritten with the merged licence date,
            ' owner and time. Here kaynak takes MyKaynak, not MyAddr.
            If Lisans Or Sahip <> "" Then
                'update
                cmd = New SQLiteCommand
                cmd.Connection = Connection
                cmd.CommandType = CommandType.Text
                cmd.CommandText = "update kod set lisans=" & IIf(Lisans = True, "1", "0") & ",lisanszaman=@lisanszaman,tc=@tc,zaman=@zaman,kaynak=@kaynak where kod=@kod"
                cmd.Parameters.AddWithValue("@lisanszaman", LisansZaman)
                cmd.Parameters.AddWithValue("@tc", Sahip)
                cmd.Parameters.AddWithValue("@zaman", Zaman)
                cmd.Parameters.AddWithValue("@kaynak", MyKaynak)
                cmd.Parameters.AddWithValue("@kod", MainModule.Kodum)
                Using cmd
                    cmd.ExecuteNonQuery()
                End Using
            End If
        End If

        ' Without a code the app cannot run offline. If the host answers but ConnectionWebOpen was
        ' False, the error is logged and shown. If the host does not answer, a plain message is
        ' shown. Either way the form closes and the method returns.
        If MainModule.Kodum = "" Then
            If IsInternet("uzlastirmaci.uyap.gov.tr") Then
                If Not onaycheck Then
                    WriteLog(Err(), sModuleName & IIf(sModuleName <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(sModuleName <> "", ")", ""), "")
                    MsgBox("Lisans kontrol sunucusuna erişilemiyor. İnternet bağlantınızı kontrol ediniz. Unutmayınız uygulamanın ilk kullanımında internet bağlantınızın mevcut olması gerekir." & vbCrLf & vbCrLf & Err.Description, vbOKOnly, "Elreto Uzlaştırmacı Uygulaması")
                    Close()
                    Return
                End If
            Else
                MsgBox("Lisans kontrol sunucusuna erişilemiyor. İnternet bağlantınızı kontrol ediniz. Unutmayınız uygulamanın ilk kullanımında internet bağlantınızın mevcut olması gerekir.", vbOKOnly, "Elreto Uzlaştırmacı Uygulaması")
                Close()
                Return
            End If
        End If
        If onaycheck And Kodum <> "" Then
            ' StrComp with text comparison returns 0 for equal strings ignoring case. Any other
            ' result means the recorded source differs from the current network.
            If StrComp(MyAddr, Kaynak, vbTextCompare) <> 0 Then
                bChk = False
                areoinfo = New RESULTAREO
                ' The insert normally fails when the code already exists on the server. The
                ' fallback then updates only kaynak.
                areoinfo = MainModule.GetResultFromElreto("set", "insert into kod (kod,ilkzaman,lisanszaman,tc,lisans,zaman,isim,sicil,telefon,adres,computername,username,ip,kaynak) values ('" & SqlStr(MainModule.Kodum) & "','" & SqlStr(IlkZaman) & "','" & SqlStr(LisansZaman) & "','" & SqlStr(Sahip) & "'," & IIf(Lisans = True, "1", "0") & ",'" & SqlStr(Zaman) & "','" & Replace(Isim, "'", "''") & "','" & Replace(Sicil, "'", "''") & "','" & Replace(Telefonum, "'", "''") & "','" & UpperText(ReplaceStr(Adresim, "'", " ", 1, -1, vbTextCompare), True) & "','" & SqlStr(MyComputerName) & "','" & SqlStr(MyUserName) & "','" & SqlStr(MyIP) & "','" & SqlStr(MyKaynak) & "')", "csv", False)
                If areoinfo.Status And areoinfo.RowNumber > 0 Then
                    bChk = True
                End If
                If Not bChk Then
                    WriteLog(Err(), sModuleName & IIf(sModuleName <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(sModuleName <> "", ")", ""), "")
                    bChk = False
                    areoinfo = New RESULTAREO
                    areoinfo = MainModule.GetResultFromElreto("set", "update kod set kaynak='" & SqlStr(MyKaynak) & "' where kod='" & SqlStr(MainModule.Kodum) & "'", "csv", False)
                    If areoinfo.Status And areoinfo.RowNumber > 0 Then
                        bChk = True
                    End If
                    If Not bChk Then
                        WriteLog(Err(), sModuleName & IIf(sModuleName <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(sModuleName <> "", ")", ""), "")
                    End If
                End If
                ' The local source is set to MyKaynak after the server attempts, whatever their
                ' outcome.
                cmd = New SQLiteCommand
                cmd.Connection = Connection
                cmd.CommandType = CommandType.Text
                cmd.CommandText = "update kod set kaynak=@kaynak where kod=@kod"
                cmd.Parameters.AddWithValue("@kaynak", MyKaynak)
                cmd.Parameters.AddWithValue("@kod", MainModule.Kodum)
                Using cmd
                    cmd.ExecuteNonQuery()
                End Using
            End If
        End If
        If onaycheck And Kodum = "" Then
            ' Each pass proposes one candidate code. Continue Do retries with a fresh candidate
            ' when the code is taken or the server insert fails. Exit Do ends the loop only after
            ' both the server and the local insert have been issued.
            Do
                ' DoEvents lets the form process input, so a cancel can set bCancel and leave the
                ' loop with the timers restarted.
                Application.DoEvents()
                If bCancel Then
                    StartTimers(iTimers)
                    Return
                End If
                MainModule.Kodum = ""
                data = -1
                Dim iL As Integer = 1
                ' Characters are appended from Rakamlar at random positions, and a position equal
                ' to the previous pick is discarded. iL starts at 1 and the loop exits once it
                ' passes 6, giving six characters. For example, picks 3, 3, 5 append positions 3
                ' and 5 only.
                Do
                    dataNext = MainModule.GetRandom(1, Len(Rakamlar))
                    If dataNext <> data Then
                        data = dataNext
                        MainModule.Kodum = MainModule.Kodum & Mid$(Rakamlar, dataNext, 1)
                        iL += 1
                        If iL > 6 Then Exit Do
                    End If
                Loop
                MainModule.Generator = Nothing
                kod = ""
                bChk = False
                areoinfo = New RESULTAREO
                ' isnull returns an empty kod when no row matches. Any non-empty value means the
                ' candidate is already in use, and the loop tries again.
                areoinfo = MainModule.GetResultFromElreto("get", "select isnull((select top 1 kod from kod where kod='" & SqlStr(MainModule.Kodum) & "'),'') as kod", "csv", False)
                If areoinfo.Status And areoinfo.RowNumber > 0 Then
                    '-- get data
                    m_rdRows = New String() {}
                    m_rdRows = Split(areoinfo.Result, vbCrLf)
                    If m_rdRows.GetUpperBound(0) > 0 Then
                        bChk = True
                        'result
                        Dim i As Integer
                        For i = 1 To m_rdRows.GetUpperBound(0)
                            If m_rdRows(i).Trim = "" Then Continue For
                            If bCancel Or bCancelLoad Then
                                Return
                            End If
                            '-- get data
                            kod = rdElreto(i, "kod")
                        Next
                    End If
                End If
                If kod.Trim <> "" Then
                    Continue Do
                End If
                bChk = False
                areoinfo = New RESULTAREO
                ' The server clock, formatted by CONVERT styles 104 and 108 as dd.MM.yyyy
                ' HH:mm:ss, becomes the trial start. This keeps the local clock from shifting it.
                areoinfo = MainModule.GetResultFromElreto("get", "select CONVERT(varchar,GETDATE(),104)+' '+CONVERT(varchar,GETDATE(),108) as ilkzaman", "csv", False)
                If areoinfo.Status And areoinfo.RowNumber > 0 Then
                    '-- get data
                    m_rdRows = New String() {}
                    m_rdRows = Split(areoinfo.Result, vbCrLf)
                    If m_rdRows.GetUpperBound(0) > 0 Then
                        bChk = True
                        'result
                        Dim i As Integer
                        For i = 1 To m_rdRows.GetUpperBound(0)
                            If m_rdRows(i).Trim = "" Then Continue For
                            If bCancel Or bCancelLoad Then
                                Return
                            End If
                            '-- get data
                            IlkZaman = rdElreto(i, "ilkzaman")
                        Next
                    End If
                End If
                bChk = False
                areoinfo = New RESULTAREO
                ' The insert is sent as a get so that its OUTPUT clause returns the stored zaman.
                ' IlkZaman fills both ilkzaman and zaman.
                areoinfo = MainModule.GetResultFromElreto("get", "insert into kod (kod,ilkzaman,zaman,computername,username,ip,kaynak) OUTPUT Inserted.zaman values ('" & SqlStr(MainModule.Kodum) & "','" & SqlStr(IlkZaman) & "','" & SqlStr(IlkZaman) & "','" & SqlStr(MyComputerName) & "','" & SqlStr(MyUserName) & "','" & SqlStr(MyIP) & "','" & SqlStr(MyKaynak) & "')", "csv", False)
                If areoinfo.Status And areoinfo.RowNumber > 0 Then
                    '-- get data
                    m_rdRows = New String() {}
                    m_rdRows = Split(areoinfo.Result, vbCrLf)
                    If m_rdRows.GetUpperBound(0) > 0 Then
                        bChk = True
                        'result
                        Dim i As Integer
                        For i = 1 To m_rdRows.GetUpperBound(0)
                            If m_rdRows(i).Trim = "" Then Continue For
                            If bCancel Or bCancelLoad Then
                                Return
                            End If
                            '-- get data
                            Zaman = rdElreto(i, "zaman")
                        Next
                    End If
                End If
                ' Without the OUTPUT row the code is not treated as registered, and a new
                ' candidate is generated.
                If Not bChk Then
                    Continue Do
                End If
                ' The local row is written only after the server has accepted the code, so a
                ' locally stored code always exists remotely at the time of creation.
                cmd = New SQLiteCommand
                cmd.Connection = Connection
                cmd.CommandType = CommandType.Text
                cmd.CommandText = "insert into kod (kod,ilkzaman,zaman) values (@kod,@ilkzaman,@zaman)"
                cmd.Parameters.AddWithValue("@kod", MainModule.Kodum)
                cmd.Parameters.AddWithValue("@ilkzaman", IlkZaman)
                cmd.Parameters.AddWithValue("@zaman", Zaman)
                Using cmd
                    cmd.ExecuteNonQuery()
                End Using
                Exit Do
            Loop
        End If
        MyToolTip.SetToolTip(LblKod, "Kodu kopyalamak için Ctrl + C tuşlarını kullanabilirsiniz.")
        ' Mono gives a TextBox its own edit menu ahead of ContextMenuStrip; without it KodMenu opens.
        LblKod.ContextMenu = Nothing
        ' The label shows the licence date when licensed and the purchase prompt otherwise. Yok is
        ' shown only when no code could be obtained.
        If MainModule.Kodum <> "" Then
            LblKod.Text = MainModule.Kodum
            LblLisans.Text = IIf(Lisans = True, "(Lisans " & LisansZaman & ")", "(Satın Al)")
        Else
            LblKod.Text = "Yok"
            LblLisans.Text = "(Satın Al)"
        End If
        LblKod.Refresh()
        LblLisans.Refresh()
        PanelT_ClientSizeChanged(Nothing, Nothing)
        LblLisans.Visible = True
        LblKod.Visible = True
        buzaman = ""
        ' An unlicensed or ownerless code is re-read from the server, so a licence or owner
        ' granted remotely since the last run is picked up here and written locally.
        If MainModule.Kodum <> "" And (Lisans = False Or Sahip = "") Then
            bChk = False
            areoinfo = New RESULTAREO
            areoinfo = MainModule.GetResultFromElreto("get", "select top 1 * from kod where kod='" & SqlStr(MainModule.Kodum) & "'", "csv", False)
            If areoinfo.Status And areoinfo.RowNumber > 0 Then
                '-- get data
                m_rdRows = New String() {}
                m_rdRows = Split(areoinfo.Result, vbCrLf)
                If m_rdRows.GetUpperBound(0) > 0 Then
                    bChk = True
                    'result
                    Dim i As Integer
                    For i = 1 To m_rdRows.GetUpperBound(0)
                        If m_rdRows(i).Trim = "" Then Continue For
                        If bCancel Or bCancelLoad Then
                            Return
                        End If
                        '-- get data
                        IlkZaman = rdElreto(i, "ilkzaman")
                        Lisans = CBool(rdElreto(i, "lisans"))
                        LisansZaman = rdElreto(i, "lisanszaman")
                        If Sahip = "" Then Sahip = rdElreto(i, "tc")
                        Zaman = rdElreto(i, "zaman")
                    Next
                End If
            End If
            ' The local row is only rewritten when the server reply left the code licensed or with
            ' an owner.
            If Lisans Or Sahip <> "" Then
                'update
                cmd = New SQLiteCommand
                cmd.Connection = Connection
                cmd.CommandType = CommandType.Text
                cmd.CommandText = "update kod set lisans=" & IIf(Lisans = True, "1", "0") & ",lisanszaman=@lisanszaman,tc=@tc,zaman=@zaman where kod=@kod"
                cmd.Parameters.AddWithValue("@lisanszaman", LisansZaman)
                cmd.Parameters.AddWithValue("@tc", Sahip)
                cmd.Parameters.AddWithValue("@zaman", Zaman)
                cmd.Parameters.AddWithValue("@kod", MainModule.Kodum)
                Using cmd
                    cmd.ExecuteNonQuery()
                End Using
            End If
        End If

        ' An unlicensed install may still be activated from the developeme file in AppPath. Its
        ' decrypted text is a semicolon list in the same field order as the text written back
        ' further below.
        If Lisans = False Then
            If My.Computer.FileSystem.FileExists(AppPath & "\developeme") Then
                '//encryption
                s = System.IO.File.ReadAllText(To83(AppPath & "\developeme"))
                ' A missing or unreadable file makes Split or indexing fail. Under Resume Next
                ' those statements are skipped, and x then does not match the code.
                s = Decrypt(s, "YOUR_ENCRYPTION_KEY")

                ' Fields 0 to 4 are code, first time, licence time, owner and the licensed flag.
                Dim x As Object = Split(s, ";")(0)
                Dim y As Object = Split(s, ";")(1)
                Dim z As Object = Split(s, ";")(2)
                Dim c As Object = Split(s, ";")(3)
                onayicheck = Split(s, ";")(4)
                ' The flag is accepted as True or 1. The text written back below contains the
                ' Boolean, which string concatenation renders as True.
                onayicheck = IIf(onayicheck = "True" Or onayicheck = "1", True, False)
                eTmp = Val(Split(s, ";")(5))
                ' Field 5 is taken as the time only when it is longer than two characters;
                ' otherwise field 6 is used. The text written below puts 0 in field 5, so with
                ' that layout the time is read from field 6.
                If Len(Split(s, ";")(5)) > 2 Then cTmp = Split(s, ";")(5) Else cTmp = Split(s, ";")(6)
                '-- selected check    
                If x = Kodum Then
                    ' The file is only honoured when its code equals the current one.
                    buzaman = ""
                    bChk = False
                    areoinfo = New RESULTAREO
                    areoinfo = MainModule.GetResultFromElreto("get", "select CONVERT(varchar,GETDATE(),104)+' '+CONVERT(varchar,GETDATE(),108) as buzaman", "csv", False)
                    If areoinfo.Status And areoinfo.RowNumber > 0 Then
                        '-- get data
                        m_rdRows = New String() {}
                        m_rdRows = Split(areoinfo.Result, vbCrLf)
                        If m_rdRows.GetUpperBound(0) > 0 Then
                            bChk = True
                            'result
                            Dim i As Integer
                            For i = 1 To m_rdRows.GetUpperBound(0)
                                If m_rdRows(i).Trim = "" Then Continue For
                                If bCancel Or bCancelLoad Then
                                    Return
                                End If
                                '-- get data
                                buzaman = rdElreto(i, "buzaman")
                            Next
                        End If
                    End If
                    ' When the server time cannot be obtained, the local clock is formatted the
                    ' same way, as dd.MM.yyyy HH:mm:ss, so TrDate can parse either source.
                    If buzaman = "" Then
                        buzaman = Now().Day.ToString.PadLeft(2, "0") & "." & Now().Month.ToString.PadLeft(2, "0") & "." & Now().Year.ToString & " " & Now().Hour.ToString.PadLeft(2, "0") & ":" & Now().Minute.ToString.PadLeft(2, "0") & ":" & Now().Second.ToString.PadLeft(2, "0")
                    End If
                    ' The licence date's year text is replaced by the next year, giving the date
                    ' one year later. With count -1 every occurrence of those four digits in the
                    ' text is replaced, not only the year.
                    bTmp = ReplaceStr(z, TrDate(z).Year.ToString.Trim, CInt(TrDate(z).Year + 1).ToString.Trim, 1, -1, vbTextCompare).Trim
                    ' The file's licence is applied only while its one-year end has not passed the
                    ' current server time.
                    If TrDate(bTmp) >= TrDate(buzaman) Then
                        '-- check onayi    
                        If onayicheck = True Then
                            '-- check onaylı yapalım    
                            cmd = New SQLiteCommand
                            ' The row to update is keyed on x, which equals Kodum at this point.
                            cmd.Connection = Connection
                            cmd.CommandType = CommandType.Text
                            cmd.CommandText = "update kod set ilkzaman=@ilkzaman,lisanszaman=@lisanszaman,tc=@tc,lisans=@lisans,zaman=@zaman where kod=@kod"
                            cmd.Parameters.AddWithValue("@ilkzaman", y)
                            cmd.Parameters.AddWithValue("@lisanszaman", z)
                            cmd.Parameters.AddWithValue("@tc", c)
                            cmd.Parameters.AddWithValue("@lisans", onayicheck)
                            cmd.Parameters.AddWithValue("@zaman", cTmp)
                            cmd.Parameters.AddWithValue("@kod", x)
                            Using cmd
                                cmd.ExecuteNonQuery()
                            End Using
                            ' The shared fields are set to the file's values so the expiry checks
                            ' below work on the activated licence.
                            IlkZaman = y
                            LisansZaman = z
                            If Sahip = "" Then
                                Sahip = c
                            End If
                            Lisans = onayicheck
                            Zaman = cTmp
                        End If
                    End If
                End If
            End If
        End If

        ' For these four fixed owner values the title is marked unlimited, and neither the trial
        ' check nor the licence-expiry check runs.
        If Sahip = "11111111110" Or Sahip = "22222222220" Or Sahip = "33333333330" Or Sahip = "44444444440" Then
            Text = Text & " Sınırsız Kullanım"
        Else
            ' The trial applies only to an unlicensed code with a real start time. The far-future
            ' sentinel written on expiry, and an empty start, skip it.
            If Lisans = False And (IlkZaman <> "" And IlkZaman <> "31.12.3000 23:59:59") Then
                'deneme kullanımı yapıyoruz    
                buzaman = ""
                bChk = False
                areoinfo = New RESULTAREO
                areoinfo = MainModule.GetResultFromElreto("get", "select CONVERT(varchar,GETDATE(),104)+' '+CONVERT(varchar,GETDATE(),108) as buzaman", "csv", False)
                If areoinfo.Status And areoinfo.RowNumber > 0 Then
                    '-- get data
                    m_rdRows = New String() {}
                    m_rdRows = Split(areoinfo.Result, vbCrLf)
                    If m_rdRows.GetUpperBound(0) > 0 Then
                        bChk = True
                        'result
                        Dim i As Integer
                        For i = 1 To m_rdRows.GetUpperBound(0)
                            If m_rdRows(i).Trim = "" Then Continue For
                            If bCancel Or bCancelLoad Then
                                Return
                            End If
                            '-- get data
                            buzaman = rdElreto(i, "buzaman")
                        Next
                    End If
                End If
                If buzaman = "" Then
                    buzaman = Now().Day.ToString.PadLeft(2, "0") & "." & Now().Month.ToString.PadLeft(2, "0") & "." & Now().Year.ToString & " " & Now().Hour.ToString.PadLeft(2, "0") & ":" & Now().Minute.ToString.PadLeft(2, "0") & ":" & Now().Second.ToString.PadLeft(2, "0")
                End If
                ' The absolute day difference between trial start and now is compared with 30. For
                ' example, 12 elapsed days show 18 days left. At exactly 30 days the title shows 0
                ' and the app still runs. From 31 days the trial has ended.
                If Math.Abs(DateDiff(DateInterval.Day, TrDate(IlkZaman), TrDate(buzaman), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)) > 30 Then
                    ' LisansAlarm records which limit was hit: 30 for the trial, 365 for the
                    ' yearly licence.
                    LisansAlarm = 30
                    BackgroundImage = Nothing
                    Show()
                    Refresh()
                    PanelT_ClientSizeChanged(Nothing, Nothing)
                    ' The message states that the code has been copied. LblLisans_LinkClicked is
                    ' then run directly, before the method returns.
                    MsgBox("30 günlük deneme sürümü kullanım hakkınız bitmiştir. Uygulamayı kullanmaya devam etmek istiyorsanız lütfen lisanslama işlemi yapınız." & vbCrLf & vbCrLf & "UYGULAMA KODU: " & vbCrLf & Kodum & vbCrLf & "(Uygulama kodunuz hafızaya alınmıştır)", vbInformation, "Elreto Uzlaştırmacı Uygulaması")
                    LblLisans_LinkClicked(Nothing, Nothing)
                    StartTimers(iTimers)
                    Return
                Else
                    Text = Text & " Deneme kullanımı için " & (30 - Math.Abs(DateDiff(DateInterval.Day, TrDate(IlkZaman), TrDate(buzaman), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1))).ToString.Trim & " gün kaldı."
                End If
            End If
            ' Only a licensed code with real start and licence dates is written to the developeme
            ' file and checked for yearly expiry.
            If MainModule.Kodum <> "" And ((IlkZaman <> "" And IlkZaman <> "31.12.3000 23:59:59") And (LisansZaman <> "" And LisansZaman <> "31.12.3000 23:59:59") And Lisans = True) Then
                ' The field order matches the parse above. The literal 0 in field 5 makes that
                ' parse take the time from field 6.
                datInsert = Encrypt(MainModule.Kodum & ";" & IlkZaman & ";" & LisansZaman & ";" & Sahip & ";" & Lisans & ";" & 0 & ";" & Zaman, "YOUR_ENCRYPTION_KEY")
                ' File.WriteAllText refuses to overwrite a read-only file, so the attributes are
                ' reset to Normal first. Afterwards the file is set to ReadOnly and Hidden again.
                System.IO.File.SetAttributes(To83(AppPath & "\developeme"), IO.FileAttributes.Normal)
                System.IO.File.WriteAllText(To83(AppPath & "\developeme"), datInsert)
                System.IO.File.SetAttributes(To83(AppPath & "\developeme"), IO.FileAttributes.ReadOnly Or IO.FileAttributes.Hidden)
                buzaman = ""
                bChk = False
                areoinfo = New RESULTAREO
                areoinfo = MainModule.GetResultFromElreto("get", "select CONVERT(varchar,GETDATE(),104)+' '+CONVERT(varchar,GETDATE(),108) as buzaman", "csv", False)
                If areoinfo.Status And areoinfo.RowNumber > 0 Then
                    '-- get data
                    m_rdRows = New String() {}
                    m_rdRows = Split(areoinfo.Result, vbCrLf)
                    If m_rdRows.GetUpperBound(0) > 0 Then
                        bChk = True
                        'result
                        Dim i As Integer
                        For i = 1 To m_rdRows.GetUpperBound(0)
                            If m_rdRows(i).Trim = "" Then Continue For
                            If bCancel Or bCancelLoad Then
                                Return
                            End If
                            '-- get data
                            buzaman = rdElreto(i, "buzaman")
                        Next
                    End If
                End If
                If buzaman = "" Then
                    buzaman = Now().Day.ToString.PadLeft(2, "0") & "." & Now().Month.ToString.PadLeft(2, "0") & "." & Now().Year.ToString & " " & Now().Hour.ToString.PadLeft(2, "0") & ":" & Now().Minute.ToString.PadLeft(2, "0") & ":" & Now().Second.ToString.PadLeft(2, "0")
                End If
                ' The licence runs one year from LisansZaman, computed by the same year-text
                ' replacement as for the file. Once that end is before the current time, the
                ' licence is withdrawn both remotely and locally.
                bTmp = ReplaceStr(LisansZaman, TrDate(LisansZaman).Year.ToString.Trim, CInt(TrDate(LisansZaman).Year + 1).ToString.Trim, 1, -1, vbTextCompare).Trim
                If TrDate(bTmp) < TrDate(buzaman) Then '''-- son kullanım tarihi geçmiş    
                    Lisans = False
                    LisansZaman = ""
                    LblLisans.Text = "(Satın Al)"
                    bChk = False
                    areoinfo = New RESULTAREO
                    ' The update is sent as a get so that its OUTPUT clause returns the new zaman,
                    ' which is then stored locally.
                    areoinfo = MainModule.GetResultFromElreto("get", "update kod set lisans=0, lisanszaman='31.12.3000 23:59:59', zaman='" & SqlStr(buzaman) & "', computername='" & SqlStr(MyComputerName) & "', username='" & SqlStr(MyUserName) & "', ip='" & SqlStr(MyIP) & "', kaynak='" & SqlStr(MyKaynak) & "' output inserted.zaman where kod='" & SqlStr(MainModule.Kodum) & "'", "csv", False)
                    If areoinfo.Status And areoinfo.RowNumber > 0 Then
                        '-- get data
                        m_rdRows = New String() {}
                        m_rdRows = Split(areoinfo.Result, vbCrLf)
                        If m_rdRows.GetUpperBound(0) > 0 Then
                            bChk = True
                            'result
                            Dim i As Integer
                            For i = 1 To m_rdRows.GetUpperBound(0)
                                If m_rdRows(i).Trim = "" Then Continue For
                                If bCancel Or bCancelLoad Then
                                    Return
                                End If
                                '-- get data
                                Zaman = rdElreto(i, "zaman")
                            Next
                        End If
                    End If
                    cmd = New SQLiteCommand
                    cmd.Connection = Connection
                    cmd.CommandType = CommandType.Text
                    ' The local row gets the same sentinel licence date as the server, so the
                    ' licensed check above no longer applies to it on the next run.
                    cmd.CommandText = "update kod set lisans=0, lisanszaman='31.12.3000 23:59:59', zaman=@zaman where kod=@kod"
                    cmd.Parameters.AddWithValue("@zaman", Zaman)
                    cmd.Parameters.AddWithValue("@kod", MainModule.Kodum)
                    Using cmd
                        cmd.ExecuteNonQuery()
                    End Using
                    LisansAlarm = 365
                    BackgroundImage = Nothing
                    Show()
                    Refresh()
                    PanelT_ClientSizeChanged(Nothing, Nothing)
                    MsgBox("1 yıllık lisans kullanım hakkınız bitmiştir. Uygulamayı kullanmaya devam etmek istiyorsanız lütfen lisanslama işlemi yapınız." & vbCrLf & vbCrLf & "UYGULAMA KODU: " & vbCrLf & Kodum & vbCrLf & "(Uygulama kodunuz hafızaya alınmıştır)", vbInformation, "Elreto Uzlaştırmacı Uygulaması")
                    LblLisans_LinkClicked(Nothing, Nothing)
                    StartTimers(iTimers)
                    Return
                Else
                    ' The days left are counted from the current time to the one-year end. For
                    ' example, an end 40 days away shows 40.
                    Text = Text & " Lisans bitimi için " & Math.Abs(DateDiff(DateInterval.Day, TrDate(buzaman), TrDate(bTmp), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)).ToString.Trim & " gün kaldı."
                End If
            End If
        End If

        If onaycheck Then
            buzaman = ""
            bChk = False
            areoinfo = New RESULTAREO
            ' The OPEN event is stamped with server time when available, otherwise with the local
            ' clock in the same format.
            areoinfo = MainModule.GetResultFromElreto("get", "select CONVERT(varchar,GETDATE(),104)+' '+CONVERT(varchar,GETDATE(),108) as buzaman", "csv", False)
            If areoinfo.Status And areoinfo.RowNumber > 0 Then
                '-- get data
                m_rdRows = New String() {}
                m_rdRows = Split(areoinfo.Result, vbCrLf)
                If m_rdRows.GetUpperBound(0) > 0 Then
                    bChk = True
                    'result
                    Dim i As Integer
                    For i = 1 To m_rdRows.GetUpperBound(0)
                        If m_rdRows(i).Trim = "" Then Continue For
                        If bCancel Or bCancelLoad Then
                            Return
                        End If
                        '-- get data
                        buzaman = rdElreto(i, "buzaman")
                    Next
                End If
            End If
            If buzaman = "" Then
                buzaman = Now().Day.ToString.PadLeft(2, "0") & "." & Now().Month.ToString.PadLeft(2, "0") & "." & Now().Year.ToString & " " & Now().Hour.ToString.PadLeft(2, "0") & ":" & Now().Minute.ToString.PadLeft(2, "0") & ":" & Now().Second.ToString.PadLeft(2, "0")
            End If
            '-- uygulama çalıştırma bilgisi gönderiliyor    
            bChk = False
            areoinfo = New RESULTAREO
            areoinfo = MainModule.GetResultFromElreto("set", "insert into olay (kod,zaman,olay,version,computername,username,ip,iopen) values ('" & SqlStr(MainModule.Kodum) & "','" & SqlStr(buzaman) & "','OPEN','" & SqlStr(MyVer) & "','" & SqlStr(MyComputerName) & "','" & SqlStr(MyUserName) & "','" & SqlStr(MyIP) & "',GETDATE())", "csv", False)
            If areoinfo.Status And areoinfo.RowNumber > 0 Then
                bChk = True
            End If
            ' When the insert is rejected, the code's existing OPEN rows are updated instead, so
            ' the latest start is still recorded.
            If Not bChk Then
                WriteLog(Err(), sModuleName & IIf(sModuleName <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(sModuleName <> "", ")", ""), "")
                bChk = False
                areoinfo = New RESULTAREO
                areoinfo = MainModule.GetResultFromElreto("set", "update olay set zaman='" & SqlStr(buzaman) & "', version='" & SqlStr(MyVer) & "', computername='" & SqlStr(MyComputerName) & "', username='" & SqlStr(MyUserName) & "', ip='" & SqlStr(MyIP) & "', iopen=GETDATE() where kod='" & SqlStr(MainModule.Kodum) & "' and olay='OPEN'", "csv", False)
                If areoinfo.Status And areoinfo.RowNumber > 0 Then
                    bChk = True
                End If
            End If
        End If
        If Lisans And Sahip <> "" Then
            ' Quotes and spaces are stripped from the owner before it is compared with tcme
            ' values.
            Sahip = ReplaceStr(ReplaceStr(Sahip, "'", "", 1, -1, vbTextCompare), " ", "", 1, -1, vbTextCompare).Trim
            cmd = New SQLiteCommand
            cmd.Connection = Connection
            cmd.CommandType = CommandType.Text
            ' Every user other than the owner is listed first, because each one's folder under
            ' AppPath is deleted before the tc rows themselves are removed further down.
            cmd.CommandText = "select tcme from tc where tcme <> @tcme"
            cmd.Parameters.AddWithValue("@tcme", Sahip)
            Command = cmd
            '-- cleanup
            If Not rd Is Nothing Then
                If Not rd.IsClosed Then
                    rd.Close()
                End If
            End If
            rd = Command.ExecuteReader
            '-- is there data
            If rd.HasRows Then
                '-- get data
                While rd.Read()
                    ' leave here if ESCAPE pressed user
                    If bCancel Then
                        ' A cancel stops the folder deletion part-way, with the timers restarted.
                        ' No table rows have been deleted yet at that point.
                        StartTimers(iTimers)
                        Return
                    Else
                        If My.Computer.FileSystem.DirectoryExists(AppPath & "\" & rd("tcme")) Then My.Computer.FileSystem.DeleteDirectory(AppPath & "\" & rd("tcme"), Microsoft.VisualBasic.FileIO.DeleteDirectoryOption.DeleteAllContents)
                    End If
                End While
            End If
            rd.Close()
            Command.Dispose()

            ' Rows belonging to any other tcme are deleted from each user table in turn. TC is
            ' cleared last, after its reader has been closed.
            cmd = New SQLiteCommand
            cmd.Connection = Connection
            cmd.CommandType = CommandType.Text
            cmd.CommandText = "DELETE FROM Dosya WHERE tcme <> @tcme"
            cmd.Parameters.AddWithValue("@tcme", Sahip)
            Using cmd
                cmd.ExecuteNonQuery()
            End Using
            cmd = New SQLiteCommand
            cmd.Connection = Connection
            cmd.CommandType = CommandType.Text
            cmd.CommandText = "DELETE FROM Taraf WHERE tcme <> @tcme"
            cmd.Parameters.AddWithValue("@tcme", Sahip)
            Using cmd
                cmd.ExecuteNonQuery()
            End Using
            cmd = New SQLiteCommand
            cmd.Connection = Connection
            cmd.CommandType = CommandType.Text
            cmd.CommandText = "DELETE FROM Istatistik WHERE tcme <> @tcme"
            cmd.Parameters.AddWithValue("@tcme", Sahip)
            Using cmd
                cmd.ExecuteNonQuery()
            End Using
            cmd = New SQLiteCommand
            cmd.Connection = Connection
            cmd.CommandType = CommandType.Text
            cmd.CommandText = "DELETE FROM Komisyon WHERE tcme <> @tcme"
            cmd.Parameters.AddWithValue("@tcme", Sahip)
            Using cmd
                cmd.ExecuteNonQuery()
            End Using
            cmd = New SQLiteCommand
            cmd.Connection = Connection
            cmd.CommandType = CommandType.Text
            cmd.CommandText = "DELETE FROM Ozet WHERE tcme <> @tcme"
            cmd.Parameters.AddWithValue("@tcme", Sahip)
            Using cmd
                cmd.ExecuteNonQuery()
            End Using
            cmd = New SQLiteCommand
            cmd.Connection = Connection
            cmd.CommandType = CommandType.Text
            cmd.CommandText = "DELETE FROM Reddiyat WHERE tcme <> @tcme"
            cmd.Parameters.AddWithValue("@tcme", Sahip)
            Using cmd
                cmd.ExecuteNonQuery()
            End Using
            cmd = New SQLiteCommand
            cmd.Connection = Connection
            cmd.CommandType = CommandType.Text
            cmd.CommandText = "DELETE FROM Savcılar WHERE tcme <> @tcme"
            cmd.Parameters.AddWithValue("@tcme", Sahip)
            Using cmd
                cmd.ExecuteNonQuery()
            End Using
            cmd = New SQLiteCommand
            cmd.Connection = Connection
            cmd.CommandType = CommandType.Text
            cmd.CommandText = "DELETE FROM Talep WHERE tcme <> @tcme"
            cmd.Parameters.AddWithValue("@tcme", Sahip)
            Using cmd
                cmd.ExecuteNonQuery()
            End Using
            cmd = New SQLiteCommand
            cmd.Connection = Connection
            cmd.CommandType = CommandType.Text
            cmd.CommandText = "DELETE FROM TC WHERE tcme <> @tcme"
            cmd.Parameters.AddWithValue("@tcme", Sahip)
            Using cmd
                cmd.ExecuteNonQuery()
            End Using
            ' With only the owner left, txtTC is hidden and txtKim widened to take its place.
            txtKim.Width = txtTC.Right - txtKim.Left
            txtTC.Visible = False
        End If

        ' The server row gets a fresh time and this machine's details.
        If onaycheck Then
            buzaman = ""
            bChk = False
            areoinfo = New RESULTAREO
            areoinfo = MainModule.GetResultFromElreto("get", "select CONVERT(varchar,GETDATE(),104)+' '+CONVERT(varchar,GETDATE(),108) as buzaman", "csv", False)
            If areoinfo.Status And areoinfo.RowNumber > 0 Then
                '-- get data
                m_rdRows = New String() {}
                m_rdRows = Split(areoinfo.Result, vbCrLf)
                If m_rdRows.GetUpperBound(0) > 0 Then
                    bChk = True
                    'result
                    Dim i As Integer
                    For i = 1 To m_rdRows.GetUpperBound(0)
                        If m_rdRows(i).Trim = "" Then Continue For
                        If bCancel Or bCancelLoad Then
                            Return
                        End If
                        '-- get data
                        buzaman = rdElreto(i, "buzaman")
                    Next
                End If
            End If
            If buzaman = "" Then
                buzaman = Now().Day.ToString.PadLeft(2, "0") & "." & Now().Month.ToString.PadLeft(2, "0") & "." & Now().Year.ToString & " " & Now().Hour.ToString.PadLeft(2, "0") & ":" & Now().Minute.ToString.PadLeft(2, "0") & ":" & Now().Second.ToString.PadLeft(2, "0")
            End If
            bChk = False
            areoinfo = New RESULTAREO
            ' When a personal field is empty, the column is assigned to itself, so an empty local
            ' value never blanks what the server already holds.
            areoinfo = MainModule.GetResultFromElreto("set", "update kod set zaman='" & SqlStr(buzaman) & "', isim=" & IIf(Isim <> "", "'" & Replace(Isim, "'", "''") & "'", "isim") & ", sicil=" & IIf(Sicil <> "", "'" & Replace(Sicil, "'", "''") & "'", "sicil") & ", telefon=" & IIf(Telefonum <> "", "'" & Replace(Telefonum, "'", "''") & "'", "telefon") & ", adres=" & IIf(Adresim <> "", "'" & UpperText(ReplaceStr(Adresim, "'", " ", 1, -1, vbTextCompare), True) & "'", "adres") & ", computername='" & SqlStr(MyComputerName) & "', username='" & SqlStr(MyUserName) & "', ip='" & SqlStr(MyIP) & "', kaynak='" & SqlStr(MyKaynak) & "' where kod='" & SqlStr(MainModule.Kodum) & "'", "csv", False)
            If areoinfo.Status And areoinfo.RowNumber > 0 Then
                bChk = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Doubles each single quote so the value can sit inside a SQL string literal. For example, a'b
    ''' becomes a''b.
    ''' </summary>
    Private Shared Function SqlStr(ByVal value As Object) As String
        Return Replace(CStr(value), "'", "''")
    End Function

    ' The licence dates are "dd.MM.yyyy HH:mm:ss" text (the server's CONVERT 104 and 108), read
    ' in the Turkish culture whatever the machine's culture is.
    Private Shared Function TrDate(ByVal value As Object) As Date
        ' Date.Parse throws FormatException on text it cannot read. The caller's On Error Resume
        ' Next then skips the statement that used it.
        Return Date.Parse(CStr(value), Globalization.CultureInfo.GetCultureInfo("tr-TR"))
    End Function

End Class
