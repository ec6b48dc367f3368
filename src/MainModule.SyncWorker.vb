Imports VB = Microsoft.VisualBasic
Imports System.Console
Imports System.Data.SqlClient
Imports OpenQA.Selenium
Imports OpenQA.Selenium.Chrome
Imports OpenQA.Selenium.IE
Imports Spire.Pdf
Imports Spire.Pdf.Widget
Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Timers
Imports System.Management
Imports System.Runtime.InteropServices
Imports System.Net.Sockets
Imports System.Threading.Thread

Partial Module MainModule

    Partial Friend NotInheritable Class SyncWorker

        ''' <summary>
        ''' Raw text returned by the service for the full kod query. It is set only when the
        ''' response reports at least one row; with zero rows it keeps its earlier value. It is then
        ''' split into lines for the compare phase.
        ''' </summary>
        Public IDWeb As String
        ''' <summary>
        ''' Single reader reused by every phase over the ConnectionWeb database. Each phase closes
        ''' it and sets it to Nothing before opening the next one.
        ''' </summary>
        Public rdWeb As SqlDataReader
        ''' <summary>
        ''' Comma-separated, single-quoted list of every code found in both the service result and
        ''' the database, whether or not it was updated. Syncr only appends to it and never resets
        ''' it.
        ''' </summary>
        Public MtoAUpdate As String
        ''' <summary>
        ''' Row count from the last database update. It is reset to 0 before each update, so a call
        ''' that assigns nothing reads as no change.
        ''' </summary>
        Public AffectedRows As Integer
        ''' <summary>
        ''' Quoted list of codes whose database row the update actually changed, meaning
        ''' AffectedRows came back above zero.
        ''' </summary>
        Public MtoAUpdated As String
        ''' <summary>
        ''' Quoted list of codes where the database row is newer than the service row, with
        ''' apostrophes doubled. It is pasted straight into an IN clause in the push-back phase, so
        ''' every entry must stay a valid SQL string literal.
        ''' </summary>
        Public AtoMUpdate As String
        ''' <summary>
        ''' Value returned by the conditional insert: the inserted code when the row was added, or
        ''' the text 'was' when the code already existed.
        ''' </summary>
        Public InsertResult As String
        ''' <summary>
        ''' Quoted list of codes newly inserted into the database from the service.
        ''' </summary>
        Public MtoAInsert As String
        ''' <summary>
        ''' Quoted list of every non-empty code in the service result, with apostrophes doubled. It
        ''' is used as a NOT IN list to find database rows the service lacks.
        ''' </summary>
        Public AtoMInsert As String
        ''' <summary>
        ''' Text placed verbatim between "from kod" and "order by" when AtoMInsert is empty. It must
        ''' be either empty or a complete clause, such as a WHERE filter.
        ''' </summary>
        Public AtoMInsert2 As String
        ''' <summary>
        ''' Shared progress record. It holds the worker thread, the error log, the lists of codes
        ''' changed in each direction, and the FilterOwnCode switch read in the last phase.
        ''' </summary>
        Public State As SyncState

        ''' <summary>
        ''' Two-way sync of the kod table between the service and the database, in three phases.
        ''' First, each service row is compared with the database row of the same code: newer
        ''' service data is pulled in and missing codes are inserted. Second, database rows found
        ''' newer are pushed back to the service. Third, database rows whose code the service lacks
        ''' are inserted there. Errors are read from Err.Number after each call and appended to
        ''' State.ThreadSyncrErrs instead of stopping the run.
        ''' </summary>
        Friend Sub Syncr()
            If bCancel Or bCancelLoad Or SyncComplete Then Exit Sub
            State.ThreadSyncr = CurrentThread
            ' Up to three attempts to fetch the whole service table as csv. The first success
            ' clears the error text and stops retrying.
            For i = 1 To 3
                If bCancel Or bCancelLoad Or SyncComplete Then Exit Sub
                ' Blanked before each attempt, so no earlier response's status or result can be
                ' read if the assignment below does not happen.
                ElretoResponse.Status = False : ElretoResponse.Method = "" : ElretoResponse.Query = "" : ElretoResponse.RowNumber = 0 : ElretoResponse.Token = "" : ElretoResponse.Result = "" : ElretoResponse.ErrDescription = ""
                ElretoResponse = GetResultFromElreto("get", "select * from kod", "csv", False)
                If ElretoResponse.Status Then State.ThreadSyncrErrs = "" : Exit For
                ' This overwrites rather than appends. After the loop the log holds only the last
                ' failed attempt's message, or nothing after a success.
                State.ThreadSyncrErrs = "HATA: GetResultFromElreto Deneme = " & i & " " & ElretoResponse.ErrDescription
            Next
            If ElretoResponse.RowNumber > 0 Then IDWeb = ElretoResponse.Result
            If IDWeb.Trim <> "" Then
                ' Each line of the csv becomes one element. Element 0 is never read by the loops
                ' below, which start at index 1, and a result with a single line gives no rows to
                ' process.
                m_rdRows = Split(IDWeb, vbCrLf)
                If m_rdRows.GetUpperBound(0) > 0 Then
                    For i = 1 To m_rdRows.GetUpperBound(0)
                        If m_rdRows(i).Trim = "" Then Continue For
                        If bCancel Or bCancelLoad Or SyncComplete Then Exit Sub
                        ' Rows with an empty code are skipped, as are blank lines such as one left
                        ' by a trailing line break.
                        If rdElreto(i, "kod").Trim = "" Then Continue For
                        ' The reader from the previous row is closed before a new one is opened on
                        ' the same connection.
                        If Not rdWeb Is Nothing Then If Not rdWeb.IsClosed Then rdWeb.Close()
                        rdWeb = Nothing
                        ' Err is cleared so the check after ExecuteReader reports only a failure
                        ' of this query, not one left over from an earlier step.
                        Err.Clear()
                        Dim cmd As New SqlClient.SqlCommand
                        cmd.Connection = ConnectionWeb
                        cmd.CommandType = CommandType.Text
                        ' Parameterised lookup; at most one database row is read per code.
                        cmd.CommandText = "select top 1 * from kod where kod=@kod"
                        cmd.Parameters.AddWithValue("@kod", rdElreto(i, "kod"))
                        rdWeb = cmd.ExecuteReader
                        ' On a failed lookup the row is logged under the MtoA label and skipped,
                        ' so neither the update nor the insert runs for it.
                        If Not Err.Number = 0 Then
                            State.ThreadSyncrErrs = State.ThreadSyncrErrs & IIf(State.ThreadSyncrErrs <> "", vbCrLf, "") & "MtoA > " & "HATA: " & Err.Description
                            Continue For
                        End If
                        ' A matching row sends the code to the timestamp comparison; no match
                        ' sends it to the insert branch.
                        If rdWeb.HasRows Then
                            While rdWeb.Read
                                If bCancel Or bCancelLoad Or SyncComplete Then Exit Sub
                                ' Added for every matched code, before and regardless of the
                                ' timestamp outcome.
                                MtoAUpdate = MtoAUpdate & IIf(MtoAUpdate.Trim <> "", ",", "") & "'" & rdElreto(i, "kod").Trim & "'"
                                ' A service timestamp that is empty or contains 3000 is never
                                ' compared or used to overwrite the database. Such rows only get
                                ' listed in MtoAUpdate.
                                If rdElreto(i, "zaman").Trim <> "" And InStr(1, rdElreto(i, "zaman"), "3000") <= 0 Then
                                    ' Slashes become dots before CDate, so parsing follows the
                                    ' current culture's handling of dotted dates. The service row
                                    ' wins when its time is later, or when the database value
                                    ' contains 3000, which is then replaced regardless of order.
                                    ' Example: a service time one day after the database time
                                    ' leads to the update.
                                    If CDate(rdElreto(i, "zaman").Replace("/", ".")) > CDate(rdWeb("zaman").ToString.Replace("/", ".")) Or InStr(1, rdWeb("zaman").ToString, "3000") > 0 Then  'Alan yeni kodum
                                        Err.Clear()
                                        AffectedRows = 0
                                        Dim cmd1 As New SqlClient.SqlCommand
                                        cmd1.Connection = ConnectionWeb
                                        cmd1.CommandType = CommandType.Text
                                        ' Every data column of the database row is replaced with
                                        ' the service values; the code itself is only the match
                                        ' key.
                                        cmd1.CommandText = "update kod set 
                                                                      ilkzaman=@ilkzaman, 
                                                                      lisanszaman=@lisanszaman, 
                                                                      tc=@tc, 
                                                                      lisans=@lisans, 
                                                                      zaman=@zaman, 
                                                                      isim=@isim, 
                                                                      sicil=@sicil, 
                                                                      telefon=@telefon, 
                                                                      adres=@adres, 
                                                                      computername=@computername, 
                                                                      username=@username, 
                                                                      ip=@ip, 
                                                                      connectedtc=@connectedtc, 
                                                                      kaynak=@kaynak  
                                                                      where kod=@kod"
                                        ' Date columns get slashes turned into dots, the same
                                        ' change used for comparison. This way the stored text
                                        ' matches the dotted form that convert style 104
                                        ' (dd.mm.yyyy) reads in the later queries.
                                        cmd1.Parameters.AddWithValue("@ilkzaman", rdElreto(i, "ilkzaman").Replace("/", "."))
                                        cmd1.Parameters.AddWithValue("@lisanszaman", rdElreto(i, "lisanszaman").Replace("/", "."))
                                        cmd1.Parameters.AddWithValue("@tc", rdElreto(i, "tc"))
                                        cmd1.Parameters.AddWithValue("@lisans", rdElreto(i, "lisans"))
                                        cmd1.Parameters.AddWithValue("@zaman", rdElreto(i, "zaman").Replace("/", "."))
                                        cmd1.Parameters.AddWithValue("@isim", rdElreto(i, "isim"))
                                        cmd1.Parameters.AddWithValue("@sicil", rdElreto(i, "sicil"))
                                        cmd1.Parameters.AddWithValue("@telefon", rdElreto(i, "telefon"))
                                        ' Apostrophes are removed from the address and computer
                                        ' name rather than escaped, so those two values are stored
                                        ' without them.
                                        cmd1.Parameters.AddWithValue("@adres", rdElreto(i, "adres").Replace("'", ""))
                                        cmd1.Parameters.AddWithValue("@computername", rdElreto(i, "computername").Replace("'", ""))
                                        cmd1.Parameters.AddWithValue("@username", rdElreto(i, "username"))
                                        cmd1.Parameters.AddWithValue("@ip", rdElreto(i, "ip"))
                                        cmd1.Parameters.AddWithValue("@connectedtc", rdElreto(i, "connectedtc"))
                                        cmd1.Parameters.AddWithValue("@kaynak", rdElreto(i, "kaynak"))
                                        cmd1.Parameters.AddWithValue("@kod", rdElreto(i, "kod"))
                                        AffectedRows = cmd1.ExecuteNonQuery
                                        ' An update error is logged with its code. Only an update
                                        ' that raised no error and changed at least one row marks
                                        ' the code as updated.
                                        If Not Err.Number = 0 Then
                                            State.ThreadSyncrErrs = State.ThreadSyncrErrs & IIf(State.ThreadSyncrErrs <> "", vbCrLf, "") & "MtoAUpdate > " & "kod: " & rdElreto(i, "kod") & ", HATA: " & Err.Description
                                        ElseIf AffectedRows > 0 Then  'Update edildi
                                            ' State lists use comma-space separators with bare
                                            ' codes, while the field lists use commas and quoted
                                            ' codes for use in SQL.
                                            State.ThreadSyncrIsNews = State.ThreadSyncrIsNews & IIf(State.ThreadSyncrIsNews.Trim <> "", ", ", "") & rdElreto(i, "kod").Trim
                                            MtoAUpdated = MtoAUpdated & IIf(MtoAUpdated.Trim <> "", ",", "") & "'" & rdElreto(i, "kod").Trim & "'"
                                        End If
                                    ElseIf rdWeb("zaman").ToString.Trim <> "" And InStr(1, rdWeb("zaman").ToString, "3000") <= 0 AndAlso (CDate(rdElreto(i, "zaman").Replace("/", ".")) < CDate(rdWeb("zaman").ToString.Replace("/", ".")) Or InStr(1, rdElreto(i, "zaman"), "3000") > 0) Then  'Alan zamanı geçmiş kodum
                                        ' Apostrophes are doubled because this list is
                                        ' concatenated into SQL text later, not passed as a
                                        ' parameter.
                                        AtoMUpdate = AtoMUpdate & IIf(AtoMUpdate.Trim <> "", ",", "") & "'" & rdElreto(i, "kod").Trim.Replace("'", "''") & "'"
                                    End If
                                End If
                            End While
                        Else  'yeni tablo kodlarım dışındaki ise ekle

                            ' Code missing from the database: insert it with all the service
                            ' values.
                            Err.Clear()
                            InsertResult = 0
                            Dim cmd2 As New SqlClient.SqlCommand
                            cmd2.Connection = ConnectionWeb
                            cmd2.CommandType = CommandType.Text
                            ' The existence test and the insert run in one batch. OUTPUT returns
                            ' the new code when a row is inserted, while the ELSE branch returns
                            ' the text 'was'. This tells a fresh insert apart from a row that
                            ' appeared after the first lookup.
                            cmd2.CommandText = "IF NOT EXISTS (select top 1 kod from kod where kod=@kod) BEGIN insert into kod (kod,ilkzaman,lisanszaman,tc,lisans,zaman,isim,sicil,telefon,adres,computername,username,ip,connectedtc,kaynak) output inserted.kod values (
                                                          @kod, 
                                                          @ilkzaman, 
                                                          @lisanszaman, 
                                                          @tc, 
                                                          @lisans, 
                                                          @zaman, 
                                                          @isim, 
                                                          @sicil, 
                                                          @telefon, 
                                                          @adres, 
                                                          @computername, 
                                                          @username, 
                                                          @ip, 
                                                          @connectedtc, 
                                                          @kaynak) END ELSE BEGIN select 'was' END"
                            cmd2.Parameters.AddWithValue("@kod", rdElreto(i, "kod"))
                            cmd2.Parameters.AddWithValue("@ilkzaman", rdElreto(i, "ilkzaman").Replace("/", "."))
                            cmd2.Parameters.AddWithValue("@lisanszaman", rdElreto(i, "lisanszaman").Replace("/", "."))
                            cmd2.Parameters.AddWithValue("@tc", rdElreto(i, "tc"))
                            cmd2.Parameters.AddWithValue("@lisans", rdElreto(i, "lisans"))
                            cmd2.Parameters.AddWithValue("@zaman", rdElreto(i, "zaman").Replace("/", "."))
                            cmd2.Parameters.AddWithValue("@isim", rdElreto(i, "isim"))
                            cmd2.Parameters.AddWithValue("@sicil", rdElreto(i, "sicil"))
                            cmd2.Parameters.AddWithValue("@telefon", rdElreto(i, "telefon"))
                            cmd2.Parameters.AddWithValue("@adres", rdElreto(i, "adres").Replace("'", ""))
                            cmd2.Parameters.AddWithValue("@computername", rdElreto(i, "computername").Replace("'", ""))
                            cmd2.Parameters.AddWithValue("@username", rdElreto(i, "username"))
                            cmd2.Parameters.AddWithValue("@ip", rdElreto(i, "ip"))
                            cmd2.Parameters.AddWithValue("@connectedtc", rdElreto(i, "connectedtc"))
                            cmd2.Parameters.AddWithValue("@kaynak", rdElreto(i, "kaynak"))
                            ' ExecuteScalar takes the first column of the first row from whichever
                            ' branch ran.
                            InsertResult = cmd2.ExecuteScalar
                            If Not Err.Number = 0 Then
                                State.ThreadSyncrErrs = State.ThreadSyncrErrs & IIf(State.ThreadSyncrErrs <> "", vbCrLf, "") & "MtoAInsert > " & "kod: " & rdElreto(i, "kod") & ", HATA: " & Err.Description
                            Else
                                ' A case-insensitive match of the returned value with the code
                                ' confirms an insert; a code AB12 returned as ab12 still counts. A
                                ' 'was' reply or an error leaves both lists unchanged.
                                If StrComp(InsertResult.Trim, rdElreto(i, "kod").Trim, CompareMethod.Text) = 0 Then
                                    State.ThreadSyncrIsNews2 = State.ThreadSyncrIsNews2 & IIf(State.ThreadSyncrIsNews2.Trim <> "", ", ", "") & rdElreto(i, "kod").Trim
                                    MtoAInsert = MtoAInsert & IIf(MtoAInsert.Trim <> "", ",", "") & "'" & rdElreto(i, "kod").Trim & "'"
                                End If
                            End If

                        End If
                    Next
                End If
            End If
            ' Closes the last reader of the compare loop before the push-back phase opens its own.
            If Not rdWeb Is Nothing Then If Not rdWeb.IsClosed Then rdWeb.Close()
            rdWeb = Nothing

            ' Push-back phase: runs only when some database row was found newer.
            If AtoMUpdate.Trim <> "" Then
                Err.Clear()

                Dim cmd As New SqlClient.SqlCommand
                cmd.Connection = ConnectionWeb
                cmd.CommandType = CommandType.Text
                ' The quoted list from the compare phase is pasted in as an IN list. Ordering by
                ' code, then by zaman parsed as style 104 (dd.mm.yyyy), sends duplicate rows of
                ' one code oldest first, so the newest is sent last.
                cmd.CommandText = "select * from kod where kod in (" & AtoMUpdate & ") order by kod, convert(datetime,zaman,104)"
                rdWeb = cmd.ExecuteReader
                ' A failed select skips the whole phase and is logged once under AtoM.
                If Err.Number = 0 Then

                    If rdWeb.HasRows Then

                        While rdWeb.Read
                            If bCancel Or bCancelLoad Or SyncComplete Then Exit Sub

                            ' Each row gets up to three attempts. Success records the code and
                            ' stops; each failed attempt appends its own error line, so one code
                            ' can log three errors.
                            For i = 1 To 3

                                ElretoResponse.Status = False : ElretoResponse.Method = "" : ElretoResponse.Query = "" : ElretoResponse.RowNumber = 0 : ElretoResponse.Token = "" : ElretoResponse.Result = "" : ElretoResponse.ErrDescription = ""

                                Err.Clear()
                                ' The service takes a single SQL string, so every value is written
                                ' as a literal with apostrophes doubled. Address and computer name
                                ' have their apostrophes removed instead. Dates get the same
                                ' slash-to-dot change as in the database update.
                                ElretoResponse = GetResultFromElreto("set", "update kod set ilkzaman='" & rdWeb("ilkzaman").ToString.Replace("/", ".").Replace("'", "''") & "', lisanszaman='" & rdWeb("lisanszaman").ToString.Replace("/", ".").Replace("'", "''") & "', tc='" & rdWeb("tc").ToString.Replace("'", "''") & "', lisans='" & rdWeb("lisans").ToString.Replace("'", "''") & "', zaman='" & rdWeb("zaman").ToString.Replace("/", ".").Replace("'", "''") & "', isim='" & rdWeb("isim").ToString.Replace("'", "''") & "', sicil='" & rdWeb("sicil").ToString.Replace("'", "''") & "', telefon='" & rdWeb("telefon").ToString.Replace("'", "''") & "', adres='" & rdWeb("adres").ToString.Replace("'", "") & "', computername='" & rdWeb("computername").ToString.Replace("'", "") & "', username='" & rdWeb("username").ToString.Replace("'", "''") & "', ip='" & rdWeb("ip").ToString.Replace("'", "''") & "', connectedtc='" & rdWeb("connectedtc").ToString.Replace("'", "''") & "', kaynak='" & rdWeb("kaynak").ToString.Replace("'", "''") & "' where kod='" & rdWeb("kod").ToString.Replace("'", "''") & "'", "csv", False)
                                If ElretoResponse.Status Then
                                    State.ThreadSyncr3 = State.ThreadSyncr3 & IIf(State.ThreadSyncr3.Trim <> "", ", ", "") & rdWeb("kod").ToString
                                    Exit For
                                Else
                                    State.ThreadSyncrErrs = State.ThreadSyncrErrs & IIf(State.ThreadSyncrErrs <> "", vbCrLf, "") & "AtoMUpdate > " & "kod: " & rdWeb("kod").ToString & ", HATA: " & ElretoResponse.ErrDescription
                                End If

                            Next

                        End While

                    End If

                Else
                    State.ThreadSyncrErrs = State.ThreadSyncrErrs & IIf(State.ThreadSyncrErrs <> "", vbCrLf, "") & "AtoM > " & "HATA: " & Err.Description
                End If

            End If

            ' Closes the push-back reader before the final phase reuses rdWeb.
            If Not rdWeb Is Nothing Then If Not rdWeb.IsClosed Then rdWeb.Close()
            rdWeb = Nothing

            ' Element 0 alone passes this test. With no data rows the loop adds nothing, and the
            ' AtoMInsert2 query below is used.
            If m_rdRows.Length > 0 Then

                For i = 1 To m_rdRows.GetUpperBound(0)
                    If bCancel Or bCancelLoad Or SyncComplete Then Exit Sub
                    If rdElreto(i, "kod").Trim = "" Then Continue For
                    ' Every service code goes into the exclusion list, whether or not it was
                    ' touched earlier. The query below therefore returns only codes the service
                    ' does not have at all.
                    AtoMInsert = AtoMInsert & IIf(AtoMInsert.Trim <> "", ",", "") & "'" & rdElreto(i, "kod").Trim.Replace("'", "''") & "'"
                Next

                If AtoMInsert.Trim <> "" Then

                    Dim cmd1 As New SqlClient.SqlCommand
                    cmd1.Connection = ConnectionWeb
                    cmd1.CommandType = CommandType.Text
                    ' With FilterOwnCode set, the result is narrowed to rows whose code equals
                    ' Kodum, so only that code can be sent.
                    cmd1.CommandText = "select * from kod where kod not in (" & AtoMInsert & ")" & IIf(State.FilterOwnCode, " and kod='" & Replace(Kodum, "'", "''") & "'", "") & " order by kod, convert(datetime,zaman,104)"
                    rdWeb = cmd1.ExecuteReader
                Else

                    Dim cmd1 As New SqlClient.SqlCommand
                    cmd1.Connection = ConnectionWeb
                    cmd1.CommandType = CommandType.Text
                    ' With no service codes there is no NOT IN filter. Every database row is
                    ' selected, narrowed only by whatever AtoMInsert2 holds.
                    cmd1.CommandText = "select * from kod " & AtoMInsert2 & " order by kod, convert(datetime,zaman,104)"
                    rdWeb = cmd1.ExecuteReader
                End If
                ' If the select failed, a single line is logged under AtoM and nothing is sent.
                If Err.Number = 0 Then

                    ' An empty result ends Syncr here.
                    If rdWeb.HasRows = False Then Exit Sub
                    While rdWeb.Read
                        If bCancel Or bCancelLoad Or SyncComplete Then Exit Sub
                        ' Rows with an empty code are not sent.
                        If Not rdWeb("kod").ToString = "" Then
                            For i = 1 To 3

                                ElretoResponse.Status = False : ElretoResponse.Method = "" : ElretoResponse.Query = "" : ElretoResponse.RowNumber = 0 : ElretoResponse.Token = "" : ElretoResponse.Result = "" : ElretoResponse.ErrDescription = ""
                                ' The batch inserts only when the code is absent on the service,
                                ' returning the code through OUTPUT or 'was' otherwise. It is sent
                                ' with the get method, and its Result is read below.
                                ElretoResponse = GetResultFromElreto("get", "IF NOT EXISTS (select top 1 kod from kod where kod='" & rdWeb("kod").ToString.Replace("'", "''") & "') BEGIN insert into kod (kod,ilkzaman,lisanszaman,tc,lisans,zaman,isim,sicil,telefon,adres,computername,username,ip,connectedtc,kaynak) output inserted.kod values ('" & rdWeb("kod").ToString.Replace("'", "''") & "', '" & rdWeb("ilkzaman").ToString.Replace("/", ".").Replace("'", "''") & "', '" & rdWeb("lisanszaman").ToString.Replace("/", ".").Replace("'", "''") & "', '" & rdWeb("tc").ToString.Replace("'", "''") & "', '" & rdWeb("lisans").ToString.Replace("'", "''") & "', '" & rdWeb("zaman").ToString.Replace("/", ".").Replace("'", "''") & "', '" & rdWeb("isim").ToString.Replace("'", "''") & "', '" & rdWeb("sicil").ToString.Replace("'", "''") & "', '" & rdWeb("telefon").ToString.Replace("'", "''") & "', '" & rdWeb("adres").ToString.Replace("'", "") & "', '" & rdWeb("computername").ToString.Replace("'", "") & "', '" & rdWeb("username").ToString.Replace("'", "") & "', '" & rdWeb("ip").ToString.Replace("'", "''") & "', '" & rdWeb("connectedtc").ToString.Replace("'", "''") & "', '" & rdWeb("kaynak").ToString.Replace("'", "''") & "') END ELSE BEGIN select 'was' END", "csv", False)
                                If ElretoResponse.Status Then
                                    ' Any successful call ends the retries. The code is recorded
                                    ' only when the returned text contains it, meaning the insert
                                    ' ran. A 'was' reply counts as done without being recorded.
                                    If InStr(1, ElretoResponse.Result.Trim, rdWeb("kod").ToString.Trim, CompareMethod.Text) > 0 Then
                                        State.ThreadSyncr4 = State.ThreadSyncr4 & IIf(State.ThreadSyncr4.Trim <> "", ", ", "") & rdWeb("kod").ToString
                                    End If
                                    Exit For
                                Else
                                    State.ThreadSyncrErrs = State.ThreadSyncrErrs & IIf(State.ThreadSyncrErrs <> "", vbCrLf, "") & "AtoMInsert > " & "kod: " & rdWeb("kod").ToString & ", HATA: " & ElretoResponse.ErrDescription
                                End If
                            Next
                        End If
                    End While

                Else
                    State.ThreadSyncrErrs = State.ThreadSyncrErrs & IIf(State.ThreadSyncrErrs <> "", vbCrLf, "") & "AtoM > " & "HATA: " & Err.Description
                End If

            End If

        End Sub

    End Class

End Module
