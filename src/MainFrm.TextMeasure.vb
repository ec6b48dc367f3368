' Builds fonts from a string of style letters, and measures how far the ink of a text sample
' spreads by drawing it black on white and scanning pixels. GetTextWidth and GetTextHeight follow
' one pattern. Each clones the caller's font or creates a default one, then sizes a box with
' MeasureString and draws the text at the origin. It scans inward from opposite edges for the
' first non-white pixel, then repaints the box white and disposes its font copy. With uView true
' the scan reads BmB, so it finds the text only if GrG draws onto BmB; otherwise a temporary
' bitmap is used. Any runtime error is logged through WriteLog and answered with a TextRenderer
' measurement.
Imports System.Net.Sockets
Imports System.Reflection


Imports Microsoft.Win32


Imports System.Drawing.Printing
Imports System.Drawing.Text
Imports System.Runtime.InteropServices
Imports OpenQA.Selenium
Imports OpenQA.Selenium.Chrome
Imports OpenQA.Selenium.PhantomJS
Imports OpenQA.Selenium.Interactions


Partial Public Class MainFrm
    Inherits Form

#Region "Yazdırma İşlemleri"
    ''' <summary>
    ''' An empty style string leaves the font Regular, and characters other than the four style
    ''' letters add nothing.
    ''' </summary>
    Private Function GetFont(Optional fFamily As String = "Times New Roman", Optional fSize As Single = 12, Optional fYapıStr As String = "") As Font
        Dim FonYapi As FontStyle = FontStyle.Regular
        If fYapıStr <> "" Then
            ' Each letter found, b, i, u or s, adds its style. "bi" gives Bold and Italic.
            If InStr(1, fYapıStr, "b") > 0 Then FonYapi = FonYapi Or FontStyle.Bold
            If InStr(1, fYapıStr, "i") > 0 Then FonYapi = FonYapi Or FontStyle.Italic
            If InStr(1, fYapıStr, "u") > 0 Then FonYapi = FonYapi Or FontStyle.Underline
            If InStr(1, fYapıStr, "s") > 0 Then FonYapi = FonYapi Or FontStyle.Strikeout
        End If
        Return New Font(fFamily, fSize, FonYapi)
    End Function
    ''' <summary>
    ''' Returns the pixel span between the outermost inked columns, not the advance width
    ''' MeasureString reports; it returns 0 when nothing was drawn or when the direct path lacks GrG
    ''' or BmB.
    ''' </summary>
    Public Function GetTextWidth(GrG As Graphics, BmB As Bitmap, wText As String, Optional wFon As Font = Nothing, Optional uView As Boolean = True) As Single
        On Error GoTo xFınl
        ' These are late-bound Object locals: Y ends as the leftmost inked column and X as the
        ' rightmost.
        Dim mBitis, lBitis, Y, X As Object
        Dim xFon As Font = Nothing
        ' Working on a clone means the caller's wFon is not disposed by the cleanup below.
        If wFon IsNot Nothing Then
            xFon = wFon.Clone
        End If
        ' Blank or "." text is measured as a dash in the default font, and the caller's font is
        ' dropped for this case.
        If wText.Trim = "" Or wText.Trim = "." Then
            wText = "-"
            xFon = Nothing
        End If
        If xFon Is Nothing Then
            xFon = New Font("Times New Roman", 12, FontStyle.Regular)
        End If
        If uView = True Then
            If GrG Is Nothing OrElse BmB Is Nothing Then Exit Function
            mBitis = CInt(GrG.MeasureString(wText, xFon).Width)
            lBitis = CInt(GrG.MeasureString(wText, xFon).Height)
            ' Whitening the MeasureString box first ensures any non-white pixel inside it comes
            ' from the following DrawString.
            GrG.FillRectangle(Brushes.White, 0, 0, mBitis, lBitis)
            GrG.DrawString(wText, xFon, Brushes.Black, New Point(0, 0))
            Y = 0 : X = 0
            ' The left-to-right column scan stops at the first column holding any non-white pixel,
            ' which is the left ink edge.
            For ii As Object = 1 To mBitis - 1
                For iii As Object = 1 To lBitis - 1
                    If BmB.GetPixel(ii, iii).ToArgb <> Color.White.ToArgb Then
                        Y = ii
                        GoTo xBul1
                    End If
                Next
            Next
xBul1:
            ' The mirror scan from the right finds the right ink edge.
            For ii As Object = mBitis - 1 To 1 Step -1
                For iii As Object = 1 To lBitis - 1
                    If BmB.GetPixel(ii, iii).ToArgb <> Color.White.ToArgb Then
                        X = ii
                        GoTo xBul2
                    End If
                Next
            Next
xBul2:
            ' Repainting the box white removes the sample from the caller's bitmap.
            GrG.FillRectangle(Brushes.White, 0, 0, mBitis, lBitis)
            If xFon IsNot Nothing Then
                xFon.Dispose()
                xFon = Nothing
            End If
            ' X stays 0 when no ink was found. For example, ink in columns 3 through 40 gives 40 -
            ' 3 + 1 = 38 pixels.
            If X <= 0 Then Return 0
            Return X - Y + 1
        Else
            ' The scratch bitmap is sized to the caller's visible clip and created from GrG so its
            ' resolution matches. A box wider than this makes GetPixel throw, which sends control
            ' to xFınl.
            Using TGörüntü As New Bitmap(CInt(GrG.VisibleClipBounds.Width), CInt(GrG.VisibleClipBounds.Height), GrG)
                Using TGrfx As Graphics = Graphics.FromImage(TGörüntü)
                If TGrfx IsNot Nothing Then
                    ' Copying the rendering settings makes the sample rasterize as it would on
                    ' GrG, so the ink edges match.
                    TGrfx.InterpolationMode = GrG.InterpolationMode
                    TGrfx.CompositingQuality = GrG.CompositingQuality
                    TGrfx.SmoothingMode = GrG.SmoothingMode
                    TGrfx.PixelOffsetMode = GrG.PixelOffsetMode
                    TGrfx.TextRenderingHint = GrG.TextRenderingHint
                    TGrfx.Clear(Color.White)
                    mBitis = CInt(TGrfx.MeasureString(wText, xFon).Width)
                    lBitis = CInt(TGrfx.MeasureString(wText, xFon).Height)
                    TGrfx.FillRectangle(Brushes.White, 0, 0, mBitis, lBitis)
                    TGrfx.DrawString(wText, xFon, Brushes.Black, New Point(0, 0))
                    Y = 0 : X = 0
                    For ii As Object = 1 To mBitis - 1
                        For iii As Object = 1 To lBitis - 1
                            If TGörüntü.GetPixel(ii, iii).ToArgb <> Color.White.ToArgb Then
                                Y = ii
                                GoTo xBul3
                            End If
                        Next
                    Next
xBul3:
                    For ii As Object = mBitis - 1 To 1 Step -1
                        For iii As Object = 1 To lBitis - 1
                            If TGörüntü.GetPixel(ii, iii).ToArgb <> Color.White.ToArgb Then
                                X = ii
                                GoTo xBul4
                            End If
                        Next
                    Next
xBul4:
                    TGrfx.FillRectangle(Brushes.White, 0, 0, mBitis, lBitis)
                    If xFon IsNot Nothing Then
                        xFon.Dispose()
                        xFon = Nothing
                    End If
                    If X <= 0 Then
                        GetTextWidth = 0
                    Else
                        GetTextWidth = X - Y + 1
                    End If
                    Exit Function
                End If
                End Using
            End Using
        End If
        ' This is reached only when the temporary Graphics is Nothing; with no pending error the
        ' result stays 0.
        If Err.Number = 0 Then Exit Function
        Dim fncName As Object = ""
        ' fncName is empty, so the log label is just the method name with no parentheses.
        WriteLog(Err, fncName & IIf(fncName <> "", "(", "") & MethodBase.GetCurrentMethod.Name & IIf(fncName <> "", ")", ""), "")
        Exit Function
' Every runtime error raised above jumps here under On Error GoTo.
xFınl:  fncName = ""
        WriteLog(Err, fncName & IIf(fncName <> "", "(", "") & MethodBase.GetCurrentMethod.Name & IIf(fncName <> "", ")", ""), "")
        ' The fallback is GDI text measurement with padding removed, so callers still get a width
        ' after an error.
        GetTextWidth = TextRenderer.MeasureText(wText, xFon, New Size(0, 0), TextFormatFlags.NoPadding).Width
        If xFon IsNot Nothing Then
            xFon.Dispose()
            xFon = Nothing
        End If
    End Function
    ''' <summary>
    ''' Uses the same render-and-scan approach as GetTextWidth, but scans rows, and keeps the
    ''' caller's font for blank text.
    ''' </summary>
    Public Function GetTextHeight(GrG As Graphics, BmB As Bitmap, wText As String, Optional wFon As Font = Nothing, Optional uView As Boolean = True) As Single
        On Error GoTo xFınl
        Dim mBitis, lBitis, Y, X As Object
        Dim xFon As Font = Nothing
        If wFon IsNot Nothing Then
            xFon = wFon.Clone
        End If
        ' Blank text becomes a dotted capital letter so there is ink to measure in the caller's
        ' font.
        If wText.Trim = "" Then
            wText = "İ"
        End If
        If xFon Is Nothing Then
            xFon = New Font("Times New Roman", 12, FontStyle.Regular)
        End If
        If uView = True Then
            If GrG Is Nothing OrElse BmB Is Nothing Then Exit Function
            mBitis = CInt(GrG.MeasureString(wText, xFon).Width)
            lBitis = CInt(GrG.MeasureString(wText, xFon).Height)
            GrG.FillRectangle(Brushes.White, 0, 0, mBitis, lBitis)
            GrG.DrawString(wText, xFon, Brushes.Black, New Point(0, 0))
            Y = 0 : X = 0
            ' The top-down row scan sets Y to the first inked row; the bottom-up scan later sets X
            ' to the last.
            For ii As Object = 1 To lBitis - 1
                For iii As Object = 1 To mBitis - 1
                    If BmB.GetPixel(iii, ii).ToArgb <> Color.White.ToArgb Then
                        Y = ii
                        GoTo xBul1
                    End If
                Next
            Next
xBul1:
            For ii As Object = lBitis - 1 To 1 Step -1
                For iii As Object = 1 To mBitis - 1
                    If BmB.GetPixel(iii, ii).ToArgb <> Color.White.ToArgb Then
                        X = ii
                        GoTo xBul2
                    End If
                Next
            Next
xBul2:
            GrG.FillRectangle(Brushes.White, 0, 0, mBitis, lBitis)
            If xFon IsNot Nothing Then
                xFon.Dispose()
                xFon = Nothing
            End If
            If X <= 0 Then Return 0
            ' Both scans stay within rows 1 to lBitis - 1, so X - Y is at most lBitis - 2, and
            ' whenever ink is found the result is lBitis. For example, ink rows 4 to 17 with
            ' lBitis 19 give 13, so 19 is returned.
            Return IIf(X - Y < lBitis, lBitis, X - Y)
        Else
            Using TGörüntü As New Bitmap(CInt(GrG.VisibleClipBounds.Width), CInt(GrG.VisibleClipBounds.Height), GrG)
                Using TGrfx As Graphics = Graphics.FromImage(TGörüntü)
                If TGrfx IsNot Nothing Then
                    ' As in GetTextWidth, the copied settings keep the scratch rendering in step
                    ' with GrG.
                    TGrfx.InterpolationMode = GrG.InterpolationMode
                    TGrfx.CompositingQuality = GrG.CompositingQuality
                    TGrfx.SmoothingMode = GrG.SmoothingMode
                    TGrfx.PixelOffsetMode = GrG.PixelOffsetMode
                    TGrfx.TextRenderingHint = GrG.TextRenderingHint
                    TGrfx.Clear(Color.White)
                    mBitis = CInt(TGrfx.MeasureString(wText, xFon).Width)
                    lBitis = CInt(TGrfx.MeasureString(wText, xFon).Height)
                    TGrfx.FillRectangle(Brushes.White, 0, 0, mBitis, lBitis)
                    TGrfx.DrawString(wText, xFon, Brushes.Black, New Point(0, 0))
                    Y = 0 : X = 0
                    For ii As Object = 1 To lBitis - 1
                        For iii As Object = 1 To mBitis - 1
                            If TGörüntü.GetPixel(iii, ii).ToArgb <> Color.White.ToArgb Then
                                Y = ii
                                GoTo xBul3
                            End If
                        Next
                    Next
xBul3:
                    For ii As Object = lBitis - 1 To 1 Step -1
                        For iii As Object = 1 To mBitis - 1
                            If TGörüntü.GetPixel(iii, ii).ToArgb <> Color.White.ToArgb Then
                                X = ii
                                GoTo xBul4
                            End If
                        Next
                    Next
xBul4:
                    TGrfx.FillRectangle(Brushes.White, 0, 0, mBitis, lBitis)
                    If xFon IsNot Nothing Then
                        xFon.Dispose()
                        xFon = Nothing
                    End If
                    If X <= 0 Then
                        GetTextHeight = 0
                    Else
                        ' The scratch path applies the same floor at the MeasureString height as
                        ' the direct path.
                        GetTextHeight = IIf(X - Y < lBitis, lBitis, X - Y)
                    End If
                    Exit Function
                End If
                End Using
            End Using
        End If
        ' Control gets here only when the temporary Graphics is Nothing, leaving 0 if no error is
        ' pending.
        If Err.Number = 0 Then Exit Function
        Dim fncName As Object = ""
        WriteLog(Err, fncName & IIf(fncName <> "", "(", "") & MethodBase.GetCurrentMethod.Name & IIf(fncName <> "", ")", ""), "")
        Exit Function
xFınl:  fncName = ""
        WriteLog(Err, fncName & IIf(fncName <> "", "(", "") & MethodBase.GetCurrentMethod.Name & IIf(fncName <> "", ")", ""), "")
        ' The error fallback takes the height from TextRenderer with no padding. It uses xFon as
        ' it stood when the error struck.
        GetTextHeight = TextRenderer.MeasureText(wText, xFon, New Size(0, 0), TextFormatFlags.NoPadding).Height
        If xFon IsNot Nothing Then
            xFon.Dispose()
            xFon = Nothing
        End If
    End Function
#End Region
End Class
