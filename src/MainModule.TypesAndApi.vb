Imports System.Threading

Partial Module MainModule

#Region "Types"
    ''' <summary>
    ''' The central server's answer as GetResultFromElreto hands it on. Result is CSV: row 0 the
    ''' ";"-separated field names, rows split by CRLF; RowNumber is the rows read or affected.
    ''' </summary>
    Public Structure RESULTAREO
        Public Status As Boolean
        Public Method As String
        Public Query As String
        Public RowNumber As Integer
        Public Token As String
        Public Result As String
        Public ErrDescription As String
    End Structure

    ''' <summary>
    ''' The JSON reply of the central server, as GetSQLCommandAareo reads it.
    ''' </summary>
    Public Class JSONRESULTAREO
        Public Status As Boolean
        Public Method As String = ""
        Public Query As String = ""
        Public RowNumber As Integer
        Public Token As String = ""
        Public Result As String = ""
        Public ErrDescription As String = ""
    End Class

    Public Class JSONRESULTAREO1
        Inherits JSONRESULTAREO
    End Class

    ''' <summary>
    ''' One line of the ililce resource: province name, province code, district code, and the
    ''' names again as shown.
    ''' </summary>
    Public Structure ILILCE
        Public ilceil As String
        Public ilkod As String
        Public ilcekod As String
        Public ilad As String
        Public ilcead As String
    End Structure

    ''' <summary>
    ''' One &lt;li&gt; of the portal's document tree: its start and end in the page and its text.
    ''' </summary>
    Public Structure LiType
        Public LiStart As Integer
        Public LiEnd As Integer
        Public LiText As String
    End Structure

    ''' <summary>
    ''' What SyncWorker keeps while it runs: its thread, the errors and the codes it changed.
    ''' </summary>
    Public Structure SyncState
        Public ThreadSyncr As Thread
        Public ThreadSyncrErrs As String
        Public ThreadSyncrIsNews As String
        Public ThreadSyncrIsNews2 As String
        Public ThreadSyncr3 As String
        Public ThreadSyncr4 As String
        Public FilterOwnCode As Boolean
    End Structure

    Public Enum GetDataType
        Dosyalar
        TümDosyalar
        Durum
        Ozet
        Istatistik
        Reddiyat
        DosyaEvrak
        DosyaTalepleri
        DosyaTaraflari
        TarafDetay
        TarafAdres
        TarafGSM
        TarafTebligat
        TarafCezaevi
        TarafVasi
        Gelen
    End Enum

    Public Enum SQLTYPE
        SQLNONE = 0
        SQLUYAP
        SQLADSL
    End Enum

    Public Enum eTebligatMethod
        Otomatik = 0
        Mernis = 1
        Manuel = 2
    End Enum

    Public Enum Areofiletypes
        udf = 0
        docx = 1
        tif = 2
    End Enum
#End Region

#Region "Threads"
    ''' <summary>
    ''' The worker threads that MainFrm's browser helpers are waiting on.
    ''' </summary>
    Public WaitThread As New List(Of Thread)

    Public Sub RemoveWaitThread(ByVal wThread As Thread)
        SyncLock WaitThread
            WaitThread.Remove(wThread)
        End SyncLock
    End Sub
#End Region

#Region "Browser and central server"
    Public Function HTMLEntititesDecode(ByVal sHTML As String) As String
        Return System.Net.WebUtility.HtmlDecode(sHTML)
    End Function

    ''' <summary>
    ''' Fetches Url inside the running browser's session (its cookies and login) and returns the
    ''' response text.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension>
    Public Function LoadHTML(ByVal cDriver As OpenQA.Selenium.Chrome.ChromeDriver, ByVal Url As String) As String
        Return Convert.ToString(cDriver.ExecuteScript("var x = new XMLHttpRequest(); x.open('GET', arguments[0], false); x.send(null); return x.responseText;", Url))
    End Function

    ''' <summary>
    ''' Opens Url in the running browser and returns the page it shows.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension>
    Public Function LoadHTML1(ByVal cDriver As OpenQA.Selenium.Chrome.ChromeDriver, ByVal Url As String) As String
        cDriver.Navigate.GoToUrl(Url)
        Return cDriver.PageSource
    End Function

    ''' <summary>
    ''' Sends the token, command type and SQL to the central server and reads its JSON answer. The
    ''' task comes back completed; a failure gives Status False and the error in ErrDescription.
    ''' </summary>
    Friend Function GetSQLCommandAareo(ByVal Token As String, ByVal Url As String, ByVal CommandType As String, ByVal RunCommand As String, ByRef ErrDescription As String, ByVal ResponseType As String, ByVal WithRowNumber As Boolean) As Task(Of JSONRESULTAREO)
        Return Task.FromResult(PostAareo(Of JSONRESULTAREO)(Token, Url, CommandType, RunCommand, ErrDescription, ResponseType, LCase(WithRowNumber.ToString)))
    End Function

    Friend Function GetSQLCommandAareo1(ByVal Token As String, ByVal Url As String, ByVal CommandType As String, ByVal RunCommand As String, ByRef ErrDescription As String, ByVal ResponseType As String, ByVal WithRowNumber As String) As Task(Of JSONRESULTAREO1)
        Return Task.FromResult(PostAareo(Of JSONRESULTAREO1)(Token, Url, CommandType, RunCommand, ErrDescription, ResponseType, WithRowNumber))
    End Function

    Private Function PostAareo(Of T As {JSONRESULTAREO, New})(ByVal Token As String, ByVal Url As String, ByVal CommandType As String, ByVal RunCommand As String, ByRef ErrDescription As String, ByVal ResponseType As String, ByVal WithRowNumber As String) As T
        Try
            Dim body As String = "token=" & Uri.EscapeDataString(Token) & "&method=" & Uri.EscapeDataString(CommandType) & "&query=" & Uri.EscapeDataString(RunCommand) & "&responsetype=" & Uri.EscapeDataString(ResponseType) & "&withrownumber=" & Uri.EscapeDataString(WithRowNumber)
            Dim req As System.Net.HttpWebRequest = System.Net.WebRequest.Create(Url)
            req.Method = "POST"
            req.ContentType = "application/x-www-form-urlencoded"
            req.Timeout = mTimeOut * 1000
            Dim bytes() As Byte = System.Text.Encoding.UTF8.GetBytes(body)
            Using rs As IO.Stream = req.GetRequestStream()
                rs.Write(bytes, 0, bytes.Length)
            End Using
            Using resp As System.Net.WebResponse = req.GetResponse(), sr As New IO.StreamReader(resp.GetResponseStream(), System.Text.Encoding.UTF8)
                Return New System.Web.Script.Serialization.JavaScriptSerializer With {.MaxJsonLength = Integer.MaxValue}.Deserialize(Of T)(sr.ReadToEnd())
            End Using
        Catch ex As Exception
            ErrDescription = ex.Message
            Return New T With {.Status = False, .Query = RunCommand, .ErrDescription = ex.Message}
        End Try
    End Function
#End Region

End Module
