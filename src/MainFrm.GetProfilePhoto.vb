' Loads a person's photo from a web service through the shared Selenium Chrome driver and shows it
' in ProfilePhoto. The stored JSESSIONID is first put into the browser so the request carries that
' session. The Base64 reply is decoded and the raw bytes are returned.
Imports System.IO
Imports OpenQA.Selenium.Chrome
Imports OpenQA.Selenium

Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

    Private Function GetProfilePhoto() As Byte()
        On Error GoTo ErrorHandler
        ProfilePhoto.Image = Nothing
        Dim lsResult, lsTmp As String
        Dim loSessionCookie As Cookie = driver.Manage.Cookies.GetCookieNamed("JSESSIONID")
        lsResult = If(loSessionCookie Is Nothing, "", loSessionCookie.Value.ToString.Trim)
        ' The stored id is written only when it is non-empty and the browser cookie is missing or
        ' differs ignoring case, so browser "abc" with stored "ABC" is left alone.
        If (lsResult.Trim = "" Or (lsResult.Trim <> "" And StrComp(lsResult.Trim, JSESSIONID.Trim, CompareMethod.Text) <> 0)) And JSESSIONID.Trim <> "" Then
            Dim JSESSIONIDCookie As New Cookie("JSESSIONID", JSESSIONID, "/")
            driver.Manage.Cookies.AddCookie(JSESSIONIDCookie)
        End If

        ' Line breaks and encoded %0A newlines are removed before decoding, since a % character is
        ' not valid Base64.
        Dim imagebytes() As Byte = Convert.FromBase64String(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(Chrome_Response("https://uzlastirmaci.uyap.gov.tr/kisiFotografSorgula.ajx"), vbNewLine, "", 1, -1, CompareMethod.Text), vbCrLf, "", 1, -1, CompareMethod.Text), vbCr, "", 1, -1, CompareMethod.Text), vbLf, "", 1, -1, CompareMethod.Text), "%0A", "", 1, -1, CompareMethod.Text))
        Using strm As New MemoryStream(imagebytes)
            Using bmp As New Bitmap(strm, True)
                Using imagen As Image = CType(bmp.Clone(), Image)
                    ' The control gets a clone because bmp and imagen are disposed when the Using
                    ' blocks end.
                    ProfilePhoto.Image = CType(imagen.Clone(), Image)
                    ProfilePhoto.Refresh()
                End Using
            End Using
        End Using
        If Err.Number <> 0 Then
            lsTmp = ""
            WriteLog(Err, lsTmp & IIf(lsTmp <> "", "(", "") & Reflection.MethodBase.GetCurrentMethod().Name & IIf(lsTmp <> "", ")", ""), "")
        End If
        Return imagebytes
' Any failure, such as bad Base64 or image data, lands here with ProfilePhoto left cleared, and
' Nothing is returned.
ErrorHandler:
        lsTmp = ""
        WriteLog(Err, lsTmp & IIf(lsTmp <> "", "(", "") & Reflection.MethodBase.GetCurrentMethod().Name & IIf(lsTmp <> "", ")", ""), "")
        Return Nothing
    End Function
End Class
