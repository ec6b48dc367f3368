Imports System.Threading

Partial Module MainModule

    ''' <summary>
    ''' Builds a self-checking token of four numbers, each followed by a letter picked from the
    ''' leading digit of that number's square, and CheckToken recomputes the same relations. For a
    ''' start of 100, 100 / 23 gives 4, (100 + 4) / 3 gives 34, and 100 + 4 + 34 + 2010 gives 2148.
    ''' The squares 10000, 16, 1156 and 4613904 lead with 1, 1, 1 and 4, so the token is
    ''' "100B4B34B2148D".
    ''' </summary>
    Friend Function CreateToken() As String
        On Error Resume Next
        Dim tkn As String = ""
        Dim tkn1 As Integer = 0
        Dim tkn2 As Integer = 0
        Dim tkn3 As Integer = 0
        Dim tkn4 As Integer = 0
        Dim tokentype1 As String = ""
        Dim tokentype2 As String = ""
        Dim tokentype3 As String = ""
        Dim tokentype4 As String = ""

        Dim rnd As New Random
        ' Each draw is 0 to 8 because the upper bound of Next is exclusive. The four-digit string
        ' therefore runs up to "8888" and may have leading zeros, which Val drops.
        Do
            tkn = ""
            For i As Integer = 1 To 4
                Dim tmp As Integer = 0
                tmp = rnd.Next(0, 9)
                tkn &= tmp.ToString.Trim
            Next
        Loop Until Val(tkn) > 23

        tkn1 = Val(tkn)
        ' Int drops the fraction, so 100 / 23, about 4.35, becomes 4.
        tkn2 = Int(tkn1 / 23)
        tkn3 = Int((tkn1 + tkn2) / 3)
        tkn4 = tkn1 + tkn2 + tkn3 + 2010

        ' Only the first character of the square picks the letter. Several digits share a letter,
        ' such as 1 and 5 both giving B, so the letter alone does not identify the digit.
        Select Case Left((tkn1 * tkn1).ToString.Trim, 1)
            Case 0 : tokentype1 = "S"
            Case 1 : tokentype1 = "B"
            Case 2 : tokentype1 = "I"
            Case 3 : tokentype1 = "U"
            Case 4 : tokentype1 = "D"
            Case 5 : tokentype1 = "B"
            Case 6 : tokentype1 = "A"
            Case 7 : tokentype1 = "Y"
            Case 8 : tokentype1 = "S"
            Case 9 : tokentype1 = "D"
            Case Else : tokentype1 = "X"
        End Select

        Select Case Left((tkn2 * tkn2).ToString.Trim, 1)
            Case 0 : tokentype2 = "S"
            Case 1 : tokentype2 = "B"
            Case 2 : tokentype2 = "I"
            Case 3 : tokentype2 = "U"
            Case 4 : tokentype2 = "D"
            Case 5 : tokentype2 = "B"
            Case 6 : tokentype2 = "A"
            Case 7 : tokentype2 = "Y"
            Case 8 : tokentype2 = "S"
            Case 9 : tokentype2 = "D"
            Case Else : tokentype2 = "X"
        End Select

        Select Case Left((tkn3 * tkn3).ToString.Trim, 1)
            Case 0 : tokentype3 = "S"
            Case 1 : tokentype3 = "B"
            Case 2 : tokentype3 = "I"
            Case 3 : tokentype3 = "U"
            Case 4 : tokentype3 = "D"
            Case 5 : tokentype3 = "B"
            Case 6 : tokentype3 = "A"
            Case 7 : tokentype3 = "Y"
            Case 8 : tokentype3 = "S"
            Case 9 : tokentype3 = "D"
            Case Else : tokentype3 = "X"
        End Select

        Select Case Left((tkn4 * tkn4).ToString.Trim, 1)
            Case 0 : tokentype4 = "S"
            Case 1 : tokentype4 = "B"
            Case 2 : tokentype4 = "I"
            Case 3 : tokentype4 = "U"
            Case 4 : tokentype4 = "D"
            Case 5 : tokentype4 = "B"
            Case 6 : tokentype4 = "A"
            Case 7 : tokentype4 = "Y"
            Case 8 : tokentype4 = "S"
            Case 9 : tokentype4 = "D"
            Case Else : tokentype4 = "X"
        End Select

        ' Numbers are written without padding, so token length varies. The letters are what
        ' separate the numbers when CheckToken reads the token back.
        tkn = tkn1.ToString.Trim & tokentype1 & tkn2.ToString.Trim & tokentype2 & tkn3.ToString.Trim & tokentype3 & tkn4.ToString.Trim & tokentype4
        Return tkn
    End Function

    ''' <summary>
    ''' Returns True only if the token splits into four number-letter pairs and every number and
    ''' letter matches the relations CreateToken uses. A token equal to the fixed string below is
    ''' accepted without any of these checks.
    ''' </summary>
    Friend Function CheckToken(ByVal tokenn As String) As Boolean
        On Error Resume Next
        If tokenn = "MASTER_TOKEN_PLACEHOLDER" Then Return True
        Dim tkn1 As Integer = 0
        Dim tkn2 As Integer = 0
        Dim tkn3 As Integer = 0
        Dim tkn4 As Integer = 0
        Dim tokentype1 As String = ""
        Dim tokentype2 As String = ""
        Dim tokentype3 As String = ""
        Dim tokentype4 As String = ""
        Dim expected1, expected2, expected3, expected4 As Object

        ' Start marks where the current run of digits begins, 1-based as Mid expects.
        Dim Start As Object = 1

        For a As Integer = 1 To Len(tokenn)
            Select Case Mid(tokenn, a, 1)
                Case 0, 1, 2, 3, 4, 5, 6, 7, 8, 9
                    'NOP!
                Case Else

                    ' A non-digit ends a number. The digits from Start up to it fill the first
                    ' slot still at zero, and the character becomes that slot's letter. Once four
                    ' slots are filled, any later characters are ignored. For "100B4B34B2148D",
                    ' the B at position 4 gives tkn1 = 100 and Start = 5.
                    If tkn1 = 0 Then
                        tkn1 = Mid(tokenn, Start, a - Start)
                        tokentype1 = Mid(tokenn, a, 1)
                        Start = a + 1
                    ElseIf tkn2 = 0 Then
                        tkn2 = Mid(tokenn, Start, a - Start)
                        tokentype2 = Mid(tokenn, a, 1)
                        Start = a + 1
                    ElseIf tkn3 = 0 Then
                        tkn3 = Mid(tokenn, Start, a - Start)
                        tokentype3 = Mid(tokenn, a, 1)
                        Start = a + 1
                    ElseIf tkn4 = 0 Then
                        tkn4 = Mid(tokenn, Start, a - Start)
                        tokentype4 = Mid(tokenn, a, 1)
                        Start = a + 1
                    End If
            End Select
        Next

        ' A token with fewer than four letter-terminated numbers leaves a number at zero or a
        ' letter empty, and it fails here.
        If tkn1 = 0 Or tkn2 = 0 Or tkn3 = 0 Or tkn4 = 0 Or tokentype1 = "" Or tokentype2 = "" Or tokentype3 = "" Or tokentype4 = "" Then
            Return False
        End If

        Select Case Left((tkn1 * tkn1).ToString.Trim, 1)
            Case 0 : expected1 = "S"
            Case 1 : expected1 = "B"
            Case 2 : expected1 = "I"
            Case 3 : expected1 = "U"
            Case 4 : expected1 = "D"
            Case 5 : expected1 = "B"
            Case 6 : expected1 = "A"
            Case 7 : expected1 = "Y"
            Case 8 : expected1 = "S"
            Case 9 : expected1 = "D"
            Case Else : expected1 = "X"
        End Select
        ' Letters and relations are checked alternately from left to right, and the first mismatch
        ' returns False.
        If tokentype1 <> expected1 Then Return False

        ' These relations repeat CreateToken's formulas. Any change there must be mirrored here,
        ' or generated tokens stop passing.
        If tkn2 <> Int(tkn1 / 23) Then Return False

        Select Case Left((tkn2 * tkn2).ToString.Trim, 1)
            Case 0 : expected2 = "S"
            Case 1 : expected2 = "B"
            Case 2 : expected2 = "I"
            Case 3 : expected2 = "U"
            Case 4 : expected2 = "D"
            Case 5 : expected2 = "B"
            Case 6 : expected2 = "A"
            Case 7 : expected2 = "Y"
            Case 8 : expected2 = "S"
            Case 9 : expected2 = "D"
            Case Else : expected2 = "X"
        End Select
        If tokentype2 <> expected2 Then Return False

        If tkn3 <> Int((tkn1 + tkn2) / 3) Then Return False

        Select Case Left((tkn3 * tkn3).ToString.Trim, 1)
            Case 0 : expected3 = "S"
            Case 1 : expected3 = "B"
            Case 2 : expected3 = "I"
            Case 3 : expected3 = "U"
            Case 4 : expected3 = "D"
            Case 5 : expected3 = "B"
            Case 6 : expected3 = "A"
            Case 7 : expected3 = "Y"
            Case 8 : expected3 = "S"
            Case 9 : expected3 = "D"
            Case Else : expected3 = "X"
        End Select
        If tokentype3 <> expected3 Then Return False

        If tkn4 <> tkn1 + tkn2 + tkn3 + 2010 Then Return False

        Select Case Left((tkn4 * tkn4).ToString.Trim, 1)
            Case 0 : expected4 = "S"
            Case 1 : expected4 = "B"
            Case 2 : expected4 = "I"
            Case 3 : expected4 = "U"
            Case 4 : expected4 = "D"
            Case 5 : expected4 = "B"
            Case 6 : expected4 = "A"
            Case 7 : expected4 = "Y"
            Case 8 : expected4 = "S"
            Case 9 : expected4 = "D"
            Case Else : expected4 = "X"
        End Select
        If tokentype4 <> expected4 Then Return False

        Return True
    End Function

    ''' <summary>
    ''' Raises InSync around the call to SyncDBAwaitIn, then lowers it, sets SyncComplete and strips
    ''' the in-progress suffix from the main window title. It returns whatever SyncDBAwaitIn
    ''' returned.
    ''' </summary>
    Friend Function SyncDB(Optional ByVal JustME As Boolean = True) As String
        InSync = True
        Dim Ret As String = SyncDBAwaitIn(JustME)
        InSync = False
        SyncComplete = True
        MainFrm.Text = ReplaceStr(MainFrm.Text, " [Veritabanı senkronizasyonu devam ediyor...]", "", 1, -1, CompareMethod.Text).Trim
        Return Ret
    End Function
    ''' <summary>
    ''' Returns an empty string for either argument, so nothing happens between setting and clearing
    ''' InSync.
    ''' </summary>
    Friend Function SyncDBAwaitIn(Optional ByVal JustME As Boolean = True) As String
        Return ""
    End Function

    ''' <summary>
    ''' Runs GetSQLCommandAareo1 on a worker thread with a fresh token while pumping UI messages,
    ''' then copies the result fields into a new RESULTAREO. It differs from GetResultFromElreto
    ''' only in taking WithRowNumber as a string and in the request and result types it uses.
    ''' </summary>
    Friend Function GetResultFromElreto1(Optional ByVal CommandType As String = "get", Optional ByVal RunCommand As String = "", Optional ByVal ResponseType As String = "csv", Optional ByVal WithRowNumber As String = "false") As RESULTAREO

        ' Starts as a failed, empty result, and that is what the caller gets if no task is ever
        ' assigned.
        Dim Result As New RESULTAREO With {
            .Status = False,
            .Method = "",
            .Query = "",
            .RowNumber = 0,
            .Token = "",
            .Result = "",
            .ErrDescription = ""
        }

        Dim t As Thread = Nothing
        Dim tkn As String = CreateToken()
        Dim Url As String = "http://sync-server.example"
        Dim ErrDescription As String = ""

        Dim webSent As Task(Of JSONRESULTAREO1) = Nothing

        Err.Clear()
        Try
            ' The worker records its own thread so it can be aborted below. webSent is assigned
            ' only after GetSQLCommandAareo1 has returned its task.
            Dim t1 = Task.Run(Sub()
                                  t = Thread.CurrentThread
                                  webSent = GetSQLCommandAareo1(tkn, Url, CommandType, RunCommand, ErrDescription, ResponseType, WithRowNumber)
                              End Sub)
            ' DoEvents keeps the form responsive and lets handlers set bCancel or bCancelLoad.
            ' Those flags and t1 finishing are the only ways out of this loop.
            Do
                Application.DoEvents()
            Loop Until bCancel Or bCancelLoad Or t1.IsCompleted

            ' Abort is tried only when a cancel flag ended the wait and the worker is still
            ' running. If t1 finished first, nothing is stopped.
            If (bCancel Or bCancelLoad) AndAlso t IsNot Nothing AndAlso t.ThreadState = Threading.ThreadState.Running Then
                t.Abort()
            End If

        Catch ex As Exception
            ErrDescription = Err.Description
            Result.ErrDescription = ErrDescription
        End Try

        ' webSent stays Nothing if a cancel came before the worker assigned it. In that case the
        ' defaults are returned, along with any caught error text.
        If webSent IsNot Nothing Then
            ' A task that is still running here, or one that faulted with a blank message, falls
            ' to the last branch and reports the local ErrDescription.
            If webSent.IsCompleted And Not webSent.IsFaulted Then
                Result.Status = webSent.Result.Status
                Result.Method = webSent.Result.Method
                Result.Query = webSent.Result.Query
                Result.RowNumber = webSent.Result.RowNumber
                Result.Token = webSent.Result.Token
                Result.Result = webSent.Result.Result
                Result.ErrDescription = webSent.Result.ErrDescription
            ElseIf webSent.Exception IsNot Nothing AndAlso webSent.Exception.Message.Trim <> "" Then
                Result.ErrDescription = webSent.Exception.Message.Trim
            Else
                Result.ErrDescription = ErrDescription
            End If
        End If
        Return Result
    End Function

    ''' <summary>
    ''' Same flow as GetResultFromElreto1, but it passes WithRowNumber as a Boolean to
    ''' GetSQLCommandAareo and reads a JSONRESULTAREO. Changes to the waiting or cancel logic need
    ''' making in both functions.
    ''' </summary>
    Friend Function GetResultFromElreto(Optional ByVal CommandType As String = "get", Optional ByVal RunCommand As String = "", Optional ByVal ResponseType As String = "csv", Optional ByVal WithRowNumber As Boolean = False) As RESULTAREO

        Dim Result As New RESULTAREO With {
            .Status = False,
            .Method = "",
            .Query = "",
            .RowNumber = 0,
            .Token = "",
            .Result = "",
            .ErrDescription = ""
        }

        Dim t As Thread = Nothing
        Dim tkn As String = CreateToken()
        Dim Url As String = "http://sync-server.example"
        Dim ErrDescription As String = ""

        Dim webSent As Task(Of JSONRESULTAREO) = Nothing

        Err.Clear()
        Try
            Dim t1 = Task.Run(Sub()
                                  t = Thread.CurrentThread
                                  webSent = GetSQLCommandAareo(tkn, Url, CommandType, RunCommand, ErrDescription, ResponseType, WithRowNumber)
                              End Sub)
            Do
                Application.DoEvents()
            Loop Until bCancel Or bCancelLoad Or t1.IsCompleted

            ' As in GetResultFromElreto1, the worker is aborted only when a cancel flag ended the
            ' wait while it was still running.
            If (bCancel Or bCancelLoad) AndAlso t IsNot Nothing AndAlso t.ThreadState = Threading.ThreadState.Running Then
                t.Abort()
            End If

        Catch ex As Exception
            ErrDescription = Err.Description
            Result.ErrDescription = ErrDescription
        End Try

        If webSent IsNot Nothing Then
            If webSent.IsCompleted And Not webSent.IsFaulted Then
                Result.Status = webSent.Result.Status
                Result.Method = webSent.Result.Method
                Result.Query = webSent.Result.Query
                Result.RowNumber = webSent.Result.RowNumber
                Result.Token = webSent.Result.Token
                Result.Result = webSent.Result.Result
                Result.ErrDescription = webSent.Result.ErrDescription
            ElseIf webSent.Exception IsNot Nothing AndAlso webSent.Exception.Message.Trim <> "" Then
                Result.ErrDescription = webSent.Exception.Message.Trim
            Else
                Result.ErrDescription = ErrDescription
            End If
        End If
        Return Result
    End Function

End Module
