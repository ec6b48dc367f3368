Imports System.IO.Compression
Imports OpenQA.Selenium
Imports OpenQA.Selenium.Chrome
Imports System.IO


Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Runs the form's whole startup sequence in a fixed order: it prepares the window and
    ''' controls, opens or creates the local SQLite file, tidies code tables on the remote side
    ''' through GetResultFromElreto, and loads the place list from resources. It then fills the user
    ''' lists from table TC, chooses the current user and asks for a login when a password is stored
    ''' or on first run. With no local user, it checks the consent file and can fetch the user from
    ''' the server, then loads again from the LoadALL label. It ends by filling the prosecutor list,
    ''' loading per-user data and setting FirstOnLoad. Every cancel check, failed open or cancelled
    ''' login leaves early through Exit Sub.
    ''' </summary>
    Private Sub Loading()
        ' Any failing statement is skipped rather than thrown, so later steps test
        ' Connection.State and Err.Number to detect failures; code added here will not stop on
        ' errors either.
        On Error Resume Next
        Windows.Forms.Application.EnableVisualStyles()
        ' Lets other threads set control properties without the cross-thread
        ' InvalidOperationException being raised.
        CheckForIllegalCrossThreadCalls = False
        ChromeDriverRun = 0 : MeHWND(0) = 0
        Dim Prc = ""
        MyPass = Decrypt("S5mjqaZE2CjtkC6QanmeIw==", "ENCRYPTION_KEY_PLACEHOLDER")

        If (My.Computer.FileSystem.FileExists(AppPath & "\Update\autoupdate.bat")) Then My.Computer.FileSystem.DeleteFile(AppPath & "\Update\autoupdate.bat")
        If (My.Computer.FileSystem.FileExists(AppPath & "\afterlicense.bat")) Then My.Computer.FileSystem.DeleteFile(AppPath & "\afterlicense.bat")

        MyVer = My.Application.Info.Version.Major.ToString & "." & My.Application.Info.Version.Minor.ToString & "." & My.Application.Info.Version.Build.ToString & "." & My.Application.Info.Version.Revision.ToString
        ' NoLoad is saved and restored rather than simply reset to False, so an outer True setting
        ' survives setting the year range.
        Dim iNoLoad = NoLoad : NoLoad = True
        ' The range runs from 2018 to the current year, and the value starts at the maximum. For
        ' example, in 2025 the range is 2018 to 2025 and the value is 2025.
        UpDown1.Minimum = 2018 : UpDown1.Maximum = Now.Year : UpDown1.Value = UpDown1.Maximum
        NoLoad = iNoLoad

        Me.Text = "Elreto Uzlaştırmacı Uygulaması... (Sürüm: " & MyVer & ")"
        ' DoEvents keeps the window responsive, and the bCancel test lets a cancel stop loading
        ' between stages; the same pair repeats after later stages.
        Application.DoEvents() : If bCancel Then Exit Sub

        If ConnectionWebOpen Then
            If SqlConnectionType Then
                CheckUpdate()
            End If
        End If

        Application.DoEvents() : If bCancel Then Exit Sub

        AddHandler TimerSize.Tick, AddressOf TimerSize_Tick
        TimerSize.Interval = 1

        ' Fifteen hidden label and text box pairs are created once and added to PanelEvrakDetay,
        ' with their Tag and AccessibleDescription set to empty strings instead of Nothing.
        For I As Integer = 0 To 14
            lblDetay(I) = New Label
            txtDetay(I) = New TextBox
            lblDetay(I).AccessibleDescription = "" : lblDetay(I).Tag = ""
            txtDetay(I).AccessibleDescription = "" : txtDetay(I).Tag = ""
            PanelEvrakDetay.Controls.Add(lblDetay(I))
            PanelEvrakDetay.Controls.Add(txtDetay(I))
            lblDetay(I).Visible = False : txtDetay(I).Visible = False
        Next
        lblIsim.Text = ""
        ' Called directly with Nothing arguments to run the panel's sizing logic once before the
        ' panel is shown.
        Call PanelT_ClientSizeChanged(Nothing, Nothing)

        Dim RsS As New RESULTAREO : HiddenContents()
        ' Every file in the Download folder is removed at each start, so nothing downloaded in an
        ' earlier session stays.
        DownloadPath = AppPath & "\Download" : If My.Computer.FileSystem.DirectoryExists(DownloadPath) Then Kill(DownloadPath & "\*")
        ChDir(AppPath) : My.Computer.FileSystem.CurrentDirectory = AppPath
        ' A missing database marks a first run. The firstrun file later forces the login dialog
        ' and is deleted once the login step has passed.
        If Not (My.Computer.FileSystem.FileExists(AppPath & "\Elreto.db")) Then IO.File.WriteAllText(AppPath & "\firstrun", "")
        If (My.Computer.FileSystem.FileExists(AppPath & "\Elreto.db")) Then IO.File.SetAttributes(AppPath & "\Elreto.db", System.IO.FileAttributes.Normal)
        If (My.Computer.FileSystem.FileExists(AppPath & "\ElretoYedek.db")) Then IO.File.SetAttributes(AppPath & "\ElretoYedek.db", System.IO.FileAttributes.Normal)
        Dim dBl = False

        ' A newly created database sets dBl, which skips CheckDataBase below. The existence check
        ' is repeated afterwards because creation failures are swallowed.
        If Not (My.Computer.FileSystem.FileExists(AppPath & "\Elreto.db")) Then
            CreateSQLiteDatabase() : dBl = True
        End If

        If Not (My.Computer.FileSystem.FileExists(AppPath & "\Elreto.db")) Then
            WriteLog(Err(), Prc & IIf(Prc <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod.Name & IIf(Prc <> "", ")", ""), "") : MsgBox("1. aşamada yerel veri dosyasına erişilemiyor..." & vbCrLf & vbCrLf & Err.Description, MsgBoxStyle.OkOnly, "Elreto Uzlaştırmacı Uygulaması") : Me.Close() : Exit Sub
        Else
            Connection = New SQLite.SQLiteConnection("Data Source=" & AppPath & "\Elreto.db" & ";Version=3;") : Connection.Open()
            If Connection.State <> ConnectionState.Open Then WriteLog(Err(), Prc & IIf(Prc <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod.Name & IIf(Prc <> "", ")", ""), "SQLite") : MsgBox("2. aşamada yerel veri dosyasına erişilemiyor..." & vbCrLf & vbCrLf & Err.Description, MsgBoxStyle.OkOnly, "Elreto Uzlaştırmacı Uygulaması") : Me.Close() : Exit Sub
        End If

        ' IsI is stored for the welcome step, which offers the server lookup only when the host is
        ' reachable.
        IsI = IsInternet("uzlastirmaci.uyap.gov.tr")

        ' Without the web connection, startup needs at least one local kod row; an empty result
        ' closes the form. With it, the remote kod rows with a blank code are deleted, along with
        ' olay rows whose code is blank or not found in kod.
        If Not ConnectionWebOpen Then
            Dim aC = ""

            Using Commandr As New SQLite.SQLiteCommand
                Commandr.Connection = Connection
                Commandr.CommandType = CommandType.Text
                Commandr.CommandText = "select kod from kod LIMIT 1"

                aC = Commandr.ExecuteScalar
            End Using

            If aC = "" Then
                MsgBox("Merkez SQL Veri dosyasına erişilemiyor...", MsgBoxStyle.OkOnly, "Elreto Uzlaştırmacı Uygulaması") : Me.Close() : Exit Sub
            End If
        Else
            Dim dElNull = False : RsS = New RESULTAREO
            RsS = GetResultFromElreto("set", "delete from kod where ltrim(rtrim(isnull(kod,'')))=''", "csv", False)

            If RsS.Status And RsS.RowNumber > 0 Then dElNull = True

            dElNull = False : RsS = New RESULTAREO
            RsS = GetResultFromElreto("set", "delete from olay where ltrim(rtrim(isnull(kod,'')))='' or (ltrim(rtrim(isnull(kod,'')))<>'' and kod Not In (Select ltrim(rtrim(isnull(kod,''))) as kod from kod))", "csv", False)

            If RsS.Status And RsS.RowNumber > 0 Then dElNull = True
        End If

        If dBl = False Then CheckDataBase()

        Application.DoEvents() : If bCancel Then Exit Sub

        ' CheckDataBase leaves no Connection when an update fails after it closed it; that case is
        ' opened again here as well.
        If Connection Is Nothing OrElse Connection.State <> ConnectionState.Open Then
            If Not (Connection Is Nothing) Then Connection.Dispose()

            Connection = Nothing : Connection = New SQLite.SQLiteConnection("Data Source=" & AppPath & "\Elreto.db" & ";Version=3;") : Err.Clear() : Connection.Open()

            If Connection.State <> ConnectionState.Open Then
                Prc = "" : WriteLog(Err(), Prc & IIf(Prc <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod.Name & IIf(Prc <> "", ")", ""), "") : MsgBox("3. aşamada yerel veri dosyasına erişilemiyor..." & vbCrLf & Err.Description, MsgBoxStyle.OkOnly, "Elreto Uzlaştırmacı Uygulaması") : Me.Close() : Exit Sub
            End If
        End If

        ' The resource text holds one semicolon-separated record per line; blank lines are
        ' skipped.
        Dim ililceText As String = ResourceSet.GetObject("ililce")
        Dim stringArray As String() = Split(ililceText, vbCrLf)

        For Each line As String In stringArray
            If line.Trim <> "" Then
                ' U starts at 0 when the array has no elements (upper bound -1) and is otherwise
                ' one past the last index, so each line adds exactly one element.
                Dim U = -1 : U = IlIlceler.GetUpperBound(0)
                If U < 0 Then U = 0 Else U += 1
                ReDim Preserve IlIlceler(U)
                ' A line needs five fields. With fewer, the failing index raises an error that
                ' Resume Next skips, and the later fields of that element stay unset.
                IlIlceler(U).ilceil = Split(line, ";")(0).Trim
                IlIlceler(U).ilkod = Split(line, ";")(1).Trim
                IlIlceler(U).ilcekod = Split(line, ";")(2).Trim
                IlIlceler(U).ilad = Split(line, ";")(3).Trim
                IlIlceler(U).ilcead = Split(line, ";")(4).Trim
            End If
        Next

        LoginForm.UsernameTextBox.Text = "" : LoginForm.UsernameTextBox.Text = "" : LoginForm.PasswordTextBox.Text = "" : Dim NeW_PassO As String = ""

' Target of GoTo after a user fetched from the server has been inserted, so the whole user load
' runs again with the new TC row.
LoadALL:
        ShowAlert = True : txtPass.Text = ""
        Dim recCount = 0

        Using Commandr As New SQLite.SQLiteCommand
            Commandr.Connection = Connection
            Commandr.CommandType = CommandType.Text
            ' The row count decides below whether a single stored user is picked even when its son
            ' flag is not set.
            Commandr.CommandText = "select Count(*) AS recordcount FROM TC"

            recCount = Commandr.ExecuteScalar
        End Using

        ' Turkish letters are mapped to their plain Latin letters only for sorting. For example,
        ' "Çelik" sorts as "Celik", between "Cam" and "Demir", and tcme breaks ties.
        Command = New SQLite.SQLiteCommand With {
            .Connection = Connection,
            .CommandType = CommandType.Text,
            .CommandText = "select * from TC order by replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(isim,'Ç','C'),'ç','c'),'Ğ','G'),'ğ','g'),'ı','i'),'İ','I'),'Ö','O'),'ö','o'),'Ş','S'),'ş','s'),'Ü','U'),'ü','u'), tcme"
        }
        ' rd is a shared form-level reader, and any open one is closed before a new reader is
        ' taken.
        If Not (rd Is Nothing) Then If Not (rd.IsClosed) Then rd.Close()
        rd = Command.ExecuteReader
        If rd.HasRows Then
            iNoLoad = NoLoad : NoLoad = True
            txtKim.Items.Clear() : txtTC.Items.Clear()
            txtKim.Text = "" : txtTC.Text = ""
            LoginForm.UsernameTextBox.Items.Clear() : LoginForm.UsernameTextBoxPass.Items.Clear()
            ' The four lists are filled in the same row order, so one index points at the same
            ' user in each list; the password lookup after loading depends on this.
            Do While rd.Read
                Application.DoEvents() : If bCancel Then rd.Close() : Command.Dispose() : Exit Sub
                txtTC.Items.Add(rd("tcme"))
                txtKim.Items.Add(rd("isim"))
                LoginForm.UsernameTextBox.Items.Add(rd("tcme"))
                LoginForm.UsernameTextBoxPass.Items.Add(rd("parola"))
                ' With one row, that row is used. With several, each row whose son flag is True
                ' overwrites the previous values, so the last such row in sort order wins.
                If recCount = 1 Or rd("son") = True Then
                    Isim = rd("isim") : Sicil = rd("sicil") : Adresim = UpperText(ReplaceStr(rd("adres"), "'", " ", 1, -1, CompareMethod.Text), True) : Telefonum = rd("telefon")

                    txtTC.Text = rd("tcme") : txtKim.Text = Isim

                    If rd("hatırla") = True Then
                        ' Apostrophes are stored as "<#>"; they are turned back into apostrophes
                        ' before Decrypt, matching the reverse replacement made when the password
                        ' is saved.
                        txtPass.Text = Decrypt(ReplaceStr(rd("eparola"), "<#>", "'", 1, -1, CompareMethod.Text), "ENCRYPTION_KEY_PLACEHOLDER")
                        chkHatırla.CheckState = CheckState.Checked
                    Else
                        chkHatırla.CheckState = CheckState.Unchecked
                    End If

                    ' Each byte array is read through a MemoryStream into an image. If a column
                    ' does not hold bytes the statement fails and is skipped, and the previous
                    ' image stays.
                    Dim dt As Byte() = rd("imza") : Dim ms As New IO.MemoryStream(dt) : Imzam.Image = Drawing.Image.FromStream(ms) : Imzam.Refresh()
                    dt = Nothing : ms = Nothing : dt = rd("foto") : ms = New IO.MemoryStream(dt) : ProfilePhoto.Image = Drawing.Image.FromStream(ms) : ProfilePhoto.Refresh()

                    ShowAlert = rd("showalert")
                End If
            Loop

            ' When no row was selected, the first row in the same sort order is taken instead.
            If txtTC.Text = "" Then
                Command1 = New SQLite.SQLiteCommand With {
                    .Connection = Connection,
                    .CommandType = CommandType.Text,
                    .CommandText = "select * from TC order by replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(isim,'Ç','C'),'ç','c'),'Ğ','G'),'ğ','g'),'ı','i'),'İ','I'),'Ö','O'),'ö','o'),'Ş','S'),'ş','s'),'Ü','U'),'ü','u'), tcme LIMIT 1"
                }
                If Not (rd Is Nothing) Then If Not (rd.IsClosed) Then rd.Close()
                rd = Command1.ExecuteReader
                If rd.HasRows Then
                    Do While rd.Read
                        Isim = rd("isim") : Sicil = rd("sicil") : Adresim = UpperText(ReplaceStr(rd("adres"), "'", " ", 1, -1, CompareMethod.Text), True) : Telefonum = rd("telefon")

                        txtTC.Text = rd("tcme") : txtKim.Text = Isim

                        If rd("hatırla") = True Then
                            txtPass.Text = Decrypt(ReplaceStr(rd("eparola"), "<#>", "'", 1, -1, CompareMethod.Text), "ENCRYPTION_KEY_PLACEHOLDER")
                            chkHatırla.CheckState = CheckState.Checked
                        Else
                            chkHatırla.CheckState = CheckState.Unchecked
                        End If

                        Dim dt As Byte() = rd("imza") : Dim ms As New IO.MemoryStream(dt) : Imzam.Image = Drawing.Image.FromStream(ms) : Imzam.Refresh()
                        dt = Nothing : ms = Nothing : dt = rd("foto") : ms = New IO.MemoryStream(dt) : ProfilePhoto.Image = Drawing.Image.FromStream(ms) : ProfilePhoto.Refresh()

                        ShowAlert = rd("showalert")
                    Loop
                End If

                Command1.Dispose()
            End If

            ' AccessibleDescription keeps a copy of the chosen code, and it is set again after
            ' login.
            txtTC.AccessibleDescription = txtTC.Text
            NoLoad = iNoLoad
        End If
        rd.Close()
        Command.Dispose()

        If txtTC.Text <> "" Then
            ' The profile photo is shown on the login form only when it is wider than 10 pixels.
            If ProfilePhoto.Image IsNot Nothing Then If ProfilePhoto.Image.Width > 10 Then LoginForm.LogoPictureBox.Image = ProfilePhoto.Image
            ' The password item is looked up at the selected index of the username list; this
            ' works because both lists were filled in parallel.
            LoginForm.UsernameTextBox.Text = txtTC.Text : NeW_PassO = LoginForm.UsernameTextBoxPass.Items(LoginForm.UsernameTextBox.SelectedIndex).ToString
            NeW_PassO = ""

            Using Commandr As New SQLite.SQLiteCommand
                Commandr.Connection = Connection
                Commandr.CommandType = CommandType.Text
                Commandr.CommandText = "select parola from TC where tcme=@tcme"
                Commandr.Parameters.AddWithValue("@tcme", txtTC.Text)

                ' The stored parola is read again with a parameter so that the value matches the
                ' chosen code, and "<#>" is turned back into an apostrophe.
                NeW_PassO = ReplaceStr(Commandr.ExecuteScalar, "<#>", "'", 1, -1, CompareMethod.Text).Trim
            End Using

            ' The login dialog is shown when a non-empty password other than the encrypted empty
            ' string is stored, or on first run. Otherwise LoginState is built directly from the
            ' current code and the encrypted empty string.
            If (NeW_PassO <> "" And NeW_PassO <> Encrypt("", "ENCRYPTION_KEY_PLACEHOLDER")) Or IO.File.Exists(AppPath & "\firstrun") Then
                LoginState = ""
                LoginForm.Left = Me.Left + 30 : LoginForm.Top = Me.Top + 60 : LoginForm.Height = 250
                LoginForm.ShowDialog(Me)
                ' LoginForm is expected to fill LoginState as code, "<~>", then the encrypted
                ' password; an empty LoginState means the dialog was left and the form closes.
                If LoginState = "" Then Me.Close() : Exit Sub
            Else
                LoginState = txtTC.Text & "<~>" & Encrypt("", "ENCRYPTION_KEY_PLACEHOLDER")
            End If

            If IO.File.Exists(AppPath & "\firstrun") Then IO.File.Delete(AppPath & "\firstrun")

            ' When the password part of LoginState differs from Encrypt(NeW_PassO), it is written
            ' to parola for the code in LoginState, with apostrophes stored as "<#>".
            If Split(LoginState, "<~>")(1) <> Encrypt(NeW_PassO, "ENCRYPTION_KEY_PLACEHOLDER") Then
                Using Commandr As New SQLite.SQLiteCommand
                    Commandr.Connection = Connection
                    Commandr.CommandType = CommandType.Text
                    Commandr.CommandText = "update TC set parola=@parola where tcme=@tcme"
                    Commandr.Parameters.AddWithValue("@parola", ReplaceStr(Split(LoginState, "<~>")(1), "'", "<#>", 1, -1, CompareMethod.Text))
                    Commandr.Parameters.AddWithValue("@tcme", Split(LoginState, "<~>")(0))

                    Commandr.ExecuteNonQuery()
                End Using
            End If

            ' A login under another code reloads that user's profile, photo and flags in place of
            ' the one chosen above.
            If Split(LoginState, "<~>")(0) <> txtTC.Text Then
                Command = New SQLite.SQLiteCommand With {
                    .Connection = Connection,
                    .CommandType = CommandType.Text,
                    .CommandText = "select * from TC where tcme=@tcme LIMIT 1"
                }
                Command.Parameters.AddWithValue("@tcme", Split(LoginState, "<~>")(0))
                If Not (rd Is Nothing) Then If Not (rd.IsClosed) Then rd.Close()
                rd = Command.ExecuteReader
                If rd.HasRows Then
                    Do While rd.Read
                        Isim = rd("isim") : Sicil = rd("sicil") : Adresim = UpperText(ReplaceStr(rd("adres"), "'", " ", 1, -1, CompareMethod.Text), True) : Telefonum = rd("telefon")

                        txtTC.Text = rd("tcme") : txtKim.Text = Isim

                        If rd("hatırla") = True Then
                            txtPass.Text = Decrypt(ReplaceStr(rd("eparola"), "<#>", "'", 1, -1, CompareMethod.Text), "ENCRYPTION_KEY_PLACEHOLDER")
                            chkHatırla.CheckState = CheckState.Checked
                        Else
                            chkHatırla.CheckState = CheckState.Unchecked
                        End If

                        Dim dt As Byte() = rd("imza") : Dim ms As New IO.MemoryStream(dt) : Imzam.Image = Drawing.Image.FromStream(ms) : Imzam.Refresh()
                        dt = Nothing : ms = Nothing : dt = rd("foto") : ms = New IO.MemoryStream(dt) : ProfilePhoto.Image = Drawing.Image.FromStream(ms) : ProfilePhoto.Refresh()

                        ShowAlert = rd("showalert")
                    Loop
                End If
                rd.Close()
                Command.Dispose()
            End If
        Else
            ' Consent counts as given when the first line of the kvkk file is "yes", compared
            ' without regard to case; otherwise CheckKVKK must return True, or the application
            ' ends.
            If IO.File.Exists(AppPath & "\kvkk") Then
                Dim okvz = ""
                okvz = IO.File.ReadLines(AppPath & "\kvkk").ElementAtOrDefault(0).Trim
                If StrComp(okvz, "yes", CompareMethod.Text) = 0 Then KVKKOnay = True
            End If

            If Not (KVKKOnay) Then
                If Not (CheckKVKK()) Then
                    Me.Close() : End
                    Exit Sub
                End If
            End If

            ' This branch runs only when TC held no usable row, and the server lookup is offered
            ' only when the host check succeeded.
            If IsI Then
                If MsgBox("Hoşgeldiniz." & vbCrLf & vbCrLf & "Daha önceden Elreto Uzlaştırmacı Uygulaması'nın kullanıcısı olduysanız, kullanıcı bilginizi e-Devlet aracılığı ile teyit etmek ister misiniz?." & vbCrLf & vbCrLf & "Eğer lisanslı kullanıcımız iseniz ve örneğin bilgisayarınızda sorun yaşadıysanız, bilgisayarınızda yeniden kurulum yapıldıysa veya Elreto Uzlaştırma Uygulamanız silindiği için yeniden indirdiyseniz vb. durumlarda lisansınızın algılanabilmesi için kullanabilirsiniz.", MsgBoxStyle.YesNo + MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması") = vbYes Then
                    Dim chTC = CheckEDevlet(Me, "")

                    If chTC <> "" Then
                        Dim dElNull = False : RsS = New RESULTAREO
                        ' The TC returned by CheckEDevlet has apostrophes doubled before it is
                        ' placed in the query text.
                        RsS = GetResultFromElreto("get", "select top 1 * from kod where tc='" & Replace(chTC, "'", "''") & "'", "csv", False)
                        If RsS.Status And RsS.RowNumber > 0 Then
                            m_rdRows = {} : m_rdRows = Split(RsS.Result, vbCrLf)
                            If m_rdRows.GetUpperBound(0) > 0 Then
                                dElNull = True
                                For I As Integer = 1 To m_rdRows.GetUpperBound(0)
                                    If m_rdRows(I).Trim = "" Then Continue For
                                    Application.DoEvents() : If bCancel Or bCancelLoad Then Exit Sub
                                    ' When several data lines come back, Kodum keeps the code from
                                    ' the last non-blank one.
                                    Kodum = rdElreto(I, "kod")
                                Next
                            End If
                        End If

                        ' The local kod table is emptied so that only the server's first data row
                        ' remains after the insert.
                        If dElNull = True Then
                            Using Commandr As New SQLite.SQLiteCommand
                                Commandr.Connection = Connection
                                Commandr.CommandType = CommandType.Text
                                Commandr.CommandText = "delete from kod"

                                Commandr.ExecuteNonQuery()
                            End Using

                            Err.Clear() : Using Commandr As New SQLite.SQLiteCommand
                                Commandr.Connection = Connection
                                Commandr.CommandType = CommandType.Text
                                Commandr.CommandText = "insert into kod (kod,ilkzaman,lisanszaman,tc,lisans,zaman) values (@kod, @ilkzaman, @lisanszaman, @tc, @lisans, @zaman)"
                                Dim lisansValue As Object = rdElreto(1, "lisans")
                                Dim lisansBool As Boolean
                                ' The lisans text becomes a Boolean when it parses as "True" or
                                ' "False" in any case; otherwise the raw value is stored.
                                If Boolean.TryParse(CStr(lisansValue).Trim, lisansBool) Then lisansValue = lisansBool
                                Commandr.Parameters.AddWithValue("@kod", rdElreto(1, "kod"))
                                Commandr.Parameters.AddWithValue("@ilkzaman", rdElreto(1, "ilkzaman"))
                                Commandr.Parameters.AddWithValue("@lisanszaman", rdElreto(1, "lisanszaman"))
                                Commandr.Parameters.AddWithValue("@tc", rdElreto(1, "tc"))
                                Commandr.Parameters.AddWithValue("@lisans", lisansValue)
                                Commandr.Parameters.AddWithValue("@zaman", rdElreto(1, "zaman"))

                                Commandr.ExecuteNonQuery()
                            End Using

                            ' Err is cleared before each insert, so a logged error belongs to that
                            ' insert only.
                            If Err.Number Then
                                Prc = "" : WriteLog(Err(), Prc & IIf(Prc <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod.Name & IIf(Prc <> "", ")", ""), "")
                            End If

                            Err.Clear() : Using Commandr As New SQLite.SQLiteCommand
                                Commandr.Connection = Connection
                                Commandr.CommandType = CommandType.Text
                                Commandr.CommandText = "insert into TC (tcme,isim,sicil,adres,telefon) values (@tcme, @isim, @sicil, @adres, @telefon)"
                                Commandr.Parameters.AddWithValue("@tcme", rdElreto(1, "tc"))
                                Commandr.Parameters.AddWithValue("@isim", rdElreto(1, "isim"))
                                Commandr.Parameters.AddWithValue("@sicil", rdElreto(1, "sicil"))
                                Commandr.Parameters.AddWithValue("@adres", rdElreto(1, "adres"))
                                Commandr.Parameters.AddWithValue("@telefon", rdElreto(1, "telefon"))

                                Commandr.ExecuteNonQuery()
                            End Using

                            If Err.Number Then
                                Prc = "" : WriteLog(Err(), Prc & IIf(Prc <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod.Name & IIf(Prc <> "", ")", ""), "")
                            End If

                            ' TC now holds the fetched user, so the next pass selects that user
                            ' and goes through the login branch instead of this one.
                            GoTo LoadALL
                        End If

                        ' Reached when the lookup returned no usable row, or when the user gave no
                        ' TC to CheckEDevlet.
                        MsgBox("Sunucuda, daha önceden hazırlanmış bir kullanıcı kaydınız bulunamadı.", MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması")
                    End If
                End If

                ' After the dialogs and the identity check, focus is taken back and the window is
                ' brought to the front.
                Windows.Forms.Application.DoEvents() : Me.Focus()
                SetForegroundWindow(Me.Handle.ToInt32())
                Me.Focus()
            End If
        End If

        TxtAdresim.Text = Adresim : TxtTelefonum.Text = Telefonum
        txtTC.AccessibleDescription = txtTC.Text
        NoLoad = iNoLoad : NeW_PassO = ""

        ' Sahip is set only for these four codes; BtnAdmin below is shown for three of them.
        If txtTC.Text = "11111111110" Or txtTC.Text = "22222222220" Or txtTC.Text = "33333333330" Or txtTC.Text = "44444444440" Then Sahip = txtTC.Text

        InitLisansDurum()

        TabMain.SelectedTab = TabMain.TabPages("Tab0")

        ' Docking to the bottom and back to the top forces the panel to be laid out again before
        ' it is enabled.
        PanelT.Dock = DockStyle.Bottom : PanelT.Refresh() : PanelT.Dock = DockStyle.Top : PanelT.Enabled = True
        Panel1.Enabled = True : Panel2.Enabled = True

        Command = New SQLite.SQLiteCommand With {
            .Connection = Connection,
            .CommandType = CommandType.Text,
            .CommandText = "select * from Savcılar where ifnull(savcı,'')<>'' order by tcme, replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(savcı,'Ç','C'),'ç','c'),'Ğ','G'),'ğ','g'),'ı','i'),'İ','I'),'Ö','O'),'ö','o'),'Ş','S'),'ş','s'),'Ü','U'),'ü','u')"
        }
        If Not (rd Is Nothing) Then If Not (rd.IsClosed) Then rd.Close()
        rd = Command.ExecuteReader
        If rd.HasRows Then
            ' An empty first item lets the prosecutor box be left blank; the list is refilled only
            ' when rows exist.
            txtSavcı.Items.Clear() : txtSavcı.Items.Add("")
            Do While rd.Read
                Application.DoEvents() : If bCancel Then rd.Close() : Command.Dispose() : Exit Sub
                txtSavcı.Items.Add(rd("savcı"))
            Loop
        End If
        rd.Close()
        Command.Dispose()

        TabMain.TabPages("Tab0").AccessibleDescription = ""
        TabMain.TabPages("Tab1").AccessibleDescription = ""
        TabMain.TabPages("Tab2").AccessibleDescription = ""
        TabMain.TabPages("PanelChrome").AccessibleDescription = ""

        If Connection.State = ConnectionState.Open Then
            ' The per-user data loaders run only when CheckTC returns an empty string and the code
            ' has exactly 11 characters.
            Dim ChkTC = CheckTC(txtTC.Text)
            If ChkTC = "" Then
                If txtTC.Text <> "" And Len(txtTC.Text) = 11 Then
                    AddDosyaData(txtTC.Text)
                    AddDurumData(txtTC.Text, 0)
                    AddIstatistikData(txtTC.Text, Now.Year)
                    AddOzetData(txtTC.Text)
                    AddReddiyatData(txtTC.Text)
                    AddKomisyonData(txtTC.Text)
                End If
            End If
        End If

        ' Tab0 and Tab1 keep their page addresses in Tag. The other tabs only have their
        ' AccessibleDescription cleared above.
        TabMain.TabPages("Tab0").Tag = "https://uzlastirmaci.uyap.gov.tr/dosyalarim-page"
        TabMain.TabPages("Tab1").Tag = "https://uzlastirmaci.uyap.gov.tr/dosyareddiyatlari-page"

        TabMain.SelectedTab = TabMain.TabPages("Tab0")

        ' Column 0 takes the client width minus 25 pixels, and column 1 is hidden at width 0. For
        ' example, a 400 pixel client area gives column 0 a width of 375.
        ProcessList.Columns(0).Width = ProcessList.ClientSize.Width - 25
        ProcessList.Columns(1).Width = 0

        BtnAdmin.Visible = txtTC.Text = "11111111110" Or txtTC.Text = "33333333330" Or txtTC.Text = "22222222220"

        ' FirstOnLoad is set only when loading runs to the end without an early exit.
        FirstOnLoad = True
    End Sub

End Class
