' Shows the consent dialog, works out which database network the machine is on, and keeps the
' form's shared SQL connection and status label in step with that. Both connection properties scan
' the DNS servers of every up network interface for two address prefixes: a match means the
' UYAP/Adelet network, no match means the central ADSL server. ConnectionWebOpen1 also probes the
' server over TCP and opens or re-checks ConnectionWeb. ConnectionWebOpen only classifies the
' network and sets isAdalet, which ThisDomain then reads. When the type changes and UsersFrm is
' open, they click its Button3 with NoReConnectWeb raised, so a nested ConnectionWebOpen1 call
' returns True at once without probing again.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.IO
Imports System.Math
Imports System.Reflection
Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Net.Sockets
Imports System.Threading

Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

#Region "İşlemler"
    ''' <summary>
    ''' Clears KVKKOnay and the dialog's Tag before showing KVKKFrm modally. Only a Yes result gives
    ''' True; No, Cancel or closing the dialog gives False.
    ''' </summary>
    Private Function CheckKVKK() As Boolean
        On Error Resume Next
        KVKKOnay = False

        KVKKFrm.Tag = ""
        If KVKKFrm.ShowDialog = Windows.Forms.DialogResult.Yes Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Under On Error Resume Next a failing statement is skipped rather than thrown. The checks
    ''' that follow Open and ExecuteScalar are what send failures to ServerOffline.
    ''' </summary>
    Public ReadOnly Property ConnectionWebOpen1() As Boolean
        Get
            On Error Resume Next
            ' Set while UsersFrm.Button3 is clicked below, so a call made during that refresh does
            ' not probe or reconnect again.
            If NoReConnectWeb Then Return True

            If bCancel Then Return False

            If Not IsI Then GoTo ServerOffline

            If bCancel Then Return False

            Dim waitStart As Object
            Dim ConnectionStr As String = ""
            Dim ar As IAsyncResult = Nothing
            Dim result As Boolean = False
            Dim Reconnect As Boolean = False
            Dim bAdalet As Boolean
            Dim ni() As NetworkInterface = NetworkInterface.GetAllNetworkInterfaces()

            If ni.Length < 0 Or ni Is Nothing Then
                GoTo ServerOffline
            End If

            bAdalet = False
            ' Any single DNS address on any up interface that contains either prefix is enough to
            ' choose the Adelet branch.
            For Each netinf As NetworkInterface In ni
                If netinf.OperationalStatus = OperationalStatus.Up Then
                    For Each DnsAddress As IPAddress In netinf.GetIPProperties.DnsAddresses
                        If InStr(1, DnsAddress.ToString, "10.201", vbTextCompare) > 0 Or InStr(1, DnsAddress.ToString, "10.200", vbTextCompare) > 0 Then
                            bAdalet = True
                        End If
                    Next
                End If
            Next
            isAdalet = bAdalet
            If isAdalet Then
                Reconnect = False

                ' A Nothing or closed connection forces a fresh TCP probe and open. A connection
                ' that is already open is only re-checked with a query.
                If ConnectionWeb Is Nothing Then
                    Reconnect = True
                ElseIf ConnectionWeb.State = ConnectionState.Closed Then
                    ConnectionWeb.Dispose()
                    ConnectionWeb = Nothing
                    Reconnect = True
                End If

                If Reconnect Then
                    result = False

                    ' Probes the SQL Server port first, so an unreachable host costs at most about
                    ' 15 seconds instead of the 30 second connect timeout.
                    Using Cli As New TcpClient()
                        ar = Cli.BeginConnect("10.201.111.10", 1433, Nothing, Nothing)

                        waitStart = Now
                        ' Pumps UI messages so the form stays responsive and bCancel can be set
                        ' while waiting. Abs keeps the timeout working if the clock steps back.
                        ' For example, a start at 10:00:00 stops the loop at 10:00:15 if the
                        ' connect has not finished.
                        Do : Application.DoEvents()
                        Loop Until bCancel Or ar.IsCompleted Or Abs(DateDiff(DateInterval.Second, CDate(waitStart), Now)) >= 15

                        If bCancel Then GoTo ServerOffline

                        ' Connected is still False when the wait timed out or the connect failed,
                        ' so both cases lead to ServerOffline.
                        result = Cli.Connected

                        If ar.IsCompleted AndAlso Cli.Connected Then
                            Cli.EndConnect(ar)
                        End If

                        ar = Nothing
                        Cli.Close()
                    End Using

                    If result Then
                        ConnectionWeb = New SqlConnection("Server=10.201.111.10\ELRETO,1433;Database=ElretoCTE;User Id=sa;Password=" + MyPass + ";Pooling=True;Max Pool Size=200;Connect Timeout=30;MultipleActiveResultSets=True")
                        ConnectionWeb.Open()

                        ' If Open failed, the error was skipped and the state is not Open, so the
                        ' code goes offline here.
                        If Not ConnectionWeb.State = ConnectionState.Open Then GoTo ServerOffline
                    Else
                        GoTo ServerOffline
                    End If
                Else
                    ConnectionStr = ""
                    Dim ComWeb As New SqlCommand
                    ComWeb.Connection = ConnectionWeb
                    ComWeb.CommandType = CommandType.Text
                    ' isnull turns a missing server name into an empty string. If ExecuteScalar
                    ' fails, ConnectionStr keeps the empty value set above. Both cases count as
                    ' offline.
                    ComWeb.CommandText = "select isnull((select CONVERT(sysname, SERVERPROPERTY('servername')) as checkme),'') as checkme"
                    ConnectionStr = ComWeb.ExecuteScalar.ToString.Trim

                    If Not ConnectionStr = "" Then
                    Else
                        GoTo ServerOffline
                    End If
                End If
            Else
                Reconnect = False

                If ConnectionWeb Is Nothing Then
                    Reconnect = True
                ElseIf ConnectionWeb.State = ConnectionState.Closed Then
                    ConnectionWeb.Dispose()
                    ConnectionWeb = Nothing
                    Reconnect = True
                End If

                ' Same probe, open and check sequence as the Adelet branch, aimed at the central
                ' server.
                If Reconnect Then
                    result = False

                    Using Cli As New TcpClient()
                        ar = Cli.BeginConnect("203.0.113.10", 1433, Nothing, Nothing)

                        waitStart = Now
                        Do : Application.DoEvents()
                        Loop Until bCancel Or ar.IsCompleted Or Abs(DateDiff(DateInterval.Second, CDate(waitStart), Now)) >= 15

                        If bCancel Then GoTo ServerOffline

                        result = Cli.Connected

                        If ar.IsCompleted AndAlso Cli.Connected Then
                            Cli.EndConnect(ar)
                        End If

                        ar = Nothing
                        Cli.Close()
                    End Using

                    If result Then
                        ConnectionWeb = New SqlConnection("Server=203.0.113.10;Database=DATABASE_NAME;User Id=DATABASE_USER;Password=" + MyPass + "PASSWORD_SUFFIX;Pooling=True;Max Pool Size=200;Connect Timeout=30;MultipleActiveResultSets=True")
                        ConnectionWeb.Open()

                        If Not ConnectionWeb.State = ConnectionState.Open Then GoTo ServerOffline
                    Else
                        GoTo ServerOffline
                    End If
                Else
                    ConnectionStr = ""
                    Dim ComWeb As New SqlCommand
                    ComWeb.Connection = ConnectionWeb
                    ComWeb.CommandType = CommandType.Text
                    ComWeb.CommandText = "select isnull((select CONVERT(sysname, SERVERPROPERTY('servername')) as checkme),'') as checkme"
                    ConnectionStr = ComWeb.ExecuteScalar.ToString.Trim

                    If Not ConnectionStr = "" Then
                    Else
                        GoTo ServerOffline
                    End If
                End If
                ' The UsersFrm refresh runs only when the connection type actually switches, not
                ' on every successful check.
                If Not SqlConnectionType = SQLTYPE.SQLADSL Then
                    For Each frm As Object In Application.OpenForms
                        If frm.name = "UsersFrm" Then
                            NoReConnectWeb = True
                            UsersFrm.Button3.PerformClick()
                            NoReConnectWeb = False
                            Exit For
                        End If
                    Next
                End If
                StatusLabel5.Text = "Çevrimiçi (Merkez)"
                SqlConnectionType = SQLTYPE.SQLADSL
                Return True
            End If
            ' Reached only after the Adelet branch succeeds.
            If Not SqlConnectionType = SQLTYPE.SQLUYAP Then
                For Each frm As Object In Application.OpenForms
                    If frm.name = "UsersFrm" Then
                        NoReConnectWeb = True
                        UsersFrm.Button3.PerformClick()
                        NoReConnectWeb = False
                        Exit For
                    End If
                Next
            End If
            StatusLabel5.Text = "Çevrimiçi (Adelet)"
            SqlConnectionType = SQLTYPE.SQLUYAP
            Return True

' Disposes and clears the shared connection, so the next call takes the reconnect path.
ServerOffline:
            If Not ConnectionWeb Is Nothing Then ConnectionWeb.Dispose()
            ConnectionWeb = Nothing
            StatusLabel5.Text = "Çevrimdışı"
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Opens no connection and sends no query. Once IsI is true and there is no cancel, the result
    ''' depends only on the DNS scan and always ends online. It also sets isAdalet, which ThisDomain
    ''' relies on.
    ''' </summary>
    Public ReadOnly Property ConnectionWebOpen() As Boolean
        Get
            On Error Resume Next
            If bCancel Then Return False

            If Not IsI Then GoTo ServerOffline

            If bCancel Then Return False

            Dim ni() As NetworkInterface = NetworkInterface.GetAllNetworkInterfaces()

            If ni.Length < 0 Or ni Is Nothing Then
                GoTo ServerOffline
            End If

            For Each netinf As NetworkInterface In ni
                If netinf.OperationalStatus = OperationalStatus.Up Then
                    For Each DnsAddress As IPAddress In netinf.GetIPProperties.DnsAddresses
                        If InStr(1, DnsAddress.ToString, "10.201", vbTextCompare) > 0 Or InStr(1, DnsAddress.ToString, "10.200", vbTextCompare) > 0 Then
                            ' Stops at the first matching DNS address.
                            GoTo OK
                        End If
                    Next
                End If
            Next

            If Not SqlConnectionType = SQLTYPE.SQLADSL Then
                For Each frm As Object In Application.OpenForms
                    If frm.name = "UsersFrm" Then
                        NoReConnectWeb = True
                        UsersFrm.Button3.PerformClick()
                        NoReConnectWeb = False
                        Exit For
                    End If
                Next
            End If
            StatusLabel5.Text = "Çevrimiçi (Merkez)"
            SqlConnectionType = SQLTYPE.SQLADSL
            isAdalet = False
            Return True

OK:
            If Not SqlConnectionType = SQLTYPE.SQLUYAP Then
                For Each frm As Object In Application.OpenForms
                    If frm.name = "UsersFrm" Then
                        NoReConnectWeb = True
                        UsersFrm.Button3.PerformClick()
                        NoReConnectWeb = False
                        Exit For
                    End If
                Next
            End If
            StatusLabel5.Text = "Çevrimiçi (Adelet)"
            SqlConnectionType = SQLTYPE.SQLUYAP
            isAdalet = True
            Return True

ServerOffline:
            StatusLabel5.Text = "Çevrimdışı"
            isAdalet = False
            Return False
        End Get
    End Property
    Private ReadOnly Property ThisDomain1() As String
        Get
            ' ErrStr is reset to an empty string before logging, so both IIf calls give "" and the
            ' logged context is just "ThisDomain1".
            Dim ErrStr As Object = MethodInfo.GetCurrentMethod().Name
            Dim ThisCat As String = ""
            Try
                ' Classifies the network through ConnectionWebOpen, then reads the host from
                ' ConnectionWeb.DataSource. If neither server address is in DataSource, ThisCat
                ' stays empty.
                If ConnectionWebOpen Then
                    Dim Connect As String = ConnectionWeb.DataSource.Trim

                    If InStr(1, Connect, "203.0.113.10", vbTextCompare) > 0 Then
                        ThisCat = ""
                    ElseIf InStr(1, Connect, "10.201.111.10", vbTextCompare) > 0 Then
                        ThisCat = "adalet.gov.tr"
                    End If
                End If
            Catch Exc As Exception
                Dim ErrResponse As String = Exc.Message.ToString()
                ThisCat = ""
            End Try
            ' A caught exception fills Err, so this logs only when the Try block failed.
            If Err.Number <> 0 Then
                ErrStr = ""
                WriteLog(Err, ErrStr & IIf(ErrStr <> "", "(", "") & MethodInfo.GetCurrentMethod().Name & IIf(ErrStr <> "", ")", ""), "")
            End If
            Return ThisCat
        End Get
    End Property
    Private ReadOnly Property ThisDomain() As String
        Get
            Dim ErrStr As Object = MethodInfo.GetCurrentMethod().Name
            Dim ThisCat As String = ""
            Try
                ' ConnectionWebOpen must run first because it sets the isAdalet flag read on the
                ' next line. When offline, the result stays empty.
                If ConnectionWebOpen Then
                    If isAdalet = False Then
                        ThisCat = ""
                    Else
                        ThisCat = "adalet.gov.tr"
                    End If
                End If
            Catch Exc As Exception
                Dim ErrResponse As String = Exc.Message.ToString()
                ThisCat = ""
            End Try
            If Err.Number <> 0 Then
                ErrStr = ""
                WriteLog(Err, ErrStr & IIf(ErrStr <> "", "(", "") & MethodInfo.GetCurrentMethod().Name & IIf(ErrStr <> "", ")", ""), "")
            End If
            Return ThisCat
        End Get
    End Property
    ''' <summary>
    ''' Returns the user's working folder under AppPath and creates it, or renames an older folder
    ''' into it, on first use. Avukat holds the path and is returned as a string.
    ''' </summary>
    Public ReadOnly Property MyDocumentsPath() As String
        Get
            On Error Resume Next
            Dim Avukat As Object = ""
            ' Both name and Sicil known: the target is "AppPath\Isim (Sicil)". For example, Isim
            ' "Ali" and Sicil "12" give "AppPath\Ali (12)". An existing folder named only Isim is
            ' moved there first. Otherwise a folder named after txtTC.Text is moved there. If
            ' neither exists, a new folder is created.
            If Not Isim = "" And Not Sicil = "" Then
                Avukat = AppPath & "\" & Isim & " (" & Sicil & ")"
                If Not My.Computer.FileSystem.DirectoryExists(Avukat) Then
                    If Not My.Computer.FileSystem.DirectoryExists(AppPath & "\" & Isim) Then
                        If My.Computer.FileSystem.DirectoryExists(AppPath & "\" & txtTC.Text) Then
                            My.Computer.FileSystem.MoveDirectory(AppPath & "\" & txtTC.Text, CStr(Avukat))
                        Else
                            My.Computer.FileSystem.CreateDirectory(Avukat)
                        End If
                    Else
                        My.Computer.FileSystem.MoveDirectory(AppPath & "\" & Isim, CStr(Avukat))
                    End If
                End If
            ElseIf Not Isim = "" And Sicil = "" Then
                Avukat = AppPath & "\" & Isim
                If Not My.Computer.FileSystem.DirectoryExists(Avukat) Then
                    If My.Computer.FileSystem.DirectoryExists(AppPath & "\" & txtTC.Text) Then
                        My.Computer.FileSystem.MoveDirectory(AppPath & "\" & txtTC.Text, CStr(Avukat))
                    Else
                        My.Computer.FileSystem.CreateDirectory(Avukat)
                    End If
                End If
            ElseIf Isim = "" And Sicil = "" Then
                Avukat = AppPath & "\" & txtTC.Text
                If txtTC.Text = "" OrElse Not My.Computer.FileSystem.DirectoryExists(Avukat) Then
                    If Not txtTC.Text = "" Then
                        My.Computer.FileSystem.CreateDirectory(Avukat)
                    Else
                        Avukat = ""
                    End If
                End If
            End If
            Return Avukat
        End Get
    End Property
    ''' <summary>
    ''' Runs once. It replays the resize and list-location handlers, then disables and drops the
    ''' timer so it cannot tick again.
    ''' </summary>
    Private Sub TimerSize_Tick(ByVal sender As Object, ByVal e As System.EventArgs)
        On Error Resume Next
        MainFrm_Resize(sender, e)
        ProcessList_LocationChanged(sender, e)
        TimerSize.Enabled = False
        TimerSize = Nothing
    End Sub
#End Region
#Region "Forms"

#End Region
    ''' <summary>
    ''' Walks the whole control tree depth-first, clearing Tag and AccessibleDescription on every
    ''' descendant but not on lCtl itself. lCtl is late-bound and must expose a Controls collection.
    ''' </summary>
    Private Sub FreeTag(ByVal lCtl As Object)
        Dim cCtl As Control
        For Each cCtl In lCtl.Controls
            cCtl.Tag = ""
            cCtl.AccessibleDescription = ""
            FreeTag(cCtl)
        Next cCtl
    End Sub
End Class
