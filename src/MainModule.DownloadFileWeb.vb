' Fetches web resources over HTTP and either saves them to disk or returns them as text, and folds
' accented Latin letters to plain ones. DownloadFileWeb and GetResultFromWeb build the same kind
' of request and set the same static ServicePointManager and default cache settings on every call,
' so each call changes these settings for every later request in the process. Failures never reach
' the caller as exceptions. DownloadFileWeb returns False, GetResultFromWeb returns the exception
' message, and DownloadFileFromWeb returns False after removing any file it left behind.
Imports System.Threading
Imports System.Net
Imports OpenQA.Selenium
Imports OpenQA.Selenium.PhantomJS
Imports OpenQA.Selenium.Firefox
Imports OpenQA.Selenium.IE
Imports OpenQA.Selenium.Chrome
Imports System.Security.Permissions
Imports System.Text
Imports Spire.Pdf
Imports Spire.Pdf.Security
Imports System.Net.Mail
Imports System.IO
Imports System.Drawing.Printing
Imports System.Runtime.CompilerServices
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Security.Principal
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography
Imports System.Data.SqlClient
Partial Module MainModule

    ''' <summary>
    ''' Streams the response body into dwFilePath and returns True only if that file still exists
    ''' once copying ends.
    ''' </summary>
    Public Function DownloadFileWeb(postUrl As String, dwFilePath As String) As Boolean
        Dim myRequest As HttpWebRequest = Nothing
        Dim HttpWResp As HttpWebResponse = Nothing
        Dim myRequestPolicy As Cache.HttpRequestCachePolicy = Nothing
        ' Assigning to the function name sets the return value, which stays False on every path
        ' that skips the Exists check at the end.
        DownloadFileWeb = False
        Try
            System.Net.HttpWebRequest.DefaultCachePolicy = New System.Net.Cache.HttpRequestCachePolicy(System.Net.Cache.HttpRequestCacheLevel.Default)
            myRequest = DirectCast(System.Net.WebRequest.Create(postUrl), HttpWebRequest)
            If Not myRequest Is Nothing Then
                myRequestPolicy = New System.Net.Cache.HttpRequestCachePolicy(System.Net.Cache.HttpRequestCacheLevel.NoCacheNoStore)
                myRequest.CachePolicy = myRequestPolicy
                myRequest.Proxy = System.Net.HttpWebRequest.GetSystemWebProxy
                myRequest.Proxy.Credentials = CredentialCache.DefaultCredentials
                ' 100000 ms is 100 seconds, applied to getting the response, each stream read or
                ' write, and the 100-continue wait.
                myRequest.Timeout = 100000
                myRequest.ReadWriteTimeout = 100000
                myRequest.ContinueTimeout = 100000
                myRequest.ImpersonationLevel = TokenImpersonationLevel.Impersonation
                myRequest.MaximumResponseHeadersLength = HttpWebRequest.DefaultMaximumResponseHeadersLength
                ' These ServicePointManager values are static, so they also apply to connections
                ' opened anywhere else in the process.
                Net.ServicePointManager.DefaultConnectionLimit = 500
                Net.ServicePointManager.Expect100Continue = False
                Net.ServicePointManager.DnsRefreshTimeout = -1
                Net.ServicePointManager.EnableDnsRoundRobin = False
                Net.ServicePointManager.SecurityProtocol = 0
                ' GetResponse throws WebException for error status codes such as 404, which lands
                ' in the outer Catch and leaves the result False.
                HttpWResp = DirectCast(myRequest.GetResponse(), System.Net.HttpWebResponse)
                If myRequest.HaveResponse AndAlso HttpWResp IsNot Nothing Then
                    Dim dwnldstrm As IO.Stream = HttpWResp.GetResponseStream()
                    ' File.Delete does nothing when the file is absent; a missing directory throws
                    ' and is caught by the outer handler.
                    IO.File.Delete(dwFilePath)
                    Dim fStrm As New IO.FileStream(dwFilePath, IO.FileMode.Create)
                    Dim iBufferSize As Integer = 256
                    Dim bBuffer(iBufferSize - 1) As Byte
                    Dim iBytesRead As Integer = 0
                    Try
                        ' Read returns 0 only at end of stream, so a 600-byte body is written as
                        ' 256, 256 and 88 bytes.
                        iBytesRead = dwnldstrm.Read(bBuffer, 0, bBuffer.Length)
                        Do While iBytesRead > 0
                            fStrm.Write(bBuffer, 0, iBytesRead)
                            iBytesRead = dwnldstrm.Read(bBuffer, 0, bBuffer.Length)
                        Loop
                    Catch ex As Exception
                        ' A failed read or write deletes the partial file, so the Exists check
                        ' below returns False; closing the stream again below has no further
                        ' effect.
                        fStrm.Close()
                        IO.File.Delete(dwFilePath)
                    End Try
                    fStrm.Close()
                    dwnldstrm.Close()
                    DownloadFileWeb = IO.File.Exists(dwFilePath)
                End If
                myRequestPolicy = Nothing
                If Not HttpWResp Is Nothing Then
                    HttpWResp.Close()
                End If
                HttpWResp = Nothing
                If Not myRequest Is Nothing Then
                    ' Aborting after Close makes sure the request no longer holds its connection.
                    myRequest.Abort()
                End If
                myRequest = Nothing
            End If
        Catch ex As Exception
            myRequestPolicy = Nothing
            If Not HttpWResp Is Nothing Then
                HttpWResp.Close()
            End If
            HttpWResp = Nothing
            If Not myRequest Is Nothing Then
                myRequest.Abort()
            End If
            myRequest = Nothing
        End Try
        Return DownloadFileWeb
    End Function

    ''' <summary>
    ''' Returns the response body as text, decoded with the charset the server declares, or the
    ''' exception message if anything fails. Callers cannot tell error text apart from a body by
    ''' type alone.
    ''' </summary>
    Public Function GetResultFromWeb(postUrl As String) As String
        Dim sResult As String = ""
        Dim myRequest As HttpWebRequest = Nothing
        Dim HttpWResp As HttpWebResponse = Nothing
        Dim myRequestPolicy As Cache.HttpRequestCachePolicy = Nothing
        Try
            System.Net.HttpWebRequest.DefaultCachePolicy = New System.Net.Cache.HttpRequestCachePolicy(System.Net.Cache.HttpRequestCacheLevel.Default)
            myRequest = DirectCast(System.Net.WebRequest.Create(postUrl), HttpWebRequest)
            If Not myRequest Is Nothing Then
                myRequestPolicy = New System.Net.Cache.HttpRequestCachePolicy(System.Net.Cache.HttpRequestCacheLevel.NoCacheNoStore)
                myRequest.CachePolicy = myRequestPolicy
                myRequest.Proxy = System.Net.HttpWebRequest.GetSystemWebProxy
                myRequest.Proxy.Credentials = CredentialCache.DefaultCredentials
                myRequest.Timeout = 100000
                myRequest.ReadWriteTimeout = 100000
                myRequest.ContinueTimeout = 100000
                myRequest.ImpersonationLevel = TokenImpersonationLevel.Impersonation
                myRequest.MaximumResponseHeadersLength = HttpWebRequest.DefaultMaximumResponseHeadersLength
                Net.ServicePointManager.DefaultConnectionLimit = 500
                Net.ServicePointManager.Expect100Continue = False
                Net.ServicePointManager.DnsRefreshTimeout = -1
                Net.ServicePointManager.EnableDnsRoundRobin = False
                Net.ServicePointManager.SecurityProtocol = 0
                HttpWResp = DirectCast(myRequest.GetResponse(), System.Net.HttpWebResponse)
                If myRequest.HaveResponse AndAlso HttpWResp IsNot Nothing Then
                    ' An empty or unknown CharacterSet makes GetEncoding throw, so the function
                    ' then returns that exception's message instead of the page.
                    Dim encoding As System.Text.Encoding = System.Text.Encoding.GetEncoding(HttpWResp.CharacterSet)
                    Dim sr As System.IO.StreamReader
                    sr = New System.IO.StreamReader(HttpWResp.GetResponseStream, encoding)
                    ' Six nested ReplaceStr calls pair Ð with Ğ, ð with ğ, ý with ı, Ý with İ, Þ
                    ' with Ş and þ with ş, with the innermost call applied first.
                    sResult = MainModule.ReplaceStr(MainModule.ReplaceStr(MainModule.ReplaceStr(MainModule.ReplaceStr(MainModule.ReplaceStr(MainModule.ReplaceStr(sr.ReadToEnd, "Ð", "Ğ", 1, -1, CompareMethod.Binary), "ð", "ğ", 1, -1, CompareMethod.Binary), "ý", "ı", 1, -1, CompareMethod.Binary), "Ý", "İ", 1, -1, CompareMethod.Binary), "Þ", "Ş", 1, -1, CompareMethod.Binary), "þ", "ş", 1, -1, CompareMethod.Binary)
                    sr.Close()
                End If
                myRequestPolicy = Nothing
                If Not HttpWResp Is Nothing Then
                    HttpWResp.Close()
                End If
                HttpWResp = Nothing
                If Not myRequest Is Nothing Then
                    myRequest.Abort()
                End If
                myRequest = Nothing
            End If
        Catch ex As Exception
            myRequestPolicy = Nothing
            If Not HttpWResp Is Nothing Then
                HttpWResp.Close()
            End If
            HttpWResp = Nothing
            If Not myRequest Is Nothing Then
                myRequest.Abort()
            End If
            myRequest = Nothing
            ' If the response check above fails without an exception, sResult keeps its initial
            ' empty string instead.
            sResult = ex.Message.Trim
        End Try
        Return sResult
    End Function

    ''' <summary>
    ''' Replaces each character of thaChars with the character at the same index in engChars. The
    ''' two strings have equal length and their spaces line up, so spaces map to themselves. For
    ''' example, "Çöp" becomes "Cop".
    ''' </summary>
    Public Function replaceFchars(aString As String) As String
        Dim thaChars = "àèìòùÀÈÌÒÙ äëïöüÄËÏÖÜ âêîôûÂÊÎÔÛ áéíóúÁÉÍÓÚðÐýÝ ãñõÃÑÕšŠžŽçÇåÅøØ"
        Dim engChars = "aeiouAEIOU aeiouAEIOU aeiouAEIOU aeiouAEIOUdDyY anoANOsSzZcCaAoO"
        Dim replaceChars() As Char = thaChars.ToCharArray
        Dim replaceWith() As Char = engChars.ToCharArray
        ' Each pass runs Replace over the whole string, one pass per position in thaChars, and
        ' ordering does not matter because no output character appears in thaChars.
        For k As Integer = 0 To replaceChars.GetUpperBound(0)
            aString = aString.Replace(replaceChars(k), replaceWith(k))
        Next
        Return aString
    End Function

    ''' <summary>
    ''' Uses My.Computer.Network.DownloadFile with default credentials, no UI, a 10-second
    ''' connection timeout and overwrite enabled, and returns True only if destFile exists
    ''' afterwards.
    ''' </summary>
    Public Function DownloadFileFromWeb(remoteUri As String, destFile As String) As Boolean

        Try
            ' A failure to delete the old file is ignored here, because the overwrite flag passed
            ' below still lets the download replace it.
            If IO.File.Exists(destFile) = True Then IO.File.Delete(destFile)
        Catch ex As Exception
        End Try
        Try
            Err.Clear()
            My.Computer.Network.DownloadFile(New System.Uri(remoteUri), destFile, CredentialCache.DefaultCredentials, False, 1000 * 10, True)
            If IO.File.Exists(destFile) = True Then
                Return True
            Else
                If IO.File.Exists(destFile) = True Then IO.File.Delete(destFile)
                Return False
            End If
        Catch ex As Exception
            ' Any download error, such as a bad URI or a timeout, removes whatever was written to
            ' destFile so a False result never leaves a partial file behind.
            If IO.File.Exists(destFile) = True Then IO.File.Delete(destFile)
            Return False
        End Try

    End Function

End Module
