' Lays out and paints the callout panels held in the TipPanel array, each with a wrapped message
' from its Tag and one or more triangular pointers. On each Paint the handler finds which panel is
' painting. It then sizes that panel from its measured text and moves it beside a specific form
' control or beside other tip panels. Next it builds a chamfered outline, keeps a copy in TipPath
' and installs the outline as the panel's window Region, then strokes a blue border and draws the
' text. The shared NoLoad flag lets only one panel's paint run at a time, and several cases read
' the current geometry of panels 0, 2, 4, 5 and 9, so those panels' own paints decide where the
' dependent ones land.
Imports Spire.Pdf
Imports System.Data.SQLite
Imports System.Management
Imports System.Data.OleDb
Imports Elreto.ClsMain.Temel
Imports Elreto.ClsMain
Imports OpenQA.Selenium.Interactions
Imports OpenQA.Selenium
Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices
Partial Public Class MainFrm
    Inherits Form

    ''' <summary>
    ''' Shared Paint handler for every tip panel. The panel's index in TipPanel chooses the size,
    ''' position and outline rules, and each branch repeats the same sequence: measure the text, set
    ''' the bounds, build the path, replace the region, stroke, draw the text, then dispose what was
    ''' replaced.
    ''' </summary>
    Private Sub TipPanel_Paint(sender As Object, e As PaintEventArgs)
        ' With On Error Resume Next, any failing statement is skipped and the next one runs. Each
        ' branch therefore always reaches its final NoLoad = False, but a failure partway through
        ' can leave a panel with new bounds and its old shape.
        On Error Resume Next
        Dim Pnl As Panel = sender
        ' IndexOf returns -1 for a panel that is not in TipPanel, so no Case matches and nothing
        ' is drawn. The same index also selects the TipPath slot that holds this panel's shape.
        Dim i As Integer = Array.IndexOf(TipPanel, Pnl)
        Select Case i
            Case 0
                ' NoLoad is shared by all panels. While any branch is running, every other
                ' tip-panel paint that arrives returns at once without drawing, and the flag is
                ' cleared only on the branch's last line.
                If NoLoad = True Then Exit Sub
                NoLoad = True
                ' The current path and region are kept so they can be disposed once their
                ' replacements are installed further down.
                Dim OldPath = TipPath(i)
                Dim OldRegion = TipPanel(i).Region
                ' The panel's font is copied with a regular style so the text is measured and
                ' drawn the same way whatever style the panel carries; this font is disposed at
                ' the end of the branch.
                Dim F As New Font(TipPanel(i).Font.Name, TipPanel(i).Font.Size, FontStyle.Regular)
                ' R is the length in pixels of the diagonal cut at each corner of the callout
                ' body; the corners are straight chamfers, not arcs.
                Dim R = 10
                ' The wrap width comes from the width the panel has on entry, which is 20 less for
                ' 10 pixels of margin on each side. The width assigned a few lines below is used
                ' for measuring on the next paint. An empty Tag measures as zero height, giving a
                ' 40-pixel-high panel.
                Dim A As Size = TextRenderer.MeasureText(TipPanel(i).Tag, F, New Size(TipPanel(i).Width - 20, 0), TextFormatFlags.WordBreak)
                Dim H = A.Height
                ' The panel spans from txtTC's left edge to btnGüncelle's right edge plus 10. For
                ' example, txtTC.Left 20 and a button ending at 420 give a width of 410.
                TipPanel(i).Width = btnGüncelle.Left + btnGüncelle.Width - txtTC.Left + 10
                ' The extra 40 pixels are a 20-pixel strip on top for the pointers plus 10 above
                ' and 10 below the text. For example, H = 45 gives Height 85, with the body from
                ' y=20 to y=84 and the text from y=30 to y=75.
                TipPanel(i).Height = H + 40
                ' Adding the parent's offset expresses txtTC's position one container level up.
                ' The panel then starts 50 pixels to the right of the box and overlaps its bottom
                ' by 5 pixels, so the pointer tips touch it.
                TipPanel(i).Left = txtTC.Parent.Left + txtTC.Left + 50
                TipPanel(i).Top = txtTC.Parent.Top + txtTC.Top + txtTC.Height - 5
                ' Anti-aliasing and high-quality settings smooth the diagonal chamfers and pointer
                ' edges of the stroked outline.
                e.Graphics.SmoothingMode = SmoothingMode.AntiAlias
                e.Graphics.CompositingQuality = CompositingQuality.HighQuality
                e.Graphics.InterpolationMode = InterpolationMode.HighQualityBicubic
                e.Graphics.PixelOffsetMode = PixelOffsetMode.HighQuality
                ' The whole surface is filled with BackColor first, because everything inside the
                ' region is painted by this handler.
                e.Graphics.Clear(TipPanel(i).BackColor)
                Dim P1 As New Drawing2D.GraphicsPath
                P1.StartFigure()
                ' The figure starts on the left side 30 pixels down and cuts diagonally to (R,
                ' 20), where the top edge begins at the base of the pointer strip.
                P1.AddLine(0, R + 20, R, 20)
                P1.AddLine(R, 20, 15, 20)
                ' Four pointers rise from the top edge, each 20 wide and 20 high with its apex at
                ' y=0. The apexes are at x=25, 101, 187 and 254, so the panel needs to be at least
                ' about 275 wide for all four to sit before the right chamfer.
                P1.AddLine(15, 20, 25, 0)
                P1.AddLine(25, 0, 35, 20)
                P1.AddLine(35, 20, 91, 20)
                P1.AddLine(91, 20, 101, 0)
                P1.AddLine(101, 0, 111, 20)
                P1.AddLine(111, 20, 177, 20)
                P1.AddLine(177, 20, 187, 0)
                P1.AddLine(187, 0, 197, 20)
                P1.AddLine(197, 20, 244, 20)
                P1.AddLine(244, 20, 254, 0)
                P1.AddLine(254, 0, 264, 20)
                ' After the last pointer, the top edge runs to the start of the top-right chamfer,
                ' 10 pixels in from the right edge.
                P1.AddLine(264, 20, TipPanel(i).Width - R - 1, 20)
                P1.AddLine(TipPanel(i).Width - R - 1, 20, TipPanel(i).Width - 1, R + 20)
                ' This segment starts at y=R rather than at R+20. GraphicsPath.AddLine joins it to
                ' the previous end point with a segment up the same right edge, so the outline
                ' goes over that edge above the body before running down it.
                P1.AddLine(TipPanel(i).Width - 1, R, TipPanel(i).Width - 1, TipPanel(i).Height - R - 1)
                P1.AddLine(TipPanel(i).Width - 1, TipPanel(i).Height - R - 1, TipPanel(i).Width - R - 1, TipPanel(i).Height - 1)
                P1.AddLine(TipPanel(i).Width - R - 1, TipPanel(i).Height - 1, R, TipPanel(i).Height - 1)
                ' The bottom-left chamfer and the left side return to y=R. CloseFigure then adds
                ' the closing segment back to the starting point at (0, R+20).
                P1.AddLine(R, TipPanel(i).Height - 1, 0, TipPanel(i).Height - R - 1)
                P1.AddLine(0, TipPanel(i).Height - R - 1, 0, R)
                P1.CloseFigure()
                ' The nonzero (winding) rule fills overlapping or retraced parts of the figure as
                ' solid, so the region has no holes where segments cross.
                P1.FillMode = FillMode.Winding
                ' Flatten turns any curves into straight segments; the region and the stored copy
                ' are built from this all-line form.
                P1.Flatten()
                ' A separate copy is stored so that P1 can be outlined and then disposed below.
                ' TipPath(i) holds the shape as it was before the outline call, the same shape
                ' used for the region.
                TipPath(i) = P1.Clone
                ' The window region clips everything painted afterward to the callout's shape.
                ' Because the 4-pixel pen is centred on the outline, the outer half of the stroke
                ' falls outside the region and about 2 pixels of blue stay visible.
                TipPanel(i).Region = New Region(P1)
                ' Reflection reads GraphicsPath's private nativePath field to get the GDI+ handle,
                ' which HandleRef ties to P1 so the path stays alive during the native call. If
                ' the field is not found, the resulting error is passed over and drawing continues
                ' with P1 unchanged.
                Dim gdipPath As HandleRef = New HandleRef(P1, P1.GetType().GetField("nativePath", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(P1))
                ' GDI+'s GdipWindingModeOutline replaces P1's figures in place with the boundary
                ' of their winding-mode fill, using no transform (IntPtr.Zero) and a flatness of
                ' 0.25. The stroke below then follows only the outer edge, not segments that were
                ' retraced.
                GdipWindingModeOutline(gdipPath, IntPtr.Zero, 0.25)
                ' A 4-pixel solid blue pen with round end caps strokes the outline, centred on the
                ' path.
                Using P As New Pen(Color.Blue, 4) With {.EndCap = Drawing2D.LineCap.Round, .Alignment = Drawing2D.PenAlignment.Center, .DashStyle = Drawing2D.DashStyle.Solid}
                    With P
                        .DashStyle = Drawing2D.DashStyle.Solid
                        e.Graphics.DrawPath(P, P1)
                    End With
                End Using
                ' The text box starts at (10, 30), below the 20-pixel pointer strip plus 10 of
                ' padding, and is as wide as the measuring width. Passing BackColor paints the
                ' text background in the panel's colour.
                TextRenderer.DrawText(e.Graphics, TipPanel(i).Tag, F, New Rectangle(10, 30, TipPanel(i).Width - 20, H), TipPanel(i).ForeColor, TipPanel(i).BackColor, TextFormatFlags.WordBreak Or TextFormatFlags.VerticalCenter)
                ' P1 and the temporary font belong to this call alone and are released here; the
                ' stored clone and the region keep the shape.
                P1.Dispose()
                F.Dispose()
                ' The identity checks stop the code from disposing the object now in use. If the
                ' clone or the Region assignment failed and was skipped, TipPath(i) or Region
                ' still refers to the old object, which is then kept.
                If OldPath IsNot Nothing AndAlso OldPath IsNot TipPath(i) Then OldPath.Dispose()
                If OldRegion IsNot Nothing AndAlso OldRegion IsNot TipPanel(i).Region Then OldRegion.Dispose()
                ' Clearing the flag lets the next tip-panel paint run.
                NoLoad = False
            ' Panel 1 is a fixed 200-pixel callout with one pointer centred on its top edge,
            ' placed under btnTümGüncelle.
            Case 1
                If NoLoad = True Then Exit Sub
                NoLoad = True
                Dim OldPath = TipPath(i)
                Dim OldRegion = TipPanel(i).Region
                Dim F As New Font(TipPanel(i).Font.Name, TipPanel(i).Font.Size, FontStyle.Regular)
                Dim R = 10
                Dim A As Size = TextRenderer.MeasureText(TipPanel(i).Tag, F, New Size(TipPanel(i).Width - 20, 0), TextFormatFlags.WordBreak)
                Dim H = A.Height
                ' The fixed width takes effect for measuring from the next paint onward, since the
                ' measurement above used the width on entry.
                TipPanel(i).Width = 200
                TipPanel(i).Height = H + 40
                ' The panel's left edge lines up with btnTümGüncelle, and its top overlaps the
                ' button's bottom by 5 pixels.
                TipPanel(i).Left = btnTümGüncelle.Parent.Left + btnTümGüncelle.Left
                TipPanel(i).Top = btnTümGüncelle.Parent.Top + btnTümGüncelle.Top + btnTümGüncelle.Height - 5
                e.Graphics.SmoothingMode = SmoothingMode.AntiAlias
                e.Graphics.CompositingQuality = CompositingQuality.HighQuality
                e.Graphics.InterpolationMode = InterpolationMode.HighQualityBicubic
                e.Graphics.PixelOffsetMode = PixelOffsetMode.HighQuality
                e.Graphics.Clear(TipPanel(i).BackColor)
                Dim P1 As New Drawing2D.GraphicsPath
                P1.StartFigure()
                P1.AddLine(0, R + 20, R, 20)
                ' CInt(Width / 2) puts the pointer at the horizontal centre. With a width of 200
                ' the base runs from x=90 to x=110 and the apex is at (100, 0).
                P1.AddLine(R, 20, CInt(TipPanel(i).Width / 2) - 10, 20)
                P1.AddLine(CInt(TipPanel(i).Width / 2) - 10, 20, CInt(TipPanel(i).Width / 2), 0)
                P1.AddLine(CInt(TipPanel(i).Width / 2), 0, CInt(TipPanel(i).Width / 2) + 10, 20)
                P1.AddLine(CInt(TipPanel(i).Width / 2) + 10, 20, TipPanel(i).Width - R - 1, 20)
                P1.AddLine(TipPanel(i).Width - R - 1, 20, TipPanel(i).Width - 1, R + 20)
                ' As in panel 0, the right side starts at y=R, so AddLine first joins up that edge
                ' from R+20.
                P1.AddLine(TipPanel(i).Width - 1, R, TipPanel(i).Width - 1, TipPanel(i).Height - R - 1)
                P1.AddLine(TipPanel(i).Width - 1, TipPanel(i).Height - R - 1, TipPanel(i).Width - R - 1, TipPanel(i).Height - 1)
                P1.AddLine(TipPanel(i).Width - R - 1, TipPanel(i).Height - 1, R, TipPanel(i).Height - 1)
                P1.AddLine(R, TipPanel(i).Height - 1, 0, TipPanel(i).Height - R - 1)
                P1.AddLine(0, TipPanel(i).Height - R - 1, 0, R)
                P1.CloseFigure()
                P1.FillMode = FillMode.Winding
                P1.Flatten()
                TipPath(i) = P1.Clone
                TipPanel(i).Region = New Region(P1)
                Dim gdipPath As HandleRef = New HandleRef(P1, P1.GetType().GetField("nativePath", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(P1))
                GdipWindingModeOutline(gdipPath, IntPtr.Zero, 0.25)
                Using P As New Pen(Color.Blue, 4) With {.EndCap = Drawing2D.LineCap.Round, .Alignment = Drawing2D.PenAlignment.Center, .DashStyle = Drawing2D.DashStyle.Solid}
                    With P
                        .DashStyle = Drawing2D.DashStyle.Solid
                        e.Graphics.DrawPath(P, P1)
                    End With
                End Using
                TextRenderer.DrawText(e.Graphics, TipPanel(i).Tag, F, New Rectangle(10, 30, TipPanel(i).Width - 20, H), TipPanel(i).ForeColor, TipPanel(i).BackColor, TextFormatFlags.WordBreak Or TextFormatFlags.VerticalCenter)
                P1.Dispose()
                F.Dispose()
                If OldPath IsNot Nothing AndAlso OldPath IsNot TipPath(i) Then OldPath.Dispose()
                If OldRegion IsNot Nothing AndAlso OldRegion IsNot TipPanel(i).Region Then OldRegion.Dispose()
                NoLoad = False
            ' Panel 2 sits at the top-left of TabMain and stretches rightward to within 60 pixels
            ' of where panel 0 begins.
            Case 2
                If NoLoad = True Then Exit Sub
                NoLoad = True
                Dim OldPath = TipPath(i)
                Dim OldRegion = TipPanel(i).Region
                Dim F As New Font(TipPanel(i).Font.Name, TipPanel(i).Font.Size, FontStyle.Regular)
                Dim R = 10
                Dim A As Size = TextRenderer.MeasureText(TipPanel(i).Tag, F, New Size(TipPanel(i).Width - 20, 0), TextFormatFlags.WordBreak)
                Dim H = A.Height
                ' The width uses panel 0's current Left and this panel's Left as it stands before
                ' the reassignment below. Panel 0 must already be placed for this to settle; for
                ' example, panel 0 at Left 500 and this panel at 40 give a width of 400.
                TipPanel(i).Width = TipPanel(0).Left - TipPanel(i).Left - 60
                TipPanel(i).Height = H + 40
                ' The panel sits 5 pixels in from TabMain's left and 15 pixels below its top, in
                ' the coordinates of TabMain's parent's container.
                TipPanel(i).Left = TabMain.Parent.Left + TabMain.Left + 5
                TipPanel(i).Top = TabMain.Parent.Top + TabMain.Top + 15
                e.Graphics.SmoothingMode = SmoothingMode.AntiAlias
                e.Graphics.CompositingQuality = CompositingQuality.HighQuality
                e.Graphics.InterpolationMode = InterpolationMode.HighQualityBicubic
                e.Graphics.PixelOffsetMode = PixelOffsetMode.HighQuality
                e.Graphics.Clear(TipPanel(i).BackColor)
                Dim P1 As New Drawing2D.GraphicsPath
                P1.StartFigure()
                P1.AddLine(0, R + 20, R, 20)
                ' The single pointer sits 20 to 40 pixels right of centre. With a width of 400 its
                ' base spans x=220 to x=240 and its apex is at (230, 0).
                P1.AddLine(R, 20, CInt(TipPanel(i).Width / 2) + 20, 20)
                P1.AddLine(CInt(TipPanel(i).Width / 2) + 20, 20, CInt(TipPanel(i).Width / 2) + 30, 0)
                P1.AddLine(CInt(TipPanel(i).Width / 2) + 30, 0, CInt(TipPanel(i).Width / 2) + 40, 20)
                P1.AddLine(CInt(TipPanel(i).Width / 2) + 40, 20, TipPanel(i).Width - R - 1, 20)
                P1.AddLine(TipPanel(i).Width - R - 1, 20, TipPanel(i).Width - 1, R + 20)
                P1.AddLine(TipPanel(i).Width - 1, R, TipPanel(i).Width - 1, TipPanel(i).Height - R - 1)
                P1.AddLine(TipPanel(i).Width - 1, TipPanel(i).Height - R - 1, TipPanel(i).Width - R - 1, TipPanel(i).Height - 1)
                P1.AddLine(TipPanel(i).Width - R - 1, TipPanel(i).Height - 1, R, TipPanel(i).Height - 1)
                P1.AddLine(R, TipPanel(i).Height - 1, 0, TipPanel(i).Height - R - 1)
                P1.AddLine(0, TipPanel(i).Height - R - 1, 0, R)
                P1.CloseFigure()
                P1.FillMode = FillMode.Winding
                P1.Flatten()
                TipPath(i) = P1.Clone
                TipPanel(i).Region = New Region(P1)
                Dim gdipPath As HandleRef = New HandleRef(P1, P1.GetType().GetField("nativePath", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(P1))
                GdipWindingModeOutline(gdipPath, IntPtr.Zero, 0.25)
                Using P As New Pen(Color.Blue, 4) With {.EndCap = Drawing2D.LineCap.Round, .Alignment = Drawing2D.PenAlignment.Center, .DashStyle = Drawing2D.DashStyle.Solid}
                    With P
                        .DashStyle = Drawing2D.DashStyle.Solid
                        e.Graphics.DrawPath(P, P1)
                    End With
                End Using
                TextRenderer.DrawText(e.Graphics, TipPanel(i).Tag, F, New Rectangle(10, 30, TipPanel(i).Width - 20, H), TipPanel(i).ForeColor, TipPanel(i).BackColor, TextFormatFlags.WordBreak Or TextFormatFlags.VerticalCenter)
                P1.Dispose()
                F.Dispose()
                If OldPath IsNot Nothing AndAlso OldPath IsNot TipPath(i) Then OldPath.Dispose()
                If OldRegion IsNot Nothing AndAlso OldRegion IsNot TipPanel(i).Region Then OldRegion.Dispose()
                NoLoad = False
            ' Panel 3 is placed directly right of panel 2 at the same top. Its body starts below
            ' panel 0, and a tall, narrow pointer near its left edge reaches up past panel 0's
            ' bottom.
            Case 3
                If NoLoad = True Then Exit Sub
                NoLoad = True
                Dim OldPath = TipPath(i)
                Dim OldRegion = TipPanel(i).Region
                Dim F As New Font(TipPanel(i).Font.Name, TipPanel(i).Font.Size, FontStyle.Regular)
                Dim R = 10
                Dim A As Size = TextRenderer.MeasureText(TipPanel(i).Tag, F, New Size(TipPanel(i).Width - 20, 0), TextFormatFlags.WordBreak)
                Dim H = A.Height
                ' The width makes the right edge line up with panel 0's right edge. It uses this
                ' panel's Left before the reassignment below.
                TipPanel(i).Width = TipPanel(0).Left + TipPanel(0).Width - TipPanel(i).Left
                ' Let D = TipPanel(0).Height - (TipPanel(2).Top - TipPanel(0).Top) + 10, which is
                ' how far panel 0 extends below panel 2's top, plus 10. With panel 0 at Top 100
                ' and Height 85 and panel 2 at Top 110, D = 85 - 10 + 10 = 85, so Height = H +
                ' 115.
                TipPanel(i).Height = H + 30 + (TipPanel(0).Height - (TipPanel(2).Top - TipPanel(0).Top) + 10)
                ' The panel starts 5 pixels right of panel 2 with the same top, so y=D inside it
                ' lies 10 pixels below panel 0's bottom.
                TipPanel(i).Left = TipPanel(2).Left + TipPanel(2).Width + 5
                TipPanel(i).Top = TipPanel(2).Top
                e.Graphics.SmoothingMode = SmoothingMode.AntiAlias
                e.Graphics.CompositingQuality = CompositingQuality.HighQuality
                e.Graphics.InterpolationMode = InterpolationMode.HighQualityBicubic
                e.Graphics.PixelOffsetMode = PixelOffsetMode.HighQuality
                e.Graphics.Clear(TipPanel(i).BackColor)
                Dim P1 As New Drawing2D.GraphicsPath
                P1.StartFigure()
                ' The body's top-left chamfer is built at y=D instead of y=20, so everything above
                ' D except the pointer column falls outside the region.
                P1.AddLine(0, R + (TipPanel(0).Height - (TipPanel(2).Top - TipPanel(0).Top) + 10), R, TipPanel(0).Height - (TipPanel(2).Top - TipPanel(0).Top) + 10)
                P1.AddLine(R, TipPanel(0).Height - (TipPanel(2).Top - TipPanel(0).Top) + 10, 15, TipPanel(0).Height - (TipPanel(2).Top - TipPanel(0).Top) + 10)
                ' This AddLine starts back at (R, D), so it is joined from (15, D). The figure
                ' then rises along x=R to y=20, forming the left wall of a 20-pixel-wide column.
                P1.AddLine(R, TipPanel(0).Height - (TipPanel(2).Top - TipPanel(0).Top) + 10, R, 20)
                ' The column ends in a pointer with its apex at (20, 0) and comes back down at
                ' x=30. In the example, the column spans y=85 up to y=20 between x=10 and x=30.
                P1.AddLine(R, 20, R + 10, 0)
                P1.AddLine(R + 10, 0, R + 20, 20)
                P1.AddLine(R + 20, 20, R + 20, TipPanel(0).Height - (TipPanel(2).Top - TipPanel(0).Top) + 10)
                ' AddLine joins from (30, D) to the top-right chamfer start, which forms the rest
                ' of the body's top edge at y=D.
                P1.AddLine(TipPanel(i).Width - R - 1, TipPanel(0).Height - (TipPanel(2).Top - TipPanel(0).Top) + 10, TipPanel(i).Width - 1, R + (TipPanel(0).Height - (TipPanel(2).Top - TipPanel(0).Top) + 10))
                ' The right side again starts at y=R, so the joining segment runs up the right
                ' edge above the body before the side runs down. That part has no area and lies
                ' outside the filled shape.
                P1.AddLine(TipPanel(i).Width - 1, R, TipPanel(i).Width - 1, TipPanel(i).Height - R - 1)
                P1.AddLine(TipPanel(i).Width - 1, TipPanel(i).Height - R - 1, TipPanel(i).Width - R - 1, TipPanel(i).Height - 1)
                P1.AddLine(TipPanel(i).Width - R - 1, TipPanel(i).Height - 1, R, TipPanel(i).Height - 1)
                P1.AddLine(R, TipPanel(i).Height - 1, 0, TipPanel(i).Height - R - 1)
                ' The left side returns to the chamfer start at (0, R+D), where CloseFigure ends
                ' the figure.
                P1.AddLine(0, TipPanel(i).Height - R - 1, 0, R + (TipPanel(0).Height - (TipPanel(2).Top - TipPanel(0).Top) + 10))
                P1.CloseFigure()
                P1.FillMode = FillMode.Winding
                P1.Flatten()
                TipPath(i) = P1.Clone
                TipPanel(i).Region = New Region(P1)
                Dim gdipPath As HandleRef = New HandleRef(P1, P1.GetType().GetField("nativePath", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(P1))
                GdipWindingModeOutline(gdipPath, IntPtr.Zero, 0.25)
                Using P As New Pen(Color.Blue, 4) With {.EndCap = Drawing2D.LineCap.Round, .Alignment = Drawing2D.PenAlignment.Center, .DashStyle = Drawing2D.DashStyle.Solid}
                    With P
                        .DashStyle = Drawing2D.DashStyle.Solid
                        e.Graphics.DrawPath(P, P1)
                    End With
                End Using
                ' The text starts 10 pixels below the body's top edge at y=D. With D=85 the text
                ' box begins at y=95.
                TextRenderer.DrawText(e.Graphics, TipPanel(i).Tag, F, New Rectangle(10, 10 + (TipPanel(0).Height - (TipPanel(2).Top - TipPanel(0).Top) + 10), TipPanel(i).Width - 20, H), TipPanel(i).ForeColor, TipPanel(i).BackColor, TextFormatFlags.WordBreak Or TextFormatFlags.VerticalCenter)
                P1.Dispose()
                F.Dispose()
                If OldPath IsNot Nothing AndAlso OldPath IsNot TipPath(i) Then OldPath.Dispose()
                If OldRegion IsNot Nothing AndAlso OldRegion IsNot TipPanel(i).Region Then OldRegion.Dispose()
                NoLoad = False
            ' Panel 4 sits above TabDetay with its pointer on the bottom edge near the right,
            ' pointing down.
            Case 4
                If NoLoad = True Then Exit Sub
                NoLoad = True
                Dim OldPath = TipPath(i)
                Dim OldRegion = TipPanel(i).Region
                Dim F As New Font(TipPanel(i).Font.Name, TipPanel(i).Font.Size, FontStyle.Regular)
                Dim R = 10
                Dim A As Size = TextRenderer.MeasureText(TipPanel(i).Tag, F, New Size(TipPanel(i).Width - 20, 0), TextFormatFlags.WordBreak)
                Dim H = A.Height
                ' The fixed 200-pixel width becomes the measuring width from the next paint
                ' onward.
                TipPanel(i).Width = 200
                TipPanel(i).Height = H + 40
                ' The panel starts 100 pixels left of TabDetay. Its top is chosen so its bottom
                ' lies 10 pixels below the tab's top, which means the pointer tip overlaps the tab
                ' by 10 pixels.
                TipPanel(i).Left = TabDetay.Parent.Left + TabDetay.Left - 100
                TipPanel(i).Top = TabDetay.Parent.Top + TabDetay.Top - TipPanel(i).Height + 10
                e.Graphics.SmoothingMode = SmoothingMode.AntiAlias
                e.Graphics.CompositingQuality = CompositingQuality.HighQuality
                e.Graphics.InterpolationMode = InterpolationMode.HighQualityBicubic
                e.Graphics.PixelOffsetMode = PixelOffsetMode.HighQuality
                e.Graphics.Clear(TipPanel(i).BackColor)
                Dim P1 As New Drawing2D.GraphicsPath
                P1.StartFigure()
                ' With the pointer on the bottom, the body's top edge is at y=0 and its bottom
                ' edge at Height - 21. The lowest 20 pixels hold the pointer.
                P1.AddLine(0, R, R, 0)
                P1.AddLine(R, 0, TipPanel(i).Width - R - 1, 0)
                P1.AddLine(TipPanel(i).Width - R - 1, 0, TipPanel(i).Width - 1, R)
                P1.AddLine(TipPanel(i).Width - 1, R, TipPanel(i).Width - 1, TipPanel(i).Height - 20 - R - 1)
                P1.AddLine(TipPanel(i).Width - 1, TipPanel(i).Height - 20 - R - 1, TipPanel(i).Width - R - 1, TipPanel(i).Height - 20 - 1)
                ' The downward pointer's base runs from W-R-1 to W-R-21. With a width of 200 that
                ' is x=189 to x=169, with the apex at (179, Height - 1).
                P1.AddLine(TipPanel(i).Width - R - 1, TipPanel(i).Height - 20 - 1, TipPanel(i).Width - R - 1 - 10, TipPanel(i).Height - 1)
                P1.AddLine(TipPanel(i).Width - R - 1 - 10, TipPanel(i).Height - 1, TipPanel(i).Width - R - 1 - 20, TipPanel(i).Height - 20 - 1)
                P1.AddLine(TipPanel(i).Width - R - 1 - 20, TipPanel(i).Height - 20 - 1, R, TipPanel(i).Height - 20 - 1)
                P1.AddLine(R, TipPanel(i).Height - 20 - 1, 0, TipPanel(i).Height - R - 20 - 1)
                P1.AddLine(0, TipPanel(i).Height - R - 20 - 1, 0, R)
                P1.CloseFigure()
                P1.FillMode = FillMode.Winding
                P1.Flatten()
                TipPath(i) = P1.Clone
                TipPanel(i).Region = New Region(P1)
                Dim gdipPath As HandleRef = New HandleRef(P1, P1.GetType().GetField("nativePath", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(P1))
                GdipWindingModeOutline(gdipPath, IntPtr.Zero, 0.25)
                Using P As New Pen(Color.Blue, 4) With {.EndCap = Drawing2D.LineCap.Round, .Alignment = Drawing2D.PenAlignment.Center, .DashStyle = Drawing2D.DashStyle.Solid}
                    With P
                        .DashStyle = Drawing2D.DashStyle.Solid
                        e.Graphics.DrawPath(P, P1)
                    End With
                End Using
                ' The text starts at (10, 10), since there is no pointer strip above it. With
                ' Height = H + 40, the body leaves 10 pixels below the text before the 20-pixel
                ' pointer strip.
                TextRenderer.DrawText(e.Graphics, TipPanel(i).Tag, F, New Rectangle(10, 10, TipPanel(i).Width - 20, H), TipPanel(i).ForeColor, TipPanel(i).BackColor, TextFormatFlags.WordBreak Or TextFormatFlags.VerticalCenter)
                P1.Dispose()
                F.Dispose()
                If OldPath IsNot Nothing AndAlso OldPath IsNot TipPath(i) Then OldPath.Dispose()
                If OldRegion IsNot Nothing AndAlso OldRegion IsNot TipPanel(i).Region Then OldRegion.Dispose()
                NoLoad = False
            ' Panel 5 has the same downward-pointing shape as panel 4, but its pointer is near the
            ' left, and it sits just right of panel 4.
            Case 5
                If NoLoad = True Then Exit Sub
                NoLoad = True
                Dim OldPath = TipPath(i)
                Dim OldRegion = TipPanel(i).Region
                Dim F As New Font(TipPanel(i).Font.Name, TipPanel(i).Font.Size, FontStyle.Regular)
                Dim R = 10
                Dim A As Size = TextRenderer.MeasureText(TipPanel(i).Tag, F, New Size(TipPanel(i).Width - 20, 0), TextFormatFlags.WordBreak)
                Dim H = A.Height
                TipPanel(i).Width = 200
                TipPanel(i).Height = H + 40
                ' The panel starts 10 pixels past panel 4's right edge, using panel 4's bounds as
                ' last laid out.
                TipPanel(i).Left = TipPanel(4).Left + TipPanel(4).Width + 10
                ' The same Top rule as panel 4 puts both panels' bottom edges 10 pixels below
                ' TabDetay's top, even when their text heights differ.
                TipPanel(i).Top = TabDetay.Parent.Top + TabDetay.Top - TipPanel(i).Height + 10
                e.Graphics.SmoothingMode = SmoothingMode.AntiAlias
                e.Graphics.CompositingQuality = CompositingQuality.HighQuality
                e.Graphics.InterpolationMode = InterpolationMode.HighQualityBicubic
                e.Graphics.PixelOffsetMode = PixelOffsetMode.HighQuality
                e.Graphics.Clear(TipPanel(i).BackColor)
                Dim P1 As New Drawing2D.GraphicsPath
                P1.StartFigure()
                P1.AddLine(0, R, R, 0)
                P1.AddLine(R, 0, TipPanel(i).Width - R - 1, 0)
                P1.AddLine(TipPanel(i).Width - R - 1, 0, TipPanel(i).Width - 1, R)
                P1.AddLine(TipPanel(i).Width - 1, R, TipPanel(i).Width - 1, TipPanel(i).Height - 20 - R - 1)
                P1.AddLine(TipPanel(i).Width - 1, TipPanel(i).Height - 20 - R - 1, TipPanel(i).Width - R - 1, TipPanel(i).Height - 20 - 1)
                ' The pointer's base spans x=30 to x=10 and its apex is at (20, Height - 1), near
                ' the left end of the body.
                P1.AddLine(TipPanel(i).Width - R - 1, TipPanel(i).Height - 20 - 1, R + 20, TipPanel(i).Height - 20 - 1)
                P1.AddLine(R + 20, TipPanel(i).Height - 20 - 1, R + 10, TipPanel(i).Height - 1)
                P1.AddLine(R + 10, TipPanel(i).Height - 1, R, TipPanel(i).Height - 20 - 1)
                P1.AddLine(R, TipPanel(i).Height - 20 - 1, 0, TipPanel(i).Height - R - 20 - 1)
                P1.AddLine(0, TipPanel(i).Height - R - 20 - 1, 0, R)
                P1.CloseFigure()
                P1.FillMode = FillMode.Winding
                P1.Flatten()
                TipPath(i) = P1.Clone
                TipPanel(i).Region = New Region(P1)
                Dim gdipPath As HandleRef = New HandleRef(P1, P1.GetType().GetField("nativePath", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(P1))
                GdipWindingModeOutline(gdipPath, IntPtr.Zero, 0.25)
                Using P As New Pen(Color.Blue, 4) With {.EndCap = Drawing2D.LineCap.Round, .Alignment = Drawing2D.PenAlignment.Center, .DashStyle = Drawing2D.DashStyle.Solid}
                    With P
                        .DashStyle = Drawing2D.DashStyle.Solid
                        e.Graphics.DrawPath(P, P1)
                    End With
                End Using
                TextRenderer.DrawText(e.Graphics, TipPanel(i).Tag, F, New Rectangle(10, 10, TipPanel(i).Width - 20, H), TipPanel(i).ForeColor, TipPanel(i).BackColor, TextFormatFlags.WordBreak Or TextFormatFlags.VerticalCenter)
                P1.Dispose()
                F.Dispose()
                If OldPath IsNot Nothing AndAlso OldPath IsNot TipPath(i) Then OldPath.Dispose()
                If OldRegion IsNot Nothing AndAlso OldRegion IsNot TipPanel(i).Region Then OldRegion.Dispose()
                NoLoad = False
            ' Panel 6 uses panel 4's right-side downward pointer and sits above BtnRaporMetni.
            Case 6
                If NoLoad = True Then Exit Sub
                NoLoad = True
                Dim OldPath = TipPath(i)
                Dim OldRegion = TipPanel(i).Region
                Dim F As New Font(TipPanel(i).Font.Name, TipPanel(i).Font.Size, FontStyle.Regular)
                Dim R = 10
                Dim A As Size = TextRenderer.MeasureText(TipPanel(i).Tag, F, New Size(TipPanel(i).Width - 20, 0), TextFormatFlags.WordBreak)
                Dim H = A.Height
                TipPanel(i).Width = 200
                TipPanel(i).Height = H + 40
                ' BtnRaporMetni's position is summed through Genel, TabDetay and TabDetay's parent
                ' to bring it into the outer coordinates. The panel then starts 150 pixels left of
                ' the button, so a 200-wide panel's pointer apex at x=179 lands 29 pixels right of
                ' the button's left edge.
                TipPanel(i).Left = TabDetay.Parent.Left + TabDetay.Left + Genel.Left + BtnRaporMetni.Left - 150
                ' The bottom edge, and with it the pointer tip, ends 10 pixels below the button's
                ' top.
                TipPanel(i).Top = TabDetay.Parent.Top + TabDetay.Top + Genel.Top + BtnRaporMetni.Top - TipPanel(i).Height + 10
                e.Graphics.SmoothingMode = SmoothingMode.AntiAlias
                e.Graphics.CompositingQuality = CompositingQuality.HighQuality
                e.Graphics.InterpolationMode = InterpolationMode.HighQualityBicubic
                e.Graphics.PixelOffsetMode = PixelOffsetMode.HighQuality
                e.Graphics.Clear(TipPanel(i).BackColor)
                Dim P1 As New Drawing2D.GraphicsPath
                P1.StartFigure()
                P1.AddLine(0, R, R, 0)
                P1.AddLine(R, 0, TipPanel(i).Width - R - 1, 0)
                P1.AddLine(TipPanel(i).Width - R - 1, 0, TipPanel(i).Width - 1, R)
                P1.AddLine(TipPanel(i).Width - 1, R, TipPanel(i).Width - 1, TipPanel(i).Height - 20 - R - 1)
                P1.AddLine(TipPanel(i).Width - 1, TipPanel(i).Height - 20 - R - 1, TipPanel(i).Width - R - 1, TipPanel(i).Height - 20 - 1)
                ' The pointer is built exactly as in panel 4, with its apex 20 pixels in from the
                ' right edge.
                P1.AddLine(TipPanel(i).Width - R - 1, TipPanel(i).Height - 20 - 1, TipPanel(i).Width - R - 1 - 10, TipPanel(i).Height - 1)
                P1.AddLine(TipPanel(i).Width - R - 1 - 10, TipPanel(i).Height - 1, TipPanel(i).Width - R - 1 - 20, TipPanel(i).Height - 20 - 1)
                P1.AddLine(TipPanel(i).Width - R - 1 - 20, TipPanel(i).Height - 20 - 1, R, TipPanel(i).Height - 20 - 1)
                P1.AddLine(R, TipPanel(i).Height - 20 - 1, 0, TipPanel(i).Height - R - 20 - 1)
                P1.AddLine(0, TipPanel(i).Height - R - 20 - 1, 0, R)
                P1.CloseFigure()
                P1.FillMode = FillMode.Winding
                P1.Flatten()
                TipPath(i) = P1.Clone
                TipPanel(i).Region = New Region(P1)
                Dim gdipPath As HandleRef = New HandleRef(P1, P1.GetType().GetField("nativePath", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(P1))
                GdipWindingModeOutline(gdipPath, IntPtr.Zero, 0.25)
                Using P As New Pen(Color.Blue, 4) With {.EndCap = Drawing2D.LineCap.Round, .Alignment = Drawing2D.PenAlignment.Center, .DashStyle = Drawing2D.DashStyle.Solid}
                    With P
                        .DashStyle = Drawing2D.DashStyle.Solid
                        e.Graphics.DrawPath(P, P1)
                    End With
                End Using
                TextRenderer.DrawText(e.Graphics, TipPanel(i).Tag, F, New Rectangle(10, 10, TipPanel(i).Width - 20, H), TipPanel(i).ForeColor, TipPanel(i).BackColor, TextFormatFlags.WordBreak Or TextFormatFlags.VerticalCenter)
                P1.Dispose()
                F.Dispose()
                If OldPath IsNot Nothing AndAlso OldPath IsNot TipPath(i) Then OldPath.Dispose()
                If OldRegion IsNot Nothing AndAlso OldRegion IsNot TipPanel(i).Region Then OldRegion.Dispose()
                NoLoad = False
            ' Panel 7 hangs below BtnGelen with a tall pointer column near its right side, using
            ' the same D offset as panel 3.
            Case 7
                If NoLoad = True Then Exit Sub
                NoLoad = True
                Dim OldPath = TipPath(i)
                Dim OldRegion = TipPanel(i).Region
                Dim F As New Font(TipPanel(i).Font.Name, TipPanel(i).Font.Size, FontStyle.Regular)
                Dim R = 10
                Dim A As Size = TextRenderer.MeasureText(TipPanel(i).Tag, F, New Size(TipPanel(i).Width - 20, 0), TextFormatFlags.WordBreak)
                Dim H = A.Height
                TipPanel(i).Width = 200
                ' The height reserves H + 30 plus panel 9's current height. The shape's top edge
                ' and the text start use D, which comes from panels 0 and 2.
                TipPanel(i).Height = H + 30 + TipPanel(9).Height
                ' The panel starts 125 pixels left of BtnGelen, so the pointer apex at x=170 lands
                ' 45 pixels right of the button's left edge; its top overlaps the button's bottom
                ' by 5 pixels.
                TipPanel(i).Left = BtnGelen.Parent.Left + BtnGelen.Left - 125
                TipPanel(i).Top = BtnGelen.Parent.Top + BtnGelen.Top + BtnGelen.Height - 5
                e.Graphics.SmoothingMode = SmoothingMode.AntiAlias
                e.Graphics.CompositingQuality = CompositingQuality.HighQuality
                e.Graphics.InterpolationMode = InterpolationMode.HighQualityBicubic
                e.Graphics.PixelOffsetMode = PixelOffsetMode.HighQuality
                e.Graphics.Clear(TipPanel(i).BackColor)
                Dim P1 As New Drawing2D.GraphicsPath
                P1.StartFigure()
                ' As in panel 3, the body's top-left chamfer is at y=D.
                P1.AddLine(0, R + (TipPanel(0).Height - (TipPanel(2).Top - TipPanel(0).Top) + 10), R, TipPanel(0).Height - (TipPanel(2).Top - TipPanel(0).Top) + 10)
                P1.AddLine(R, TipPanel(0).Height - (TipPanel(2).Top - TipPanel(0).Top) + 10, 150, TipPanel(0).Height - (TipPanel(2).Top - TipPanel(0).Top) + 10)
                ' This AddLine starts at x=160 while the previous one ended at x=150, so AddLine
                ' joins them along y=D before the column rises at x=160.
                P1.AddLine(R + 150, TipPanel(0).Height - (TipPanel(2).Top - TipPanel(0).Top) + 10, R + 150, 20)
                ' The column's pointer has its apex at (170, 0) and comes back down at x=180. With
                ' a width of 200, the body's top edge continues from x=180 to the chamfer at
                ' x=189.
                P1.AddLine(R + 150, 20, R + 150 + 10, 0)
                P1.AddLine(R + 150 + 10, 0, R + 150 + 20, 20)
                P1.AddLine(R + 150 + 20, 20, R + 150 + 20, TipPanel(0).Height - (TipPanel(2).Top - TipPanel(0).Top) + 10)
                P1.AddLine(TipPanel(i).Width - R - 1, TipPanel(0).Height - (TipPanel(2).Top - TipPanel(0).Top) + 10, TipPanel(i).Width - 1, R + (TipPanel(0).Height - (TipPanel(2).Top - TipPanel(0).Top) + 10))
                P1.AddLine(TipPanel(i).Width - 1, R, TipPanel(i).Width - 1, TipPanel(i).Height - R - 1)
                P1.AddLine(TipPanel(i).Width - 1, TipPanel(i).Height - R - 1, TipPanel(i).Width - R - 1, TipPanel(i).Height - 1)
                P1.AddLine(TipPanel(i).Width - R - 1, TipPanel(i).Height - 1, R, TipPanel(i).Height - 1)
                P1.AddLine(R, TipPanel(i).Height - 1, 0, TipPanel(i).Height - R - 1)
                P1.AddLine(0, TipPanel(i).Height - R - 1, 0, R + (TipPanel(0).Height - (TipPanel(2).Top - TipPanel(0).Top) + 10))
                P1.CloseFigure()
                P1.FillMode = FillMode.Winding
                P1.Flatten()
                TipPath(i) = P1.Clone
                TipPanel(i).Region = New Region(P1)
                Dim gdipPath As HandleRef = New HandleRef(P1, P1.GetType().GetField("nativePath", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(P1))
                GdipWindingModeOutline(gdipPath, IntPtr.Zero, 0.25)
                Using P As New Pen(Color.Blue, 4) With {.EndCap = Drawing2D.LineCap.Round, .Alignment = Drawing2D.PenAlignment.Center, .DashStyle = Drawing2D.DashStyle.Solid}
                    With P
                        .DashStyle = Drawing2D.DashStyle.Solid
                        e.Graphics.DrawPath(P, P1)
                    End With
                End Using
                ' The text begins 10 pixels below the body's top edge at y=D, as in panel 3.
                TextRenderer.DrawText(e.Graphics, TipPanel(i).Tag, F, New Rectangle(10, 10 + (TipPanel(0).Height - (TipPanel(2).Top - TipPanel(0).Top) + 10), TipPanel(i).Width - 20, H), TipPanel(i).ForeColor, TipPanel(i).BackColor, TextFormatFlags.WordBreak Or TextFormatFlags.VerticalCenter)
                P1.Dispose()
                F.Dispose()
                If OldPath IsNot Nothing AndAlso OldPath IsNot TipPath(i) Then OldPath.Dispose()
                If OldRegion IsNot Nothing AndAlso OldRegion IsNot TipPanel(i).Region Then OldRegion.Dispose()
                NoLoad = False
            ' Panel 8 is a wide 800-pixel callout above the status strip, with its downward
            ' pointer near the left.
            Case 8
                If NoLoad = True Then Exit Sub
                NoLoad = True
                Dim OldPath = TipPath(i)
                Dim OldRegion = TipPanel(i).Region
                Dim F As New Font(TipPanel(i).Font.Name, TipPanel(i).Font.Size, FontStyle.Regular)
                Dim R = 10
                Dim A As Size = TextRenderer.MeasureText(TipPanel(i).Tag, F, New Size(TipPanel(i).Width - 20, 0), TextFormatFlags.WordBreak)
                Dim H = A.Height
                TipPanel(i).Width = 800
                TipPanel(i).Height = H + 40
                ' The panel starts 10 pixels right of panel 2, so panel 2 needs to be placed
                ' first.
                TipPanel(i).Left = TipPanel(2).Left + 10
                ' The bottom edge ends 10 pixels below StatusStrip1's top, so the pointer tip
                ' overlaps the strip.
                TipPanel(i).Top = StatusStrip1.Top - TipPanel(i).Height + 10
                e.Graphics.SmoothingMode = SmoothingMode.AntiAlias
                e.Graphics.CompositingQuality = CompositingQuality.HighQuality
                e.Graphics.InterpolationMode = InterpolationMode.HighQualityBicubic
                e.Graphics.PixelOffsetMode = PixelOffsetMode.HighQuality
                e.Graphics.Clear(TipPanel(i).BackColor)
                Dim P1 As New Drawing2D.GraphicsPath
                P1.StartFigure()
                P1.AddLine(0, R, R, 0)
                P1.AddLine(R, 0, TipPanel(i).Width - R - 1, 0)
                P1.AddLine(TipPanel(i).Width - R - 1, 0, TipPanel(i).Width - 1, R)
                P1.AddLine(TipPanel(i).Width - 1, R, TipPanel(i).Width - 1, TipPanel(i).Height - 20 - R - 1)
                P1.AddLine(TipPanel(i).Width - 1, TipPanel(i).Height - 20 - R - 1, TipPanel(i).Width - R - 1, TipPanel(i).Height - 20 - 1)
                ' The bottom pointer sits at x=10 to x=30 with its apex at (20, Height - 1), the
                ' same as panel 5.
                P1.AddLine(TipPanel(i).Width - R - 1, TipPanel(i).Height - 20 - 1, R + 20, TipPanel(i).Height - 20 - 1)
                P1.AddLine(R + 20, TipPanel(i).Height - 20 - 1, R + 10, TipPanel(i).Height - 1)
                P1.AddLine(R + 10, TipPanel(i).Height - 1, R, TipPanel(i).Height - 20 - 1)
                P1.AddLine(R, TipPanel(i).Height - 20 - 1, 0, TipPanel(i).Height - R - 20 - 1)
                P1.AddLine(0, TipPanel(i).Height - R - 20 - 1, 0, R)
                P1.CloseFigure()
                P1.FillMode = FillMode.Winding
                P1.Flatten()
                TipPath(i) = P1.Clone
                TipPanel(i).Region = New Region(P1)
                Dim gdipPath As HandleRef = New HandleRef(P1, P1.GetType().GetField("nativePath", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(P1))
                GdipWindingModeOutline(gdipPath, IntPtr.Zero, 0.25)
                Using P As New Pen(Color.Blue, 4) With {.EndCap = Drawing2D.LineCap.Round, .Alignment = Drawing2D.PenAlignment.Center, .DashStyle = Drawing2D.DashStyle.Solid}
                    With P
                        .DashStyle = Drawing2D.DashStyle.Solid
                        e.Graphics.DrawPath(P, P1)
                    End With
                End Using
                TextRenderer.DrawText(e.Graphics, TipPanel(i).Tag, F, New Rectangle(10, 10, TipPanel(i).Width - 20, H), TipPanel(i).ForeColor, TipPanel(i).BackColor, TextFormatFlags.WordBreak Or TextFormatFlags.VerticalCenter)
                P1.Dispose()
                F.Dispose()
                If OldPath IsNot Nothing AndAlso OldPath IsNot TipPath(i) Then OldPath.Dispose()
                If OldRegion IsNot Nothing AndAlso OldRegion IsNot TipPanel(i).Region Then OldRegion.Dispose()
                NoLoad = False
            ' Panel 9 hangs below BtnBilgilerim with a single top pointer placed right of centre.
            Case 9
                If NoLoad = True Then Exit Sub
                NoLoad = True
                Dim OldPath = TipPath(i)
                Dim OldRegion = TipPanel(i).Region
                Dim F As New Font(TipPanel(i).Font.Name, TipPanel(i).Font.Size, FontStyle.Regular)
                Dim R = 10
                Dim A As Size = TextRenderer.MeasureText(TipPanel(i).Tag, F, New Size(TipPanel(i).Width - 20, 0), TextFormatFlags.WordBreak)
                Dim H = A.Height
                TipPanel(i).Width = 200
                TipPanel(i).Height = H + 40
                ' The panel starts 125 pixels left of BtnBilgilerim and overlaps the button's
                ' bottom by 5 pixels.
                TipPanel(i).Left = BtnBilgilerim.Parent.Left + BtnBilgilerim.Left - 125
                TipPanel(i).Top = BtnBilgilerim.Parent.Top + BtnBilgilerim.Top + BtnBilgilerim.Height - 5
                e.Graphics.SmoothingMode = SmoothingMode.AntiAlias
                e.Graphics.CompositingQuality = CompositingQuality.HighQuality
                e.Graphics.InterpolationMode = InterpolationMode.HighQualityBicubic
                e.Graphics.PixelOffsetMode = PixelOffsetMode.HighQuality
                e.Graphics.Clear(TipPanel(i).BackColor)
                Dim P1 As New Drawing2D.GraphicsPath
                P1.StartFigure()
                P1.AddLine(0, R + 20, R, 20)
                ' The top edge first runs to W/2 + 20. The next AddLine starts at W/2 + 50, so a
                ' joining segment covers the gap along y=20. With a width of 200, the edge reaches
                ' x=150, the pointer's apex is at (160, 0) and its base ends at x=170, so the tip
                ' lands 35 pixels right of the button's left edge.
                P1.AddLine(R, 20, CInt(TipPanel(i).Width / 2) + 20, 20)
                P1.AddLine(CInt(TipPanel(i).Width / 2) + 50, 20, CInt(TipPanel(i).Width / 2) + 60, 0)
                P1.AddLine(CInt(TipPanel(i).Width / 2) + 60, 0, CInt(TipPanel(i).Width / 2) + 70, 20)
                P1.AddLine(CInt(TipPanel(i).Width / 2) + 70, 20, TipPanel(i).Width - R - 1, 20)
                P1.AddLine(TipPanel(i).Width - R - 1, 20, TipPanel(i).Width - 1, R + 20)
                P1.AddLine(TipPanel(i).Width - 1, R, TipPanel(i).Width - 1, TipPanel(i).Height - R - 1)
                P1.AddLine(TipPanel(i).Width - 1, TipPanel(i).Height - R - 1, TipPanel(i).Width - R - 1, TipPanel(i).Height - 1)
                P1.AddLine(TipPanel(i).Width - R - 1, TipPanel(i).Height - 1, R, TipPanel(i).Height - 1)
                P1.AddLine(R, TipPanel(i).Height - 1, 0, TipPanel(i).Height - R - 1)
                P1.AddLine(0, TipPanel(i).Height - R - 1, 0, R)
                P1.CloseFigure()
                P1.FillMode = FillMode.Winding
                P1.Flatten()
                TipPath(i) = P1.Clone
                TipPanel(i).Region = New Region(P1)
                Dim gdipPath As HandleRef = New HandleRef(P1, P1.GetType().GetField("nativePath", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(P1))
                GdipWindingModeOutline(gdipPath, IntPtr.Zero, 0.25)
                Using P As New Pen(Color.Blue, 4) With {.EndCap = Drawing2D.LineCap.Round, .Alignment = Drawing2D.PenAlignment.Center, .DashStyle = Drawing2D.DashStyle.Solid}
                    With P
                        .DashStyle = Drawing2D.DashStyle.Solid
                        e.Graphics.DrawPath(P, P1)
                    End With
                End Using
                ' The text sits below the pointer strip at y=30, as in panel 0.
                TextRenderer.DrawText(e.Graphics, TipPanel(i).Tag, F, New Rectangle(10, 30, TipPanel(i).Width - 20, H), TipPanel(i).ForeColor, TipPanel(i).BackColor, TextFormatFlags.WordBreak Or TextFormatFlags.VerticalCenter)
                P1.Dispose()
                F.Dispose()
                If OldPath IsNot Nothing AndAlso OldPath IsNot TipPath(i) Then OldPath.Dispose()
                If OldRegion IsNot Nothing AndAlso OldRegion IsNot TipPanel(i).Region Then OldRegion.Dispose()
                NoLoad = False
            ' Panel 10 continues the row from panels 4 and 5, with a downward pointer near the
            ' left and placed above PanelBilgi.
            Case 10
                If NoLoad = True Then Exit Sub
                NoLoad = True
                Dim OldPath = TipPath(i)
                Dim OldRegion = TipPanel(i).Region
                Dim F As New Font(TipPanel(i).Font.Name, TipPanel(i).Font.Size, FontStyle.Regular)
                Dim R = 10
                Dim A As Size = TextRenderer.MeasureText(TipPanel(i).Tag, F, New Size(TipPanel(i).Width - 20, 0), TextFormatFlags.WordBreak)
                Dim H = A.Height
                TipPanel(i).Width = 200
                TipPanel(i).Height = H + 40
                ' The panel starts 10 pixels past panel 5's right edge, so panels 4 and 5 need to
                ' be placed before it settles.
                TipPanel(i).Left = TipPanel(5).Left + TipPanel(5).Width + 10
                ' Only the Top values of PanelBilgi and its two parents are added, so the bottom
                ' edge ends 10 pixels below PanelBilgi's top in the outer coordinates.
                TipPanel(i).Top = PanelBilgi.Parent.Parent.Top + PanelBilgi.Parent.Top + PanelBilgi.Top - TipPanel(i).Height + 10
                e.Graphics.SmoothingMode = SmoothingMode.AntiAlias
                e.Graphics.CompositingQuality = CompositingQuality.HighQuality
                e.Graphics.InterpolationMode = InterpolationMode.HighQualityBicubic
                e.Graphics.PixelOffsetMode = PixelOffsetMode.HighQuality
                e.Graphics.Clear(TipPanel(i).BackColor)
                Dim P1 As New Drawing2D.GraphicsPath
                P1.StartFigure()
                P1.AddLine(0, R, R, 0)
                P1.AddLine(R, 0, TipPanel(i).Width - R - 1, 0)
                P1.AddLine(TipPanel(i).Width - R - 1, 0, TipPanel(i).Width - 1, R)
                P1.AddLine(TipPanel(i).Width - 1, R, TipPanel(i).Width - 1, TipPanel(i).Height - 20 - R - 1)
                P1.AddLine(TipPanel(i).Width - 1, TipPanel(i).Height - 20 - R - 1, TipPanel(i).Width - R - 1, TipPanel(i).Height - 20 - 1)
                ' The pointer geometry matches panel 5, with the apex at (20, Height - 1).
                P1.AddLine(TipPanel(i).Width - R - 1, TipPanel(i).Height - 20 - 1, R + 20, TipPanel(i).Height - 20 - 1)
                P1.AddLine(R + 20, TipPanel(i).Height - 20 - 1, R + 10, TipPanel(i).Height - 1)
                P1.AddLine(R + 10, TipPanel(i).Height - 1, R, TipPanel(i).Height - 20 - 1)
                P1.AddLine(R, TipPanel(i).Height - 20 - 1, 0, TipPanel(i).Height - R - 20 - 1)
                P1.AddLine(0, TipPanel(i).Height - R - 20 - 1, 0, R)
                P1.CloseFigure()
                P1.FillMode = FillMode.Winding
                P1.Flatten()
                TipPath(i) = P1.Clone
                TipPanel(i).Region = New Region(P1)
                Dim gdipPath As HandleRef = New HandleRef(P1, P1.GetType().GetField("nativePath", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(P1))
                GdipWindingModeOutline(gdipPath, IntPtr.Zero, 0.25)
                Using P As New Pen(Color.Blue, 4) With {.EndCap = Drawing2D.LineCap.Round, .Alignment = Drawing2D.PenAlignment.Center, .DashStyle = Drawing2D.DashStyle.Solid}
                    With P
                        .DashStyle = Drawing2D.DashStyle.Solid
                        e.Graphics.DrawPath(P, P1)
                    End With
                End Using
                TextRenderer.DrawText(e.Graphics, TipPanel(i).Tag, F, New Rectangle(10, 10, TipPanel(i).Width - 20, H), TipPanel(i).ForeColor, TipPanel(i).BackColor, TextFormatFlags.WordBreak Or TextFormatFlags.VerticalCenter)
                P1.Dispose()
                F.Dispose()
                If OldPath IsNot Nothing AndAlso OldPath IsNot TipPath(i) Then OldPath.Dispose()
                If OldRegion IsNot Nothing AndAlso OldRegion IsNot TipPanel(i).Region Then OldRegion.Dispose()
                NoLoad = False
            ' Panel 11 sits to the left of LblKod, with a flag-shaped pointer on its right side
            ' pointing right.
            Case 11
                If NoLoad = True Then Exit Sub
                NoLoad = True
                Dim OldPath = TipPath(i)
                Dim OldRegion = TipPanel(i).Region
                Dim F As New Font(TipPanel(i).Font.Name, TipPanel(i).Font.Size, FontStyle.Regular)
                Dim R = 10
                ' The wrap width is 50 less than the width: 20 for the pointer strip on the right
                ' plus margins. The text box below uses the same width.
                Dim A As Size = TextRenderer.MeasureText(TipPanel(i).Tag, F, New Size(TipPanel(i).Width - 50, 0), TextFormatFlags.WordBreak)
                Dim H = A.Height
                TipPanel(i).Width = 400
                ' Without a top or bottom pointer strip, 20 pixels gives 10 of padding above and
                ' below the text.
                TipPanel(i).Height = H + 20
                ' The panel's right edge lies 5 pixels past LblKod's left edge, so the pointer tip
                ' at x = W - 1 overlaps the label.
                TipPanel(i).Left = LblKod.Parent.Left + LblKod.Left - TipPanel(i).Width + 5
                ' The panel starts 5 pixels above LblKod, so the flat top of the pointer at y=R
                ' lines up 5 pixels below the label's top.
                TipPanel(i).Top = LblKod.Parent.Top + LblKod.Top - 5
                e.Graphics.SmoothingMode = SmoothingMode.AntiAlias
                e.Graphics.CompositingQuality = CompositingQuality.HighQuality
                e.Graphics.InterpolationMode = InterpolationMode.HighQualityBicubic
                e.Graphics.PixelOffsetMode = PixelOffsetMode.HighQuality
                e.Graphics.Clear(TipPanel(i).BackColor)
                Dim P1 As New Drawing2D.GraphicsPath
                P1.StartFigure()
                P1.AddLine(0, R, R, 0)
                ' The body occupies x=0 to W-21. With a width of 400, its top edge runs to x=369
                ' and its chamfer drops to (379, 10).
                P1.AddLine(R, 0, TipPanel(i).Width - R - 20 - 1, 0)
                P1.AddLine(TipPanel(i).Width - R - 20 - 1, 0, TipPanel(i).Width - 20 - 1, R)
                ' The pointer goes straight out to the tip at (399, 10), then cuts back diagonally
                ' to (379, 30). This makes a right-angled triangle whose top is level with the end
                ' of the chamfer.
                P1.AddLine(TipPanel(i).Width - 20 - 1, R, TipPanel(i).Width - 1, R)
                P1.AddLine(TipPanel(i).Width - 1, R, TipPanel(i).Width - 20 - 1, R + 20)
                ' The body's right side continues down from the pointer's lower end at x = W - 21.
                P1.AddLine(TipPanel(i).Width - 20 - 1, R + 20, TipPanel(i).Width - 20 - 1, TipPanel(i).Height - R - 1)
                P1.AddLine(TipPanel(i).Width - 20 - 1, TipPanel(i).Height - R - 1, TipPanel(i).Width - R - 20 - 1, TipPanel(i).Height - 1)
                P1.AddLine(TipPanel(i).Width - R - 20 - 1, TipPanel(i).Height - 1, R, TipPanel(i).Height - 1)
                P1.AddLine(R, TipPanel(i).Height - 1, 0, TipPanel(i).Height - R - 1)
                P1.AddLine(0, TipPanel(i).Height - R - 1, 0, R)
                P1.CloseFigure()
                P1.FillMode = FillMode.Winding
                P1.Flatten()
                TipPath(i) = P1.Clone
                TipPanel(i).Region = New Region(P1)
                Dim gdipPath As HandleRef = New HandleRef(P1, P1.GetType().GetField("nativePath", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(P1))
                GdipWindingModeOutline(gdipPath, IntPtr.Zero, 0.25)
                Using P As New Pen(Color.Blue, 4) With {.EndCap = Drawing2D.LineCap.Round, .Alignment = Drawing2D.PenAlignment.Center, .DashStyle = Drawing2D.DashStyle.Solid}
                    With P
                        .DashStyle = Drawing2D.DashStyle.Solid
                        e.Graphics.DrawPath(P, P1)
                    End With
                End Using
                ' The text box is W - 50 wide, keeping the text clear of the 20-pixel pointer
                ' strip.
                TextRenderer.DrawText(e.Graphics, TipPanel(i).Tag, F, New Rectangle(10, 10, TipPanel(i).Width - 50, H), TipPanel(i).ForeColor, TipPanel(i).BackColor, TextFormatFlags.WordBreak Or TextFormatFlags.VerticalCenter)
                P1.Dispose()
                F.Dispose()
                If OldPath IsNot Nothing AndAlso OldPath IsNot TipPath(i) Then OldPath.Dispose()
                If OldRegion IsNot Nothing AndAlso OldRegion IsNot TipPanel(i).Region Then OldRegion.Dispose()
                NoLoad = False
            ' Panel 12 hangs below chkManual with a single pointer near the left of its top edge.
            Case 12
                If NoLoad = True Then Exit Sub
                NoLoad = True
                Dim OldPath = TipPath(i)
                Dim OldRegion = TipPanel(i).Region
                Dim F As New Font(TipPanel(i).Font.Name, TipPanel(i).Font.Size, FontStyle.Regular)
                Dim R = 10
                ' This panel wraps at 40 less than its width, which is narrower than the 20-pixel
                ' margin used when the text is drawn below.
                Dim A As Size = TextRenderer.MeasureText(TipPanel(i).Tag, F, New Size(TipPanel(i).Width - 40, 0), TextFormatFlags.WordBreak)
                Dim H = A.Height
                TipPanel(i).Width = 400
                TipPanel(i).Height = H + 40
                ' The panel starts 10 pixels right of chkManual and overlaps its bottom by 5
                ' pixels, so the pointer apex at x=25 lands 35 pixels right of the box's left
                ' edge.
                TipPanel(i).Left = chkManual.Parent.Left + chkManual.Left + 10
                TipPanel(i).Top = chkManual.Parent.Top + chkManual.Top + chkManual.Height - 5
                e.Graphics.SmoothingMode = SmoothingMode.AntiAlias
                e.Graphics.CompositingQuality = CompositingQuality.HighQuality
                e.Graphics.InterpolationMode = InterpolationMode.HighQualityBicubic
                e.Graphics.PixelOffsetMode = PixelOffsetMode.HighQuality
                e.Graphics.Clear(TipPanel(i).BackColor)
                Dim P1 As New Drawing2D.GraphicsPath
                P1.StartFigure()
                P1.AddLine(0, R + 20, R, 20)
                ' This AddLine starts at x=15 while the chamfer ended at x=10, so AddLine joins
                ' them along y=20. The pointer's apex is at (25, 0), as with the first pointer of
                ' panel 0.
                P1.AddLine(15, 20, 25, 0)
                P1.AddLine(25, 0, 35, 20)
                P1.AddLine(35, 20, TipPanel(i).Width - R - 1, 20)
                P1.AddLine(TipPanel(i).Width - R - 1, 20, TipPanel(i).Width - 1, R + 20)
                P1.AddLine(TipPanel(i).Width - 1, R, TipPanel(i).Width - 1, TipPanel(i).Height - R - 1)
                P1.AddLine(TipPanel(i).Width - 1, TipPanel(i).Height - R - 1, TipPanel(i).Width - R - 1, TipPanel(i).Height - 1)
                P1.AddLine(TipPanel(i).Width - R - 1, TipPanel(i).Height - 1, R, TipPanel(i).Height - 1)
                P1.AddLine(R, TipPanel(i).Height - 1, 0, TipPanel(i).Height - R - 1)
                P1.AddLine(0, TipPanel(i).Height - R - 1, 0, R)
                P1.CloseFigure()
                P1.FillMode = FillMode.Winding
                P1.Flatten()
                TipPath(i) = P1.Clone
                TipPanel(i).Region = New Region(P1)
                Dim gdipPath As HandleRef = New HandleRef(P1, P1.GetType().GetField("nativePath", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(P1))
                GdipWindingModeOutline(gdipPath, IntPtr.Zero, 0.25)
                Using P As New Pen(Color.Blue, 4) With {.EndCap = Drawing2D.LineCap.Round, .Alignment = Drawing2D.PenAlignment.Center, .DashStyle = Drawing2D.DashStyle.Solid}
                    With P
                        .DashStyle = Drawing2D.DashStyle.Solid
                        e.Graphics.DrawPath(P, P1)
                    End With
                End Using
                TextRenderer.DrawText(e.Graphics, TipPanel(i).Tag, F, New Rectangle(10, 30, TipPanel(i).Width - 20, H), TipPanel(i).ForeColor, TipPanel(i).BackColor, TextFormatFlags.WordBreak Or TextFormatFlags.VerticalCenter)
                P1.Dispose()
                F.Dispose()
                If OldPath IsNot Nothing AndAlso OldPath IsNot TipPath(i) Then OldPath.Dispose()
                If OldRegion IsNot Nothing AndAlso OldRegion IsNot TipPanel(i).Region Then OldRegion.Dispose()
                NoLoad = False
            ' Panel 13 is centred on the form and has no pointer; it shows its text larger and in
            ' bold.
            Case 13
                If NoLoad = True Then Exit Sub
                NoLoad = True
                Dim OldPath = TipPath(i)
                Dim OldRegion = TipPanel(i).Region
                ' The font is 2 points larger and bold, and the wrap measure uses 40 less than the
                ' width.
                Dim F As New Font(TipPanel(i).Font.Name, TipPanel(i).Font.Size + 2, FontStyle.Bold)
                Dim R = 10
                Dim A As Size = TextRenderer.MeasureText(TipPanel(i).Tag, F, New Size(TipPanel(i).Width - 40, 0), TextFormatFlags.WordBreak)
                Dim H = A.Height
                TipPanel(i).Width = 400
                TipPanel(i).Height = H + 40
                ' Form.Width and Height are the outer bounds including the border and title bar,
                ' so the centring is relative to the outer size. For example, a 1000 by 700 form
                ' with a 400 by 85 panel gives Left 300 and Top 307.5, which the Integer property
                ' rounds to 308.
                TipPanel(i).Left = Me.Width / 2 - TipPanel(i).Width / 2
                TipPanel(i).Top = Me.Height / 2 - TipPanel(i).Height / 2
                e.Graphics.SmoothingMode = SmoothingMode.AntiAlias
                e.Graphics.CompositingQuality = CompositingQuality.HighQuality
                e.Graphics.InterpolationMode = InterpolationMode.HighQualityBicubic
                e.Graphics.PixelOffsetMode = PixelOffsetMode.HighQuality
                e.Graphics.Clear(TipPanel(i).BackColor)
                Dim P1 As New Drawing2D.GraphicsPath
                P1.StartFigure()
                ' The top edge is flat at y=20. The 20-pixel strip above it is outside the region,
                ' so the visible body runs from y=20 down to the bottom.
                P1.AddLine(0, R + 20, R, 20)
                P1.AddLine(R, 20, TipPanel(i).Width - R - 1, 20)
                P1.AddLine(TipPanel(i).Width - R - 1, 20, TipPanel(i).Width - 1, R + 20)
                P1.AddLine(TipPanel(i).Width - 1, R, TipPanel(i).Width - 1, TipPanel(i).Height - R - 1)
                P1.AddLine(TipPanel(i).Width - 1, TipPanel(i).Height - R - 1, TipPanel(i).Width - R - 1, TipPanel(i).Height - 1)
                P1.AddLine(TipPanel(i).Width - R - 1, TipPanel(i).Height - 1, R, TipPanel(i).Height - 1)
                P1.AddLine(R, TipPanel(i).Height - 1, 0, TipPanel(i).Height - R - 1)
                P1.AddLine(0, TipPanel(i).Height - R - 1, 0, R)
                P1.CloseFigure()
                P1.FillMode = FillMode.Winding
                P1.Flatten()
                TipPath(i) = P1.Clone
                TipPanel(i).Region = New Region(P1)
                Dim gdipPath As HandleRef = New HandleRef(P1, P1.GetType().GetField("nativePath", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(P1))
                GdipWindingModeOutline(gdipPath, IntPtr.Zero, 0.25)
                Using P As New Pen(Color.Blue, 4) With {.EndCap = Drawing2D.LineCap.Round, .Alignment = Drawing2D.PenAlignment.Center, .DashStyle = Drawing2D.DashStyle.Solid}
                    With P
                        .DashStyle = Drawing2D.DashStyle.Solid
                        e.Graphics.DrawPath(P, P1)
                    End With
                End Using
                ' The text is drawn at y=30, below the unused top strip, using the larger bold
                ' font measured above.
                TextRenderer.DrawText(e.Graphics, TipPanel(i).Tag, F, New Rectangle(10, 30, TipPanel(i).Width - 20, H), TipPanel(i).ForeColor, TipPanel(i).BackColor, TextFormatFlags.WordBreak Or TextFormatFlags.VerticalCenter)
                P1.Dispose()
                F.Dispose()
                If OldPath IsNot Nothing AndAlso OldPath IsNot TipPath(i) Then OldPath.Dispose()
                If OldRegion IsNot Nothing AndAlso OldRegion IsNot TipPanel(i).Region Then OldRegion.Dispose()
                NoLoad = False
        End Select
    End Sub
End Class
