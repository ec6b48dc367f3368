' Shared helpers for the main module: file-lock and connectivity checks, an error logger, random
' numbers, cue text for input boxes, string replacement, checksum validation and generation for
' 11-digit identity numbers, file-URL building, registry probes for installed office and court
' software, and date formatting. FileInUse and IsInternet send errors to WriteLog, and WriteLog
' cleans its text with ReplaceStr. The registry probes store what they find in module-level fields
' (WordVer, WordExe, LibreExe, UYAPVer), so callers read those fields only after the matching
' probe returns True. IsInternet watches the module-wide flags bCancel and bCancelLoad, and
' AppPath must be set before anything is logged.
Imports System.Net.NetworkInformation
Imports System.Web
Imports System.IO
Imports System.Text
Imports OpenQA.Selenium.Chrome
Imports OpenQA.Selenium.Support.UI
Imports OpenQA.Selenium
Imports System.ComponentModel
Imports System.IO.Compression
Imports System.Net
Imports System.Threading
Imports OpenQA.Selenium.Edge

Partial Module MainModule

    ''' <summary>
    ''' Returns False for a missing file. For an existing file, it returns True only when the file
    ''' cannot be opened for exclusive read/write access.
    ''' </summary>
    Public Function FileInUse(sFile As String) As Boolean
        Dim rVal As Boolean = False
        If My.Computer.FileSystem.FileExists(sFile) = True Then
            Try
                ' FileShare.None makes the open fail while any other handle to the file is open,
                ' so a successful open followed by an immediate close means nobody else holds the
                ' file.
                Using f As New FileStream(sFile, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
                    f.Close()
                End Using
            Catch ex As Exception
                Dim wPre As Object

                wPre = ""
                WriteLog(Err, wPre & IIf(wPre <> "", "(", "") & System.Reflection.MethodInfo.GetCurrentMethod.Name & IIf(wPre <> "", ")", ""))

                rVal = True
            End Try
        End If
        Return rVal
    End Function

    ''' <summary>
    ''' A blank argument falls back to the default host name. The result is True only when a network
    ''' interface is up and the host name resolves, and it is False on cancellation.
    ''' </summary>
    Public Function IsInternet(Optional iUrl As String = "uzlastirmaci.uyap.gov.tr") As Boolean
        If iUrl.Trim = "" Then iUrl = "uzlastirmaci.uyap.gov.tr"

        Dim wMetod As Object = System.Reflection.MethodInfo.GetCurrentMethod.Name
        Dim oThd As Threading.Thread = Nothing, rVal As Boolean = False
        Dim myNetworks() As NetworkInterface
        Dim bUp As Boolean = False

        myNetworks = NetworkInterface.GetAllNetworkInterfaces

        If myNetworks IsNot Nothing AndAlso myNetworks.Length > 0 Then
            For Each p As NetworkInterface In myNetworks
                If p.OperationalStatus = OperationalStatus.Up Then
                    bUp = True
                    Exit For
                End If
            Next
        End If

        ' With no interface in the Up state, the DNS lookup is skipped and the function returns at
        ' once.
        If Not bUp Then Return False

        ' Clearing bCancelLoad lets another part of the program cancel this wait by setting the
        ' flag again.
        bCancelLoad = False

        Dim tsk As Task = Task.Run(
                    Sub()
                        Try
                            ' The worker thread is captured so the cancel path below can abort a
                            ' lookup that is still blocked.
                            oThd = Threading.Thread.CurrentThread

                            Dim oIP As System.Net.IPAddress
                            Dim lIPArray() As System.Net.IPAddress

                            lIPArray = Dns.GetHostAddresses(iUrl)

                            If lIPArray Is Nothing OrElse lIPArray.Length = 0 Then Return

                            oIP = lIPArray(0)
                            ' An empty result, an exception or IPAddress.None as the first address
                            ' all leave rVal False.
                            If oIP Is Nothing OrElse oIP.ToString = Net.IPAddress.None.ToString Then
                                Return
                            End If
                            rVal = True
                        Catch ex As Exception
                            Return
                        End Try
                    End Sub)

            ' Calling DoEvents while polling keeps the UI responsive. The loop ends when the
            ' lookup task finishes or either cancel flag is set.
            Do
                For k As Integer = 1 To 10
                    Application.DoEvents()
                    If bCancel Or bCancelLoad Or tsk.IsCompleted Then Exit For
                Next
            Loop Until bCancel Or bCancelLoad Or tsk.IsCompleted

            If bCancel Or bCancelLoad Then
                ' On cancel the result is always False, even if the lookup had already succeeded.
                If oThd IsNot Nothing AndAlso oThd.ThreadState = Threading.ThreadState.Running Then oThd.Abort()
                Return False
            End If

        ' Logs only when the VB Err object carries an error.
        If Err.Number <> 0 Then
            WriteLog(Err, wMetod & IIf(wMetod <> "", "(", "") & System.Reflection.MethodInfo.GetCurrentMethod.Name & IIf(wMetod <> "", ")", ""))
        End If

        Return rVal
    End Function

    ''' <summary>
    ''' Appends one semicolon-separated row to Elreto_Log.csv under AppPath, writing the header first
    ''' when the file is missing. AppPath must be set before any call.
    ''' </summary>
    Public Sub WriteLog(wErr As ErrObject, ByVal wMethod As String, Optional wCustomText As String = "")
        ' All Err values are copied into locals before any file work, so the values that are
        ' logged and re-raised are the ones passed in.
        Dim iErrSource As String = wErr.Source.Trim
        Dim iErrNumber As Integer = wErr.Number
        ' Line breaks and semicolons are stripped from the description and custom text so each
        ' entry stays on one CSV row with a fixed column count.
        Dim iErrDescription As String = ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(wErr.Description, vbCrLf, " "), vbCrLf, " "), vbCr, ""), vbLf, ""), ";", "")
        Dim iErrLastDllErr As Integer = wErr.LastDllError
        Dim iErrLine As Integer = wErr.Erl
        Dim iErrHelpFile As String = wErr.HelpFile.ToString.Trim
        Dim iErrHelpContext As Integer = wErr.HelpContext

        wCustomText = ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(wCustomText, vbCrLf, " "), vbCrLf, " "), vbCr, ""), vbLf, ""), ";", "")

        On Error Resume Next

        Dim str As String

        ' The header is written only when the file is created, and its eight columns match the
        ' eight fields in each row.
        If My.Computer.FileSystem.FileExists(AppPath & "\Elreto_Log.csv") = False Then
            Using sw As StreamWriter = New StreamWriter(AppPath & "\Elreto_Log.csv", True, System.Text.Encoding.Default)
                str = "DateTime" & ";" & "Source" & ";" & "Number" & ";" & "Description" & ";" & "LastDLLError" & ";" & "SubOrFunction" & ";" & "Line" & ";" & "CustomDescription"
                sw.WriteLine(str)
            End Using
        End If

        Using sw As StreamWriter = New StreamWriter(AppPath & "\Elreto_Log.csv", True, System.Text.Encoding.Default)
            str = Now.ToString.Trim & ";" &
                iErrSource.Trim & ";" &
                iErrNumber.ToString.Trim & ";" &
                iErrDescription & ";" &
                iErrLastDllErr.ToString.Trim & ";" &
                wMethod & ";" &
                iErrLine.ToString.Trim & ";" &
                wCustomText

            sw.WriteLine(str)
        End Using

        ' After logging, a nonzero error is raised again with the same number, source, description
        ' and help data, so the caller still sees it.
        If iErrNumber <> 0 Then
            Err.Raise(iErrNumber, iErrSource, iErrDescription, iErrHelpFile, iErrHelpContext)
        End If
    End Sub

    ''' <summary>
    ''' Returns an integer from nMin to nMax inclusive and needs nMin &lt;= nMax. The shared
    ''' Generator is created on first use, so later calls continue one random sequence.
    ''' </summary>
    Public Function GetRandom(ByVal nMin As Integer, ByVal nMax As Integer) As Integer
        Dim nRnd As Integer

        If Generator Is Nothing Then
            Generator = New Random
        End If

        nRnd = nMin - 1

        ' Random.Next excludes its upper bound, so passing nMax + 1 makes nMax reachable. For
        ' example, 1 and 6 gives values 1 through 6, and the loop ends after the first draw.
        Do
            nRnd = Generator.Next(nMin, nMax + 1)
        Loop Until nRnd <= nMax

        Return nRnd
    End Function


    ''' <summary>
    ''' Sends EM_SETCUEBANNER to set placeholder text. Controls that are neither a TextBox nor a
    ''' ComboBox are ignored.
    ''' </summary>
    Public Sub SetCueText(control As Control, text As String)
        If TypeOf control Is ComboBox Then
            Dim hCB As IntPtr

            ' ComboBox ANA pencere handle'i
            hCB = control.Handle

            ' Combobox'un metin kutusunu bulalım (Edit)
            hCB = FindWindowEx(hCB, IntPtr.Zero, "Edit", vbNullString)  'metin kutusu

            ' A ComboBox has to receive the cue through its child Edit window. When no such child
            ' exists, nothing is sent.
            If hCB <> IntPtr.Zero Then
                SendMessage(hCB, EM_SETCUEBANNER, 0, text)
            End If
        ElseIf TypeOf control Is TextBox Then
            SendMessage(control.Handle, EM_SETCUEBANNER, 0, text)
        End If
    End Sub
    ''' <summary>
    ''' Wraps the VB Replace function, which by default compares text without regard to case and
    ''' returns the text from rStart onward.
    ''' </summary>
    Public Function ReplaceStr(ByVal rStr As String, ByVal rFind As String, ByVal rRep As String, Optional ByVal rStart As Integer = 1, Optional ByVal rCount As Integer = -1, Optional ByVal rCompareMethod As CompareMethod = CompareMethod.Text) As String
        On Error Resume Next
        Dim rVal As Object
        Dim retVal As String

        rVal = Replace(rStr, rFind, rRep, rStart, rCount, rCompareMethod)

        ' When Replace yields Nothing, or an error occurs under On Error Resume Next, the result
        ' is an empty string rather than Nothing.
        If rVal Is Nothing Or rVal Is String.Empty Then
            retVal = ""
        Else
            retVal = rVal.ToString
        End If

        Return retVal
    End Function

    ''' <summary>
    ''' Returns an empty string for a valid number and a Turkish message for the first rule that
    ''' fails. The rules are checked in order: not blank, 11 characters, at least 10000000000,
    ''' nonzero first digit, and then the checksum.
    ''' </summary>
    Public Function CheckTC(ByVal CtlTC As String) As String
        On Error Resume Next
        Dim retVal As String = ""
        Dim C1 As Object, C2 As Object, C3 As Object, C4 As Object, C5 As Object, C6 As Object, C7 As Object, C8 As Object, C9 As Object, C10 As Object, C11 As Object, vt As Object 'Object tipinde tanımlama

        If CtlTC.Trim = "" Then CheckTC = "T.C. Kimlik numarası boş bırakılamaz." : Exit Function '"Kimlik no giriniz
        If Len(CtlTC) <> 11 Then CheckTC = "T.C. Kimlik numarası 11 haneli olmalıdır." : Exit Function 'Kimlik no hanesi kontrolü
        If Val(CtlTC) < Val("10000000000") Then CheckTC = "T.C. Kimlik numarası 10000000000 değerinden küçük olamaz." : Exit Function 'Kimlik numarası alt limit içinde kalmalı
        If Val(Left(CtlTC, 1)) = 0 Then CheckTC = "T.C. Kimlik numarasının ilk hanesi 0 olamaz." : Exit Function 'Kimlik numarasının ilk hanesi 0 olamaz

        C1 = Val(Mid(CtlTC, 1, 1)) 'TC Kimlik numarasının 1. hanesi
        C2 = Val(Mid(CtlTC, 2, 1)) 'TC Kimlik numarasının 2. hanesi
        C3 = Val(Mid(CtlTC, 3, 1)) 'TC Kimlik numarasının 3. hanesi
        C4 = Val(Mid(CtlTC, 4, 1)) 'TC Kimlik numarasının 4. hanesi
        C5 = Val(Mid(CtlTC, 5, 1)) 'TC Kimlik numarasının 5. hanesi
        C6 = Val(Mid(CtlTC, 6, 1)) 'TC Kimlik numarasının 6. hanesi
        C7 = Val(Mid(CtlTC, 7, 1)) 'TC Kimlik numarasının 7. hanesi
        C8 = Val(Mid(CtlTC, 8, 1)) 'TC Kimlik numarasının 8. hanesi
        C9 = Val(Mid(CtlTC, 9, 1)) 'TC Kimlik numarasının 9. hanesi
        ' The 10th digit is (7×odd-position sum + 9×even-position sum) mod 10. The 11th digit
        ' equals the sum of the first ten digits mod 10, which reduces to 8×odd-position sum mod
        ' 10. For example, 100000000 gives 7 and 8, so 10000000078 passes.
        C10 = ((7 * (C1 + C3 + C5 + C7 + C9)) + (9 * (C2 + C4 + C6 + C8))) Mod 10 '10. haneye ulaşmak için
        C11 = ((8 * (C1 + C3 + C5 + C7 + C9)) Mod 10) '11. haneye ulaşmak içi
        vt = Str(C1).Trim & Str(C2).Trim & Str(C3).Trim & Str(C4).Trim & Str(C5).Trim & Str(C6).Trim & Str(C7).Trim & Str(C8).Trim & Str(C9).Trim & Str(C10).Trim & Str(C11).Trim 'Algoritma

        ' The number is rebuilt from digits only and compared with the input, so a non-digit
        ' character or a wrong check digit makes it fail.
        If vt <> CtlTC Then CheckTC = "T.C. Kimlik numarası gerekli kurallara uymuyor." : Exit Function 'Kurallara uymuyorsa

        Return retVal
    End Function

    ''' <summary>
    ''' Uses the first nine characters, which need a leading digit from 1 to 9, and appends the two
    ''' check digits to make a number that CheckTC accepts. Shorter input returns an empty string.
    ''' </summary>
    Public Function InitTC(ByVal CtlTC As String) As String 'Geçici TC oluştur
        On Error Resume Next
        Dim retVal As String = ""
        Dim C1 As Object, C2 As Object, C3 As Object, C4 As Object, C5 As Object, C6 As Object, C7 As Object, C8 As Object, C9 As Object, C10 As Object, C11 As Object, vt As Object 'Object tipinde tanımlama

        If Val(Left(CtlTC, 1)) > 0 And Len(CtlTC) >= 9 Then
            C1 = Val(Mid(CtlTC, 1, 1)) 'TC Kimlik numarasının 1. hanesi
            C2 = Val(Mid(CtlTC, 2, 1)) 'TC Kimlik numarasının 2. hanesi
            C3 = Val(Mid(CtlTC, 3, 1)) 'TC Kimlik numarasının 3. hanesi
            C4 = Val(Mid(CtlTC, 4, 1)) 'TC Kimlik numarasının 4. hanesi
            C5 = Val(Mid(CtlTC, 5, 1)) 'TC Kimlik numarasının 5. hanesi
            C6 = Val(Mid(CtlTC, 6, 1)) 'TC Kimlik numarasının 6. hanesi
            C7 = Val(Mid(CtlTC, 7, 1)) 'TC Kimlik numarasının 7. hanesi
            C8 = Val(Mid(CtlTC, 8, 1)) 'TC Kimlik numarasının 8. hanesi
            C9 = Val(Mid(CtlTC, 9, 1)) 'TC Kimlik numarasının 9. hanesi
            C10 = ((7 * (C1 + C3 + C5 + C7 + C9)) + (9 * (C2 + C4 + C6 + C8))) Mod 10 '10. haneye ulaşmak için
            ' This sums the first ten digits directly and gives the same digit as the 8×odd-sum
            ' form in CheckTC.
            C11 = (C1 + C2 + C3 + C4 + C5 + C6 + C7 + C8 + C9 + C10) Mod 10 '11. haneye ulaşmak içi

            retVal = Str(C1).Trim & Str(C2).Trim & Str(C3).Trim & Str(C4).Trim & Str(C5).Trim & Str(C6).Trim & Str(C7).Trim & Str(C8).Trim & Str(C9).Trim & Str(C10).Trim & Str(C11).Trim
        End If

        Return retVal
    End Function

    Public Function ConvertToURL(ByVal sFileName As Object) As String
        Dim rVal As String

        If Left(sFileName, 7) = "file://" Then
            rVal = sFileName
        Else
            rVal = "file:///"
            sFileName = Replace(sFileName, "\", "/")
            ' Percent signs are escaped before spaces, so the %20 added next is not escaped a
            ' second time. No other characters are escaped.
            sFileName = Replace(sFileName, "%", "%25")
            sFileName = Replace(sFileName, " ", "%20")

            rVal = rVal & sFileName
        End If
        Return rVal
    End Function

    ''' <summary>
    ''' Returns True when the Word.Application CurVer value exists and stores it in WordVer. WordExe
    ''' is filled only when the App Paths entry names a file that exists, so it can be empty even
    ''' when the function returns True.
    ''' </summary>
    Public Function IsWordInstalled() As Boolean
        On Error Resume Next
        Dim sStr As Object

        ' If the key is missing, the read throws under On Error Resume Next and sStr keeps this
        ' empty value, which leads to False.
        sStr = ""

        sStr = My.Computer.Registry.GetValue("HKEY_CLASSES_ROOT\Word.Application\CurVer\", "", "").ToString.Trim
        If sStr = "" Then
            IsWordInstalled = False : Exit Function
        Else
            WordVer = sStr
        End If
        sStr = ""

        sStr = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\Winword.exe\", "", "").ToString.Trim
        If sStr = "" Then
            WordExe = ""
        ElseIf My.Computer.FileSystem.FileExists(CType(sStr, String)) Then
            WordExe = sStr
        Else
            WordExe = ""
        End If

        IsWordInstalled = True
    End Function

    ''' <summary>
    ''' Returns True and sets LibreExe only when the App Paths entry for swriter.exe names a file
    ''' that exists. Otherwise LibreExe is cleared.
    ''' </summary>
    Public Function IsLibreInstalled() As Boolean
        On Error Resume Next
        Dim sStr As Object

        sStr = ""

        sStr = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\swriter.exe\", "", "").ToString.Trim
        If sStr = "" Then
            LibreExe = "" : Return False
        End If
        If My.Computer.FileSystem.FileExists(CType(sStr, String)) Then
            LibreExe = sStr : Return True
        Else
            LibreExe = "" : Return False
        End If
    End Function

    ''' <summary>
    ''' Returns True when the .udf extension key has a default value, and stores that value in
    ''' UYAPVer.
    ''' </summary>
    Public Function IsUYAPInstalled() As Boolean
        On Error Resume Next
        Dim sStr As Object

        sStr = ""

        sStr = My.Computer.Registry.GetValue("HKEY_CLASSES_ROOT\.udf\", "", "").ToString.Trim

        If sStr = "" Then
            IsUYAPInstalled = False : Exit Function
        Else
            UYAPVer = sStr
        End If

        IsUYAPInstalled = True
    End Function

    ''' <summary>
    ''' Formats a date as dd.MM.yyyy, adding HH:mm:ss on a 24-hour clock when Saatli is True. Empty
    ''' input returns an empty string.
    ''' </summary>
    Public Function Tarihle(Optional Tarih As String = "", Optional Saatli As Boolean = False) As String
        On Error Resume Next
        Dim SonDeger As String

        If Tarih <> "" Then
            If Microsoft.VisualBasic.Left(Tarih, 10).Trim <> "31.12.3000" Then 'Kesinleşmediyse boş olacak
                ' CDate parses with the current culture. If parsing fails, On Error Resume Next
                ' skips this assignment and the function returns Nothing.
                SonDeger = CDate(Tarih).Day.ToString.PadLeft(2, "0") & "." & CDate(Tarih).Month.ToString.PadLeft(2, "0") & "." & CDate(Tarih).Year.ToString.PadRight(4, "0") & IIf(Saatli = True, " " & CDate(Tarih).Hour.ToString.PadLeft(2, "0") & ":" & CDate(Tarih).Minute.ToString.PadLeft(2, "0") & ":" & CDate(Tarih).Second.ToString.PadLeft(2, "0"), "") 'Tarih uygun hale getiriliyor
                Return SonDeger
            Else
                Return ""
            End If
        Else
            Return ""
        End If
    End Function

End Module
