' Shows document pages as panels stacked in a scrolling host and lets the user add, drag, resize
' and delete one signature image per page, then saves every page with its signature drawn in as a
' multipage LZW TIFF. The mouse handlers share the per-page placement array ImzaBitmap, indexed
' like ImgPages, and the drag state (the Old* offsets and SizeMode), which MouseDown sets,
' MouseMove uses and MouseUp resets. During interaction, drawing goes straight onto the panel
' through CreateGraphics: the page background is repainted in a 100-pixel margin around the
' signature before the signature is drawn, and Page_Paint repeats this on normal repaints. After
' each save, the placements are serialized into the form's Tag; on closing, a fresh serialization
' is compared with it to decide whether to offer saving. The form cancels its own Close until the
' close button sets RealClose.
Imports System.ComponentModel
Imports System.Drawing.Imaging
Imports System.Drawing
Imports System.Drawing.Drawing2D

Public Class ImgFrm
  ''' <summary>
  ''' One panel per document page, holding the page image in BackgroundImage. Its position in this
  ''' array is the index used for ImzaBitmap, and every handler recovers it with Array.IndexOf, so a
  ''' panel not found here (index -1) is ignored.
  ''' </summary>
  Public ImgPages() As Panel = Nothing
  ''' <summary>
  ''' Set at mouse down: the distances from the pointer to the signature's left and top edges, and
  ''' from the right and bottom edges to the pointer. A value of -1 means the press missed the
  ''' signature, which disables dragging in Page_MouseMove.
  ''' </summary>
  Private OldXL, OldYT, OldXR, OldYB As Single
  ''' <summary>
  ''' The single signature image drawn on all pages. Before each draw, every pixel with the colour
  ''' of its pixel (1,1) is made transparent. Its width-to-height ratio fixes the height while
  ''' resizing.
  ''' </summary>
  Public ImzaOriginalBitmap As Bitmap = Nothing
  ''' <summary>
  ''' One placement per page at the same index as ImgPages. A Width or Height that is not positive
  ''' means the page has no signature; deleting sets every field to -1.
  ''' </summary>
  Public ImzaBitmap() As BitmapObject = Nothing
  ''' <summary>
  ''' Placement in panel pixels. PageIndex is set to the array index when a signature is added and
  ''' to -1 when it is deleted.
  ''' </summary>
  Public Structure BitmapObject
    Dim PageIndex As Integer
    Dim Left As Single
    Dim Top As Single
    Dim Width As Single
    Dim Height As Single
  End Structure
  ''' <summary>
  ''' -1 until the first press; 0 means move, and 1 to 4 mean resize from the top-left, top-right,
  ''' bottom-right or bottom-left corner. Set in MouseDown, reset to 0 in MouseUp.
  ''' </summary>
  Private SizeMode As Integer = -1
  ''' <summary>
  ''' Serialized placements as "PageIndex;Left;Top;Width;Height" per page, joined by "~".
  ''' </summary>
  Private oChange As String = ""
  ''' <summary>
  ''' Only when True does ImgFrm_Closing let the form close; BtnClose_Click sets it.
  ''' </summary>
  Private RealClose As Boolean = False
  ''' <summary>
  ''' Stacks the pages from top 10 with 20-pixel gaps and centres each one horizontally. A page
  ''' wider than the host is pinned to left 0 so its left edge stays reachable. Example: host 800
  ''' wide, page 600 wide gives left 100; two pages 1000 high get tops 10 and 1030.
  ''' </summary>
  Private Sub Panel1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Panel1.Resize
    If Not ImgPages Is Nothing Then
      Dim DN As Object = 10
      For Each P As Panel In ImgPages
        If (Panel1.Width / 2 - P.Width / 2) < 0 Then
          P.Left = 0
        Else
          P.Left = Panel1.Width / 2 - P.Width / 2
        End If
        P.Top = DN
        DN = DN + P.Height + 20
      Next
    End If
  End Sub

  ''' <summary>
  ''' A change in one page's size shifts every page below it, so the whole stack is laid out again.
  ''' </summary>
  Public Sub Page_Resize(ByVal sender As Object, ByVal e As System.EventArgs)
    Dim P As Panel = DirectCast(sender, Panel)
    Dim DX As Integer = Array.IndexOf(ImgPages, P)
    Panel1_Resize(Nothing, Nothing)
  End Sub
  ''' <summary>
  ''' Only looks up the page index; the double-click, mouse-click, mouse-double-click and
  ''' preview-key handlers below do the same and nothing more.
  ''' </summary>
  Public Sub Page_Click(ByVal sender As Object, ByVal e As System.EventArgs)
    Dim P As Panel = DirectCast(sender, Panel)
    Dim DX As Integer = Array.IndexOf(ImgPages, P)
  End Sub
  Public Sub Page_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
    Dim P As Panel = DirectCast(sender, Panel)
    Dim DX As Integer = Array.IndexOf(ImgPages, P)
  End Sub

  ''' <summary>
  ''' Hit-tests the press against the page's signature, picks move or corner-resize mode, records
  ''' the grab offsets and draws the signature as selected. Errors do not stop the handler; they are
  ''' checked and logged after drawing.
  ''' </summary>
  Public Sub Page_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    On Error Resume Next
    Dim P As Panel = DirectCast(sender, Panel)
    Dim DX As Integer = Array.IndexOf(ImgPages, P)
    If DX >= 0 Then
      If ImzaBitmap Is Nothing = False Then
        ' Requires a signature placed on this page.
        If ImzaBitmap(DX).Width > 0 And ImzaBitmap(DX).Height > 0 Then
          Dim IL As Object = ImzaBitmap(DX).Left
          Dim IT As Object = ImzaBitmap(DX).Top
          Dim IR As Object = ImzaBitmap(DX).Left + ImzaBitmap(DX).Width
          Dim IB As Object = ImzaBitmap(DX).Top + ImzaBitmap(DX).Height
          ' The test is strict on every side. Corner hits are the 4x4 squares just inside each
          ' corner, matching the red handles drawn below. Example: signature at (50,60), 200x80; a
          ' press at (52,62) gives SizeMode 1, (248,138) gives 3, and (150,100) gives 0 (move).
          If e.X > IL And e.X < IL + ImzaBitmap(DX).Width And e.Y > IT And e.Y < IT + ImzaBitmap(DX).Height Then
            If e.X > IL And e.X < IL + 4 And e.Y > IT And e.Y < IT + 4 Then
              ImgPages(DX).Cursor = Cursors.SizeNWSE : SizeMode = 1
            ElseIf e.X > IR - 4 And e.X < IR And e.Y > IT And e.Y < IT + 4 Then
              ImgPages(DX).Cursor = Cursors.SizeNESW : SizeMode = 2
            ElseIf e.X > IR - 4 And e.X < IR And e.Y > IB - 4 And e.Y < IB Then
              ImgPages(DX).Cursor = Cursors.SizeNWSE : SizeMode = 3
            ElseIf e.X > IL And e.X < IL + 4 And e.Y > IB - 4 And e.Y < IB Then
              ImgPages(DX).Cursor = Cursors.SizeNESW : SizeMode = 4
            Else
              ImgPages(DX).Cursor = Cursors.Default : SizeMode = 0
            End If
            ' Because NewL = e.X - OldXL returns IL (and likewise for the top), the signature is
            ' redrawn in place and only gains the selection marks.
            OldXL = e.X - IL : OldYT = e.Y - IT : OldXR = IR - e.X : OldYB = IB - e.Y
            If OldXL > -1 And OldYT > -1 Then
              Dim NewL As Object = e.X - OldXL : Dim NewT As Object = e.Y - OldYT
              ImzaBitmap(DX).Left = NewL : ImzaBitmap(DX).Top = NewT
              Using g As Graphics = ImgPages(DX).CreateGraphics()
                g.InterpolationMode = InterpolationMode.HighQualityBicubic
                g.SmoothingMode = SmoothingMode.HighQuality
                g.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
                ' Mutates the shared original bitmap; repeating it on each draw is harmless once
                ' the key colour is already transparent.
                ImzaOriginalBitmap.MakeTransparent(ImzaOriginalBitmap.GetPixel(1, 1))
                ' Source and destination rectangles are the same, so the page image is copied 1:1
                ' in panel coordinates over the signature area grown by 100 pixels on each side.
                ' This erases earlier frames, handles and remnants from drag steps shorter than
                ' 100 pixels.
                g.DrawImage(ImgPages(DX).BackgroundImage, New Rectangle(NewL - 100, NewT - 100, ImzaBitmap(DX).Width + 200, ImzaBitmap(DX).Height + 200), New Rectangle(NewL - 100, NewT - 100, ImzaBitmap(DX).Width + 200, ImzaBitmap(DX).Height + 200), GraphicsUnit.Pixel)
                g.DrawImage(ImzaOriginalBitmap, NewL, NewT, ImzaBitmap(DX).Width, ImzaBitmap(DX).Height)
                ' The dashed frame and red corner handles exist only on screen; CreateMultipageTIF
                ' draws the signature image alone.
                Using DPen As New Pen(Color.DarkGray, 1) With {.EndCap = Drawing2D.LineCap.Round, .Alignment = PenAlignment.Center, .DashStyle = Drawing2D.DashStyle.Dash}
                  g.DrawRectangle(DPen, NewL, NewT, ImzaBitmap(DX).Width, ImzaBitmap(DX).Height)
                End Using
                Using RedBrush As New SolidBrush(Color.Red)
                  g.FillRectangle(RedBrush, NewL, NewT, 4, 4)
                  g.FillRectangle(RedBrush, NewL + ImzaBitmap(DX).Width - 4, NewT, 4, 4)
                  g.FillRectangle(RedBrush, NewL + ImzaBitmap(DX).Width - 4, NewT + ImzaBitmap(DX).Height - 4, 4, 4)
                  g.FillRectangle(RedBrush, NewL, NewT + ImzaBitmap(DX).Height - 4, 4, 4)
                End Using
              End Using
              ' With On Error Resume Next active, failures inside the drawing block surface only
              ' here. ClassModule is empty, so only the method name is logged.
              If Err.Number <> 0 Then
                Dim ClassModule As Object = ""
                WriteLog(Err, ClassModule & IIf(ClassModule <> "", "(", "") & System.Reflection.MethodInfo.GetCurrentMethod().Name & IIf(ClassModule <> "", ")", ""), "")
              End If
            End If
          Else
            ' A press outside the signature disables dragging until the next press.
            OldXL = -1 : OldYT = -1 : OldXR = -1 : OldYB = -1
          End If
        Else
          ' Same for a page without a signature.
          OldXL = -1 : OldYT = -1 : OldXR = -1 : OldYB = -1
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Updates the cursor on hover whatever the button; with the left button held after a valid
  ''' press, it resizes or moves the signature and redraws it without the selection marks.
  ''' </summary>
  Public Sub Page_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    On Error Resume Next
    Dim P As Panel = DirectCast(sender, Panel)
    Dim DX As Integer = Array.IndexOf(ImgPages, P)
    If DX >= 0 Then
      If ImzaBitmap Is Nothing = False Then
        ' A deleted signature (fields set to -1) gets no cursor change and no drag.
        If ImzaBitmap(DX).Width < 0 Or ImzaBitmap(DX).Height < 0 Then Exit Sub
        Dim IL As Object = ImzaBitmap(DX).Left : Dim IT As Object = ImzaBitmap(DX).Top
        Dim IR As Object = ImzaBitmap(DX).Left + ImzaBitmap(DX).Width : Dim IB As Object = ImzaBitmap(DX).Top + ImzaBitmap(DX).Height
        ' The same 4x4 corner squares as Page_MouseDown, so the hover cursor agrees with the mode
        ' chosen on press.
        If e.X > IL And e.X < IL + 4 And e.Y > IT And e.Y < IT + 4 Then
          ImgPages(DX).Cursor = Cursors.SizeNWSE
        ElseIf e.X > IR - 4 And e.X < IR And e.Y > IB - 4 And e.Y < IB Then
          ImgPages(DX).Cursor = Cursors.SizeNWSE
        ElseIf e.X > IR - 4 And e.X < IR And e.Y > IT And e.Y < IT + 4 Then
          ImgPages(DX).Cursor = Cursors.SizeNESW
        ElseIf e.X > IL And e.X < IL + 4 And e.Y > IB - 4 And e.Y < IB Then
          ImgPages(DX).Cursor = Cursors.SizeNESW
        Else
          ImgPages(DX).Cursor = Cursors.Default
        End If
        If e.Button <> Windows.Forms.MouseButtons.Left Then Exit Sub
        ' The offsets are -1 unless the last press fell inside the signature.
        If OldXL > -1 And OldYT > -1 Then
          If SizeMode > 0 Then
            ' NewSet becomes True only when the new rectangle passes the fit test, so a rejected
            ' step leaves placement and screen unchanged.
            Dim NewL As Object = 0 : Dim NewT As Object = 0 : Dim NewSet As Object = False
            Select Case SizeMode
              ' The bottom-right corner stays fixed. Width is the right edge minus the new left
              ' edge (pointer minus grab offset), at least 100; height follows the aspect ratio.
              ' Example: IR=300, IB=200, OldXL=2, pointer x=92 gives left 90 and width 210; with a
              ' 420x140 original, height is 70 and top is 130.
              Case 1 'sol üst
                If e.X < IR And e.Y < IB Then
                  Dim NewWidth As Object = IR - (e.X - OldXL) : If NewWidth < 100 Then NewWidth = 100
                  NewL = IR - NewWidth
                  ' Height is rounded to whole pixels by the Integer conversion.
                  Dim NewHeight As Integer = (NewWidth * ImzaOriginalBitmap.Height) / ImzaOriginalBitmap.Width
                  NewT = IB - NewHeight
                  ' These clamps use the width and height from before this step.
                  If NewL < 0 Then NewL = 0
                  If NewL + ImzaBitmap(DX).Width > ImgPages(DX).Width Then NewL = ImgPages(DX).Width - ImzaBitmap(DX).Width - 1
                  If NewT < 0 Then NewT = 0
                  If NewT + ImzaBitmap(DX).Height > ImgPages(DX).Height Then NewT = ImgPages(DX).Height - ImzaBitmap(DX).Height - 1
                  ' The step is kept only if the new rectangle lies strictly inside the panel, not
                  ' touching left or top 0, so resizing stops at the page edges.
                  If NewL > 0 And (NewL + NewWidth) < ImgPages(DX).Width And NewT > 0 And (NewT + NewHeight) < ImgPages(DX).Height Then
                    NewSet = True
                    ImzaBitmap(DX).Left = NewL : ImzaBitmap(DX).Top = NewT : ImzaBitmap(DX).Width = NewWidth : ImzaBitmap(DX).Height = NewHeight
                  End If
                End If
              ' The left and bottom edges stay fixed. Width is the old width minus the change in
              ' the pointer's distance from the old right edge, corrected by the grab offset.
              ' Example: IL=100, IR=300, OldXR=2, pointer x=330 gives 200 - (-30 - 2) = 232.
              Case 2 'sağ üst
                If e.X > IL And e.Y < IB Then
                  Dim NewWidth As Object = (IR - IL) - ((IR - e.X) - OldXR) : If NewWidth < 100 Then NewWidth = 100
                  NewL = IL
                  Dim NewHeight As Integer = (NewWidth * ImzaOriginalBitmap.Height) / ImzaOriginalBitmap.Width
                  NewT = IB - NewHeight
                  If NewL < 0 Then NewL = 0
                  If NewL + ImzaBitmap(DX).Width > ImgPages(DX).Width Then NewL = ImgPages(DX).Width - ImzaBitmap(DX).Width - 1
                  If NewT < 0 Then NewT = 0
                  If NewT + ImzaBitmap(DX).Height > ImgPages(DX).Height Then NewT = ImgPages(DX).Height - ImzaBitmap(DX).Height - 1
                  If NewL > 0 And (NewL + NewWidth) < ImgPages(DX).Width And NewT > 0 And (NewT + NewHeight) < ImgPages(DX).Height Then
                    NewSet = True
                    ImzaBitmap(DX).Left = NewL : ImzaBitmap(DX).Top = NewT : ImzaBitmap(DX).Width = NewWidth : ImzaBitmap(DX).Height = NewHeight
                  End If
                End If
              ' The top-left corner stays fixed; width grows as in the top-right case, and height
              ' follows the aspect ratio downward.
              Case 3 'sağ alt
                If e.X > IL And e.Y > IT Then
                  Dim NewWidth As Object = (IR - IL) - ((IR - e.X) - OldXR) : If NewWidth < 100 Then NewWidth = 100
                  NewL = IL
                  Dim NewHeight As Integer = (NewWidth * ImzaOriginalBitmap.Height) / ImzaOriginalBitmap.Width
                  NewT = IT
                  If NewL < 0 Then NewL = 0
                  If NewL + ImzaBitmap(DX).Width > ImgPages(DX).Width Then NewL = ImgPages(DX).Width - ImzaBitmap(DX).Width - 1
                  If NewT < 0 Then NewT = 0
                  If NewT + ImzaBitmap(DX).Height > ImgPages(DX).Height Then NewT = ImgPages(DX).Height - ImzaBitmap(DX).Height - 1
                  If NewL > 0 And (NewL + NewWidth) < ImgPages(DX).Width And NewT > 0 And (NewT + NewHeight) < ImgPages(DX).Height Then
                    NewSet = True
                    ImzaBitmap(DX).Left = NewL : ImzaBitmap(DX).Top = NewT : ImzaBitmap(DX).Width = NewWidth : ImzaBitmap(DX).Height = NewHeight
                  End If
                End If
              ' The right and top edges stay fixed; width comes from the pointer as in the
              ' top-left case.
              Case 4 'sol alt
                If e.X < IR And e.Y > IT Then
                  Dim NewWidth As Object = IR - (e.X - OldXL) : If NewWidth < 100 Then NewWidth = 100
                  NewL = IR - NewWidth
                  Dim NewHeight As Integer = (NewWidth * ImzaOriginalBitmap.Height) / ImzaOriginalBitmap.Width
                  NewT = IT
                  If NewL < 0 Then NewL = 0
                  If NewL + ImzaBitmap(DX).Width > ImgPages(DX).Width Then NewL = ImgPages(DX).Width - ImzaBitmap(DX).Width - 1
                  If NewT < 0 Then NewT = 0
                  If NewT + ImzaBitmap(DX).Height > ImgPages(DX).Height Then NewT = ImgPages(DX).Height - ImzaBitmap(DX).Height - 1
                  If NewL > 0 And (NewL + NewWidth) < ImgPages(DX).Width And NewT > 0 And (NewT + NewHeight) < ImgPages(DX).Height Then
                    NewSet = True
                    ImzaBitmap(DX).Left = NewL : ImzaBitmap(DX).Top = NewT : ImzaBitmap(DX).Width = NewWidth : ImzaBitmap(DX).Height = NewHeight
                  End If
                End If
            End Select
            If NewSet = True Then
              Using g As Graphics = ImgPages(DX).CreateGraphics()
                g.InterpolationMode = InterpolationMode.HighQualityBicubic
                g.SmoothingMode = SmoothingMode.HighQuality
                g.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
                ImzaOriginalBitmap.MakeTransparent(ImzaOriginalBitmap.GetPixel(1, 1))
                g.DrawImage(ImgPages(DX).BackgroundImage, New Rectangle(NewL - 100, NewT - 100, ImzaBitmap(DX).Width + 200, ImzaBitmap(DX).Height + 200), New Rectangle(NewL - 100, NewT - 100, ImzaBitmap(DX).Width + 200, ImzaBitmap(DX).Height + 200), GraphicsUnit.Pixel)
                g.DrawImage(ImzaOriginalBitmap, NewL, NewT, ImzaBitmap(DX).Width, ImzaBitmap(DX).Height)
              End Using
              If Err.Number <> 0 Then
                Dim ClassModule As Object = ""
                WriteLog(Err, ClassModule & IIf(ClassModule <> "", "(", "") & System.Reflection.MethodInfo.GetCurrentMethod().Name & IIf(ClassModule <> "", ")", ""), "")
              End If
            End If
          Else 'Taşı.
            ' The new top-left keeps the grab offset and is clamped into the panel; the right and
            ' bottom clamps leave a 1-pixel gap. Example: panel 600 wide, signature 200 wide, NewL
            ' 450 becomes 399.
            Dim NewL As Object = e.X - OldXL : Dim NewT As Object = e.Y - OldYT
            If NewL < 0 Then NewL = 0
            If NewL + ImzaBitmap(DX).Width > ImgPages(DX).Width Then NewL = ImgPages(DX).Width - ImzaBitmap(DX).Width - 1
            If NewT < 0 Then NewT = 0
            If NewT + ImzaBitmap(DX).Height > ImgPages(DX).Height Then NewT = ImgPages(DX).Height - ImzaBitmap(DX).Height - 1
            ImzaBitmap(DX).Left = NewL : ImzaBitmap(DX).Top = NewT
            Using g As Graphics = ImgPages(DX).CreateGraphics()
              g.InterpolationMode = InterpolationMode.HighQualityBicubic
              g.SmoothingMode = SmoothingMode.HighQuality
              g.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
              ImzaOriginalBitmap.MakeTransparent(ImzaOriginalBitmap.GetPixel(1, 1))
              g.DrawImage(ImgPages(DX).BackgroundImage, New Rectangle(NewL - 100, NewT - 100, ImzaBitmap(DX).Width + 200, ImzaBitmap(DX).Height + 200), New Rectangle(NewL - 100, NewT - 100, ImzaBitmap(DX).Width + 200, ImzaBitmap(DX).Height + 200), GraphicsUnit.Pixel)
              g.DrawImage(ImzaOriginalBitmap, NewL, NewT, ImzaBitmap(DX).Width, ImzaBitmap(DX).Height)
            End Using
            If Err.Number <> 0 Then
              Dim ClassModule As Object = ""
              WriteLog(Err, ClassModule & IIf(ClassModule <> "", "(", "") & System.Reflection.MethodInfo.GetCurrentMethod().Name & IIf(ClassModule <> "", ")", ""), "")
            End If
          End If
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' A left release inside the signature redraws it without the selection marks. A right click
  ''' inside opens the menu with Delete only; a right click on a page without a signature opens it
  ''' with Add only.
  ''' </summary>
  Public Sub Page_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    On Error Resume Next
    Dim P As Panel = DirectCast(sender, Panel)
    Dim DX As Integer = Array.IndexOf(ImgPages, P)
    If DX >= 0 Then
      If ImzaBitmap Is Nothing = False Then
        If ImzaBitmap(DX).Width > 0 And ImzaBitmap(DX).Height > 0 Then
          Dim IL As Object = ImzaBitmap(DX).Left
          Dim IT As Object = ImzaBitmap(DX).Top
          If e.Button = Windows.Forms.MouseButtons.Left Then
            'Taşı.
            If e.X > IL And e.X < IL + ImzaBitmap(DX).Width And e.Y > IT And e.Y < IT + ImzaBitmap(DX).Height Then
              'Tamamlandı.
              Dim NewL As Object = IL : Dim NewT As Object = IT
              ImzaBitmap(DX).Left = NewL : ImzaBitmap(DX).Top = NewT
              Using g As Graphics = ImgPages(DX).CreateGraphics()
                g.InterpolationMode = InterpolationMode.HighQualityBicubic
                g.SmoothingMode = SmoothingMode.HighQuality
                g.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
                ImzaOriginalBitmap.MakeTransparent(ImzaOriginalBitmap.GetPixel(1, 1))
                g.DrawImage(ImgPages(DX).BackgroundImage, New Rectangle(NewL - 100, NewT - 100, ImzaBitmap(DX).Width + 200, ImzaBitmap(DX).Height + 200), New Rectangle(NewL - 100, NewT - 100, ImzaBitmap(DX).Width + 200, ImzaBitmap(DX).Height + 200), GraphicsUnit.Pixel)
                g.DrawImage(ImzaOriginalBitmap, NewL, NewT, ImzaBitmap(DX).Width, ImzaBitmap(DX).Height)
              End Using
              If Err.Number <> 0 Then
                Dim ClassModule As Object = ""
                WriteLog(Err, ClassModule & IIf(ClassModule <> "", "(", "") & System.Reflection.MethodInfo.GetCurrentMethod().Name & IIf(ClassModule <> "", ")", ""), "")
              End If
            End If
          ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
            If e.X > IL And e.X < IL + ImzaBitmap(DX).Width And e.Y > IT And e.Y < IT + ImzaBitmap(DX).Height Then
              ' The page index travels in the Tag to Mn_Delete_Click.
              Mn_Delete.Tag = DX : Mn_Delete.Visible = True
              Mn_AddImza.Tag = "" : Mn_AddImza.Visible = False
              Mn_Imza.Show(ImgPages(DX), e.X, e.Y)
            End If
          End If
        Else 'Yeni bir imza eklenebilir.
          If e.Button = Windows.Forms.MouseButtons.Right Then
            Mn_Delete.Tag = -1 : Mn_Delete.Visible = False
            ' Encodes page and click point, e.g. "2;150;300", which Mn_AddImza_Click splits again.
            Mn_AddImza.Tag = DX & ";" & e.X & ";" & e.Y : Mn_AddImza.Visible = True
            Mn_Imza.Show(ImgPages(DX), e.X, e.Y)
          End If
        End If
      End If
      ' Any release on a known page ends resize mode.
      Dim PGL, IMT As Object : PGL = -1 : IMT = -1 : SizeMode = 0
    End If
  End Sub

  Public Sub Page_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Dim P As Panel = DirectCast(sender, Panel)
    Dim DX As Integer = Array.IndexOf(ImgPages, P)
  End Sub
  Public Sub Page_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Dim P As Panel = DirectCast(sender, Panel)
    Dim DX As Integer = Array.IndexOf(ImgPages, P)
  End Sub

  ''' <summary>
  ''' Runs after the panel paints its background and draws the placed signature over it. It needs
  ''' both a page image and a placed signature. Mn_AddImza_Click also calls it directly with panel
  ''' graphics.
  ''' </summary>
  Public Sub Page_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
    Dim P As Panel = DirectCast(sender, Panel)
    Dim DX As Integer = Array.IndexOf(ImgPages, P)
    If DX >= 0 Then
      If ImgPages(DX).BackgroundImage Is Nothing = False And ImzaBitmap Is Nothing = False Then
        If ImzaBitmap(DX).Width > 0 And ImzaBitmap(DX).Height > 0 Then
          Dim IL As Object = ImzaBitmap(DX).Left
          Dim IT As Object = ImzaBitmap(DX).Top
          'Tamamlandı.
          Dim NewL As Object = IL : Dim NewT As Object = IT
          ImzaBitmap(DX).Left = NewL : ImzaBitmap(DX).Top = NewT
          e.Graphics.InterpolationMode = InterpolationMode.HighQualityBicubic
          e.Graphics.SmoothingMode = SmoothingMode.HighQuality
          e.Graphics.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
          'Taşındı ise kalıntı bırakmamak için döküman resmi çizdiriliyor.
          ImzaOriginalBitmap.MakeTransparent(ImzaOriginalBitmap.GetPixel(1, 1))
          e.Graphics.DrawImage(ImgPages(DX).BackgroundImage, New Rectangle(NewL - 100, NewT - 100, ImzaBitmap(DX).Width + 200, ImzaBitmap(DX).Height + 200), New Rectangle(NewL - 100, NewT - 100, ImzaBitmap(DX).Width + 200, ImzaBitmap(DX).Height + 200), GraphicsUnit.Pixel)
          e.Graphics.DrawImage(ImzaOriginalBitmap, NewL, NewT, ImzaBitmap(DX).Width, ImzaBitmap(DX).Height)
          If Err.Number <> 0 Then
            Dim ClassModule As Object = ""
            WriteLog(Err, ClassModule & IIf(ClassModule <> "", "(", "") & System.Reflection.MethodInfo.GetCurrentMethod().Name & IIf(ClassModule <> "", ")", ""), "")
          End If
        End If
      End If
    End If
  End Sub

  Public Sub Page_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs)
    Dim P As Panel = DirectCast(sender, Panel)
    Dim DX As Integer = Array.IndexOf(ImgPages, P)
  End Sub

  ''' <summary>
  ''' Closing is cancelled unless BtnClose_Click has set RealClose. On a real close, each page image
  ''' is disposed and then detached from its panel.
  ''' </summary>
  Private Sub ImgFrm_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
    If RealClose = False Then
      e.Cancel = True
      Exit Sub
    End If
    For Each PB As Panel In ImgPages
      If PB.BackgroundImage Is Nothing = False Then PB.BackgroundImage.Dispose()
      If PB.BackgroundImage Is Nothing = False Then PB.BackgroundImage = Nothing
    Next
  End Sub

  ''' <summary>
  ''' Rebuilds the placement string and compares it with the one stored in Tag at the last save.
  ''' True means nothing changed. Example: "0;50;60;200;80~1;-1;-1;-1;-1". It relies on ImzaBitmap
  ''' having at least as many entries as ImgPages.
  ''' </summary>
  Private Function CheckChanges() As Boolean
    On Error Resume Next
    oChange = ""
    For i As Integer = ImgPages.GetLowerBound(0) To ImgPages.GetUpperBound(0)
      oChange = oChange & IIf(oChange <> "", "~", "") & _
                          ImzaBitmap(i).PageIndex & ";" & _
                          ImzaBitmap(i).Left & ";" & _
                          ImzaBitmap(i).Top & ";" & _
                          ImzaBitmap(i).Width & ";" & _
                          ImzaBitmap(i).Height
    Next
    Return (oChange = Me.Tag)
  End Function

  ''' <summary>
  ''' For a file not yet on disk, it offers to save. Otherwise it asks only when CheckChanges
  ''' reports a change. It then closes whatever the answer or save outcome.
  ''' </summary>
  Private Sub BtnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnClose.Click
    If My.Computer.FileSystem.FileExists(TxtPath.Text) = False Then
      If MsgBox("Belgeyi henüz kaydetmediniz, şimdi kaydetmek istiyor musunuz?", MsgBoxStyle.YesNo + MsgBoxStyle.Question) = MsgBoxResult.Yes Then
        BtnSave_Click(Nothing, Nothing)
      End If
    Else
      If CheckChanges() = False Then
        If MsgBox("Yaptığınız değişiklikleri kaydetmek istiyor musunuz?", MsgBoxStyle.YesNo + MsgBoxStyle.Question) = MsgBoxResult.Yes Then
          BtnSave_Click(Nothing, Nothing)
        End If
      End If
    End If
    RealClose = True
    Me.Close()
  End Sub

  ''' <summary>
  ''' An empty result from CreateMultipageTIF means success; anything else is the error text, which
  ''' is shown.
  ''' </summary>
  Private Sub BtnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSave.Click
    On Error Resume Next
    Dim X As String = CreateMultipageTIF(TxtPath.Text)
    If X = "" Then
      MsgBox("Belge kaydedildi:" & ControlChars.CrLf & ControlChars.CrLf & TxtPath.Text, MsgBoxStyle.Information)
    Else
      MsgBox("Belge kaydedilirken bir hata oluştu." & ControlChars.CrLf & ControlChars.CrLf & X, MsgBoxStyle.Information)
    End If
  End Sub

  ''' <summary>
  ''' Copies each page image, draws its signature at the stored panel coordinates and writes all
  ''' pages as frames of one TIFF. It returns "" on success or the error description. After success,
  ''' Tag holds the saved placements for CheckChanges.
  ''' </summary>
  Public Function CreateMultipageTIF(ByVal Filename As String) As String 'Tif olarak birkaç sayfalı resim kaydediyor.
    On Error GoTo SaveFailed
    Err.Clear()
    ' GDI+ opens the file itself, where MONO_IOMAP does not reach: the "\" separators of the
    ' program's paths are made the platform's own.
    Filename = Filename.Replace("\"c, IO.Path.DirectorySeparatorChar)
    Dim First As Object
    Dim FirstBmp As Bitmap = Nothing
    Dim ClassModule As Object
    Dim FirstInfo, Info As System.Drawing.Imaging.ImageCodecInfo
    Dim encoderParams As EncoderParameters
    FirstInfo = Nothing
    ' Picks the TIFF encoder by MIME type.
    For Each Info In ImageCodecInfo.GetImageEncoders()
      If Info.MimeType = "image/tiff" Then FirstInfo = Info : Exit For
    Next
    ' First save: LZW compression, MultiFrame flag and quality 100.
    encoderParams = New EncoderParameters(3)
    encoderParams.Param(0) = New EncoderParameter(Encoder.Compression, CLng(EncoderValue.CompressionLZW))
    encoderParams.Param(1) = New EncoderParameter(Encoder.SaveFlag, CLng(EncoderValue.MultiFrame))
    encoderParams.Param(2) = New EncoderParameter(Encoder.Quality, 100)
    First = True
    For a As Integer = ImgPages.GetLowerBound(0) To ImgPages.GetUpperBound(0)
      ' New Bitmap creates a separate copy, so drawing the signature does not alter the panel's
      ' page image.
      Using BMP As Bitmap = New Bitmap(ImgPages(a).BackgroundImage)
        ' Changes only the resolution stored in the file, not the pixel size.
        BMP.SetResolution(144, 144)
        Using g As Graphics = Graphics.FromImage(BMP)
          g.InterpolationMode = InterpolationMode.HighQualityBicubic
          g.CompositingQuality = CompositingQuality.HighQuality
          g.SmoothingMode = SmoothingMode.HighQuality
          g.PixelOffsetMode = PixelOffsetMode.HighQuality
          ' Panel coordinates are used directly as bitmap pixels, so the saved position matches
          ' the screen only while pages are shown unscaled. A user without a stored signature
          ' gets the plain page.
          If ImzaOriginalBitmap IsNot Nothing Then g.DrawImage(ImzaOriginalBitmap, ImzaBitmap(a).Left, ImzaBitmap(a).Top, ImzaBitmap(a).Width, ImzaBitmap(a).Height)
        End Using
        If Err.Number <> 0 Then
          ClassModule = ""
          WriteLog(Err, ClassModule & IIf(ClassModule <> "", "(", "") & System.Reflection.MethodInfo.GetCurrentMethod().Name & IIf(ClassModule <> "", ")", ""), "")
        End If
        If First = True Then
          First = False
          ' The clone outlives this Using block because it owns the multi-frame file; later pages
          ' are appended to it.
          FirstBmp = BMP.Clone()
          FirstBmp.Save(Filename, FirstInfo, encoderParams)
        Else
          ' The shared parameters are switched so each later page is appended as a new page frame.
          encoderParams.Param(1) = New EncoderParameter(Encoder.SaveFlag, CLng(EncoderValue.FrameDimensionPage))
          encoderParams.Param(2) = New EncoderParameter(Encoder.Quality, 100)
          FirstBmp.SaveAdd(BMP, encoderParams)
        End If
      End Using
      If Err.Number <> 0 Then
        ClassModule = ""
        WriteLog(Err, ClassModule & IIf(ClassModule <> "", "(", "") & System.Reflection.MethodInfo.GetCurrentMethod().Name & IIf(ClassModule <> "", ")", ""), "")
      End If
    Next
    If FirstBmp IsNot Nothing Then
      ' Only added frames need the closing Flush; a single page is complete after Save (Mono's
      ' libgdiplus implements neither SaveAdd call).
      If ImgPages.GetUpperBound(0) > ImgPages.GetLowerBound(0) Then
        Using FlushParams As New EncoderParameters(1)
          FlushParams.Param(0) = New EncoderParameter(Encoder.SaveFlag, CLng(EncoderValue.Flush))
          FirstBmp.SaveAdd(FlushParams)
        End Using
      End If
      ' Disposing the first bitmap releases the file.
      FirstBmp.Dispose()
    End If
    encoderParams.Dispose()
    ' From here errors no longer go to SaveFailed; the baseline string is rebuilt as in
    ' CheckChanges.
    On Error Resume Next
    oChange = ""
    For i As Integer = ImgPages.GetLowerBound(0) To ImgPages.GetUpperBound(0)
      oChange = oChange & IIf(oChange <> "", "~", "") & _
                          ImzaBitmap(i).PageIndex & ";" & _
                          ImzaBitmap(i).Left & ";" & _
                          ImzaBitmap(i).Top & ";" & _
                          ImzaBitmap(i).Width & ";" & _
                          ImzaBitmap(i).Height
    Next
    ' Stores the saved state so CheckChanges returns True until placements change again.
    Me.Tag = oChange
    CreateMultipageTIF = ""
    Exit Function
' On failure, the error is logged, resources are disposed, Tag keeps its old value, and
' Err.Description is returned for BtnSave_Click to display.
SaveFailed:
    ClassModule = ""
    WriteLog(Err, ClassModule & IIf(ClassModule <> "", "(", "") & System.Reflection.MethodInfo.GetCurrentMethod().Name & IIf(ClassModule <> "", ")", ""), "")
    If FirstBmp IsNot Nothing Then FirstBmp.Dispose()
    encoderParams.Dispose()
    CreateMultipageTIF = Err.Description
  End Function

  Private Sub BtnPath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnPath.Click
    On Error Resume Next
    ' Opens Windows Explorer with the saved file selected; any failure is ignored.
    Shell("explorer /select, """ & TxtPath.Text & """", AppWinStyle.NormalFocus)
  End Sub

  ''' <summary>
  ''' Marks the page's placement as deleted by setting every field to -1, then paints the whole page
  ''' image over the panel to erase the signature. Val turns the menu Tag back into the page index.
  ''' </summary>
  Private Sub Mn_Delete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Mn_Delete.Click
    ImzaBitmap(Val(Me.Mn_Delete.Tag)).PageIndex = -1
    ImzaBitmap(Val(Me.Mn_Delete.Tag)).Width = -1
    ImzaBitmap(Val(Me.Mn_Delete.Tag)).Height = -1
    ImzaBitmap(Val(Me.Mn_Delete.Tag)).Left = -1
    ImzaBitmap(Val(Me.Mn_Delete.Tag)).Top = -1
    Using g As Graphics = ImgPages(Val(Me.Mn_Delete.Tag)).CreateGraphics()
      g.InterpolationMode = InterpolationMode.HighQualityBicubic
      g.SmoothingMode = SmoothingMode.HighQuality
      g.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
      g.DrawImage(ImgPages(Val(Me.Mn_Delete.Tag)).BackgroundImage, 0, 0, ImgPages(Val(Me.Mn_Delete.Tag)).BackgroundImage.Width, ImgPages(Val(Me.Mn_Delete.Tag)).BackgroundImage.Height)
    End Using
    If Err.Number <> 0 Then
      Dim ClassModule As Object = ""
      WriteLog(Err, ClassModule & IIf(ClassModule <> "", "(", "") & System.Reflection.MethodInfo.GetCurrentMethod().Name & IIf(ClassModule <> "", ")", ""), "")
    End If
    ' Resets the Tag so no page is marked for deletion.
    Me.Mn_Delete.Tag = -1
  End Sub

  ''' <summary>
  ''' Parses "page;x;y" from the menu Tag and places the signature at its original size, centred on
  ''' the click point. Example: click (300,200) with a 200x80 signature gives left 200 and top 160.
  ''' It then draws it at once through Page_Paint.
  ''' </summary>
  Private Sub Mn_AddImza_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Mn_AddImza.Click
    Dim DX As Object = Val(Split(Me.Mn_AddImza.Tag, ";")(0))
    ImzaBitmap(DX).PageIndex = DX
    ImzaBitmap(DX).Width = ImzaOriginalBitmap.Width
    ImzaBitmap(DX).Height = ImzaOriginalBitmap.Height
    ImzaBitmap(DX).Left = CInt(CSng(Split(Me.Mn_AddImza.Tag, ";")(1)) - (ImzaOriginalBitmap.Width / 2))
    ImzaBitmap(DX).Top = CInt(CSng(Split(Me.Mn_AddImza.Tag, ";")(2)) - (ImzaOriginalBitmap.Height / 2))
    Using g As Graphics = ImgPages(DX).CreateGraphics()
      Page_Paint(ImgPages(DX), New PaintEventArgs(g, ImgPages(DX).ClientRectangle))
    End Using
    ' Clears the pending add position.
    Me.Mn_AddImza.Tag = "-1"
  End Sub

  ''' <summary>
  ''' Stretches the path box to the form's width minus a 10-pixel margin and keeps the path button
  ''' inside its right end, 1 pixel below its top.
  ''' </summary>
  Private Sub ToolStrip2_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStrip2.Resize
    TxtPath.Width = Me.ClientSize.Width - TxtPath.Left - 10
    BtnPath.Left = TxtPath.Left + TxtPath.Width - BtnPath.Width - 1
    BtnPath.Top = TxtPath.Top + 1
  End Sub
End Class
