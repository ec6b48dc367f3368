' Lets the user load a signature picture, edit it, shrink it to 200 pixels wide and store it as
' BMP bytes in the database. The edit tools are hand panning, rectangle selection and crop, a
' pencil, and color replacement. Every button and mouse handler only records a command in CMD,
' plus the mouse args in MouseEvent, and refreshes the Imzam canvas; Imzam_Paint then carries the
' command out. The edited image lives in iClone, while SizeX, SizeY, SizeW and SizeH say where it
' sits on the canvas at the Percent zoom, and canvas points become image pixels as (point -
' offset) * 100 / Percent. Each finished edit is stored by AddUndo in the Undo slots, which GoUndo
' and GoRedo step through one slot at a time.
#Region " Option & Imports "
Option Explicit On
Option Strict Off
Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.IO
#End Region

Public Class ImzaFrm
#Region " DEĞİŞKENLER "
    ''' <summary>
    ''' One balloon tooltip serves the whole form; the tool handlers reword the tips of LW and LC,
    ''' because the same two controls mean stroke width and color for the pencil but tolerance and
    ''' replacement color for the pick tools.
    ''' </summary>
    Private MyToolTip As New ToolTip With {.IsBalloon = True}
    ''' <summary>
    ''' SizeX, SizeY, SizeW and SizeH are the canvas rectangle the image is drawn into, in canvas
    ''' pixels; SizeX and SizeY go negative when a zoomed image is panned. Resize derives them from
    ''' Percent and iClone, and every mapping from a mouse point to an image pixel subtracts SizeX
    ''' and SizeY first.
    ''' </summary>
    Private SizeX As Int32 = 0
    Private SizeY As Int32 = 0
    Private SizeW As Int32 = 0
    Private SizeH As Int32 = 0
    ''' <summary>
    ''' True while a paint case is drawing with e.Graphics; a paint that begins while it is set
    ''' returns at once instead of drawing over it.
    ''' </summary>
    Private NoLoad As Boolean = False
    ''' <summary>
    ''' Number of history slots; Resize also uses the same value as the margin, in pixels, that
    ''' decides whether the image fits the canvas on an axis.
    ''' </summary>
    Const MaxUndo As Integer = 20
    ''' <summary>
    ''' Declared as slots 0 to MaxUndo, but only slots 1 to MaxUndo ever hold snapshots, and AddUndo
    ''' fills them upward from 1 without gaps.
    ''' </summary>
    Private Undo(MaxUndo) As Image
    ''' <summary>
    ''' Slot of the snapshot now on screen; after ClearUndo it is 1 while that slot is still empty.
    ''' </summary>
    Private UndoRedo As Integer = 1
    ''' <summary>
    ''' The image being edited and shown; the edits in this form never draw into it but replace it
    ''' with a new bitmap each time.
    ''' </summary>
    Public iClone As Image = Nothing
    Private bmpBitmap As Bitmap
    Private CursorBitmap As Bitmap = Nothing
    Private CursorGraphics As Graphics = Nothing
    Private Im As Bitmap = Nothing
    Private GIm As Bitmap = Nothing
    Private Gr As Graphics = Nothing
    Private Grim As Graphics = Nothing
    Private GrButton As MouseButtons = MouseButtons.None
    Private myCursor As Cursor = Nothing
    ''' <summary>
    ''' FirstPoint is where the left button went down and OldPoint the last point handled; (-1,-1)
    ''' means no press is in progress. The selection tool keeps OldPoint at the press point, while
    ''' the hand and pencil tools move it on every step.
    ''' </summary>
    Private FirstPoint As New Point(-1, -1)
    Private NowPoint As New Point(-1, -1)
    Private OldPoint As New Point(-1, -1)
    ''' <summary>
    ''' One of GENERAL, SELECTION, PENCIL, PICKIN or PICKOUT, set by the tool buttons; the empty
    ''' start value matches none of the paint cases, so mouse work does nothing until a tool is
    ''' picked.
    ''' </summary>
    Private ToolType As String = ""
    ''' <summary>
    ''' The selection relative to the image origin plus the zoom it was made at, as
    ''' X|Y|Width|Height|Percent, e.g. 40|20|100|60|200; the draw cases parse it to rebuild
    ''' SelectionRect after any zoom or pan.
    ''' </summary>
    Private SelectionPercent As String = ""
    ''' <summary>
    ''' Selection in canvas pixels; assigning Nothing resets the structure to an empty rectangle,
    ''' and each use tests Width and Height above zero before reading SelectionPercent.
    ''' </summary>
    Private SelectionRect As Rectangle = Nothing
    ''' <summary>
    ''' Command waiting for the next paint; it is cleared or replaced with Resize before Imzam_Paint
    ''' calls itself, so the recursive call does not run the same command again.
    ''' </summary>
    Private CMD As String = ""
    ''' <summary>
    ''' Carries the mouse arguments from the mouse handlers to Imzam_Paint, whose PaintEventArgs
    ''' hold no mouse data; the mouse cases set it back to Nothing when they finish.
    ''' </summary>
    Private MouseEvent As MouseEventArgs = Nothing
#End Region

#Region " ReplaceColor "
    ''' <summary>
    ''' Builds a window of old color plus or minus the tolerance for each of R, G and B, clipped to
    ''' 0..255, and tests every pixel against all three windows; alpha takes no part in the match.
    ''' With _invert False the matching pixels get the new color, with True every other pixel does.
    ''' It works on a clone of _image and returns a clone of that, so the bitmap passed in keeps its
    ''' pixels.
    ''' </summary>
    Public Function ReplaceColor(ByVal _image As Image, ByVal _colorOld As Color, ByVal _colorNew As Color, ByVal _tolerance As Integer, Optional ByVal _invert As Boolean = False, Optional ByVal _X As Integer = -1, Optional ByVal _Y As Integer = -1) As Bitmap
        On Error Resume Next
        '============ Piksellerin aynı rengini değiştir
        '
        ' _image = Bir görüntü
        ' _colorOld = Görüntüye değiştirilecek bir renk
        ' _colorNew = Yeni renk
        ' _tolerance = Tolerans değerleri [değerler 0-255 arasında olmalıdır]
        '             0 - değiştirilecek renk ile aynı rengin pikseli
        '             255 - yüksek renk toleransı pikseli
        ' _invert = Boolean değeri [True - belirtilen renk dışındaki renkleri değiştir
        '                           False - belirtilen renkleri değiştir (varsayılan)]
        ' _X = RECT: sol koordinat
        ' _Y = RECT: üst koordinat

        ' Orduğumuz görseli tanımlayalım
        Dim bmap As Bitmap = _image.Clone
        Dim bmapColor As Color

        ' Kırmızı rengin limitlerini belirleyelim
        ' NOT: _tolerance limitlere uymuyorsa, bir hata alabilirsiniz...
        Dim limitStartR As Integer = Math.Max(_colorOld.R - _tolerance, 0)
        ' Example: _colorOld.R = 200 and _tolerance = 60 give the window 140..255, since the upper
        ' bound 260 is cut down to 255 by Math.Min.
        Dim limitEndR As Integer = Math.Min(_colorOld.R + _tolerance, 255)

        ' Yeşil rengin limitlerini belirleyelim
        ' NOT: _tolerance limitlere uymuyorsa, bir hata alabilirsiniz...
        Dim limitStartG As Integer = Math.Max(_colorOld.G - _tolerance, 0)
        Dim limitEndG As Integer = Math.Min(_colorOld.G + _tolerance, 255)

        ' Mavi rengin limitlerini belirleyelim
        ' NOT: _tolerance limitlere uymuyorsa, bir hata alabilirsiniz...
        Dim limitStartB As Integer = Math.Max(_colorOld.B - _tolerance, 0)
        Dim limitEndB As Integer = Math.Min(_colorOld.B + _tolerance, 255)

        ' Direk rengi değiştir...?
        If _invert = False Then
            ' Evet! Renk değişikliği yap...
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            '
            ' Renk değişikliği, aynı renk, "_colorOld", _bmap üzerine yapılacaktır
            ' ve "_color" belirli renge değiştirilecek...
            '
            'NOT: Kullanıcı AARRGGBB sağlarsa şeffaf bir piksel elde edebilirsiniz...
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~

            For x As Integer = 0 To bmap.Width - 1
                ' The scan runs column by column with one GetPixel and at most one SetPixel per
                ' pixel, so its cost grows with width times height.
                For y As Integer = 0 To bmap.Height - 1
                    bmapColor = bmap.GetPixel(x, y)
                    ' Karşılaştırma yap

                    If bmapColor.R >= limitStartR And _
                       bmapColor.R <= limitEndR And _
                       bmapColor.G >= limitStartG And _
                       bmapColor.G <= limitEndG And _
                       bmapColor.B >= limitStartB And _
                       bmapColor.B <= limitEndB Then
                        ' O halde LIMIT durumuna bakın...

                        ' rengi değiştir...
                        If _colorNew = Color.Transparent Then
                            ' Only a new color equal to Color.Transparent clears the alpha; any
                            ' other new color keeps the pixel's own alpha, so a half-transparent
                            ' pixel stays half-transparent after recoloring.
                            bmap.SetPixel(x, y, Color.FromArgb(0, _colorNew.R, _colorNew.G, _colorNew.B))
                        Else
                            bmap.SetPixel(x, y, Color.FromArgb(bmapColor.A, _colorNew.R, _colorNew.G, _colorNew.B))
                        End If
                    End If

                Next y
            Next x

        Else
            ' Yok! Ancak renk dışındakiler için renk değişikliği yapın (tersi)
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            '
            ' Renk değişikliği, aynı renk, "_colorOld", yabancı renklerin HARİCİ
            ' üzerinde "_bmap" yapılacak ve "_color" belirli bir renge değiştirilir...
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~

            For x As Integer = 0 To bmap.Width - 1
                ' Same windows as the direct branch, but here the pixels inside them are kept:
                ' with old color white and tolerance 30 the window is 225..255, so every pixel
                ' with any channel below 225 takes the new color.
                For y As Integer = 0 To bmap.Height - 1
                    bmapColor = bmap.GetPixel(x, y)
                    ' Karşılaştırma yapın

                    If bmapColor.R >= limitStartR And _
                       bmapColor.R <= limitEndR And _
                       bmapColor.G >= limitStartG And _
                       bmapColor.G <= limitEndG And _
                       bmapColor.B >= limitStartB And _
                       bmapColor.B <= limitEndB Then
                        ' O halde LIMIT durumuna bak...
                        ' HARİCİ - değiştirme

                    Else
                        ' DEĞİL LIMIT durumunda isen...

                        ' Değiştirin...
                        If _colorNew = Color.Transparent Then
                            ' The alpha rule is the same as in the direct branch.
                            bmap.SetPixel(x, y, Color.FromArgb(0, _colorNew.R, _colorNew.G, _colorNew.B))
                        Else
                            bmap.SetPixel(x, y, Color.FromArgb(bmapColor.A, _colorNew.R, _colorNew.G, _colorNew.B))
                        End If

                    End If

                Next y
            Next x

        End If

        Return bmap.Clone
    End Function
#End Region

#Region " Cursor Function "
    ''' <summary>
    ''' Makes the pencil cursor, a filled circle or square in LC's color sized to the stroke as it
    ''' appears on screen, e.g. width 10 at 200% zoom gives a 20-pixel cursor. The shape follows
    ''' whichever of PCircle and PSquare has the FixedSingle border, the marker their click handlers
    ''' set.
    ''' </summary>
    Private Function GetCircleCursor(ByVal iDiameter As Int32) As Cursor
        ' The division yields a Double, and storing it back into the Int32 rounds any fraction:
        ' width 7 at 150% gives 10.5, stored as 10.
        iDiameter = iDiameter / 100 * Percent.Value
        Dim bmp As New Bitmap(iDiameter, iDiameter, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        Using g As Graphics = Graphics.FromImage(bmp)
            g.CompositingQuality = CompositingQuality.HighQuality
            g.SmoothingMode = SmoothingMode.AntiAlias
            g.Clear(Color.Transparent)
            ' If neither shape box has the border, nothing is filled and the cursor comes out
            ' blank.
            If PCircle.BorderStyle = BorderStyle.FixedSingle Then
                g.FillEllipse(New SolidBrush(LC.BackColor), New Rectangle(0, 0, iDiameter, iDiameter))
            ElseIf PSquare.BorderStyle = BorderStyle.FixedSingle Then
                g.FillRectangle(New SolidBrush(LC.BackColor), New Rectangle(0, 0, iDiameter, iDiameter))
            End If
            bmp.MakeTransparent()
        End Using
        ' Err is only read here; when it holds an error, WriteLog gets it together with the method
        ' name, because LogNote is empty and both IIf calls then yield empty strings.
        If Err.Number Then
            Dim LogNote As Object = ""
            WriteLog(Err, LogNote & IIf(LogNote <> "", "(", "") & Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogNote <> "", ")", ""), "")
        End If
        ' GetHicon creates a new icon handle on each call, which is why InitCursor passes the
        ' cursor it replaces to MainFrm.DestroyIcon.
        Return New Cursor(bmp.GetHicon())
    End Function
    ''' <summary>
    ''' Hand-tool cursor: the BtnToolGeneral image drawn into an iDiameter square; InitCursor asks
    ''' for 24 pixels, so, unlike the pencil cursor, it does not change with zoom.
    ''' </summary>
    Private Function GetHandCursor(ByVal iDiameter As Int32) As Cursor
        Dim bmp As New Bitmap(iDiameter, iDiameter, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        Using g As Graphics = Graphics.FromImage(bmp)
            g.CompositingQuality = CompositingQuality.HighQuality
            g.SmoothingMode = SmoothingMode.AntiAlias
            g.Clear(Color.Transparent)
            g.DrawImage(BtnToolGeneral.Image, New Rectangle(0, 0, iDiameter, iDiameter))
            bmp.MakeTransparent()
        End Using
        If Err.Number Then
            Dim LogNote As Object = ""
            WriteLog(Err, LogNote & IIf(LogNote <> "", "(", "") & Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogNote <> "", ")", ""), "")
        End If
        Return New Cursor(bmp.GetHicon())
    End Function
#End Region

#Region " Cursor Init "
    Private Sub InitCursor(Optional ByVal cDefault As Boolean = False)
        On Error Resume Next
        ' The hand and pencil cursors are made from icon handles. The one made last is kept in
        ' myCursor, and the one before it is freed at the end, once the canvas shows another.
        Dim OldCursor As Cursor = myCursor
        ' The default cursor leaves myCursor as it was, so OldCursor is still myCursor and the
        ' check at the end frees nothing.
        If cDefault Then
            Imzam.Cursor = Cursors.Default
        Else
            ' Panel2 is shown only for the pencil and pick tools, and PCircle and PSquare only for
            ' the pencil, whose shape they choose.
            Select Case ToolType
                Case "GENERAL"
                    myCursor = GetHandCursor(24)
                    Imzam.Cursor = myCursor
                    Panel2.Visible = False
                Case "SELECTION"
                    Imzam.Cursor = Cursors.Cross
                    Panel2.Visible = False
                Case "PENCIL"
                    ' Kalem seçildiğinde...
                    myCursor = GetCircleCursor(LW.Value)
                    Imzam.Cursor = myCursor
                    PCircle.Visible = True
                    PSquare.Visible = True
                    Panel2.Visible = True
                Case "PICKIN", "PICKOUT"
                    Imzam.Cursor = Cursors.Hand
                    PCircle.Visible = False
                    PSquare.Visible = False
                    Panel2.Visible = True
            End Select
        End If
        ' The second test keeps a handle that is still held in myCursor, as after the SELECTION or
        ' pick cases, from being passed on.
        If OldCursor IsNot Nothing AndAlso OldCursor IsNot myCursor Then MainFrm.DestroyIcon(CLng(OldCursor.Handle))
    End Sub
#End Region

#Region " Buttons "
    ''' <summary>
    ''' Each of these buttons only sets CMD and refreshes the canvas; the work itself runs in
    ''' Imzam_Paint, which has the Graphics to draw with.
    ''' </summary>
    Private Sub BtnChooseFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnChooseFile.Click
        CMD = "ChooseFile"
        Imzam.Refresh()
    End Sub
    Private Sub BtnRemove_Click(sender As Object, e As EventArgs) Handles BtnRemove.Click
        CMD = "Remove"
        Imzam.Refresh()
    End Sub
    Private Sub BtnClose_Click(sender As Object, e As EventArgs) Handles BtnClose.Click
        Close()
    End Sub
    ''' <summary>
    ''' Unlike the other tools, picking the hand tool keeps the selection, so BtnCrop still works
    ''' after switching to it, until the next press on the canvas clears the selection.
    ''' </summary>
    Private Sub BtnToolGeneral_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnToolGeneral.Click
        On Error Resume Next
        ToolType = "GENERAL"
        BtnToolGeneral.Checked = True
        BtnToolSelect.Checked = False
        BtnToolPencil.Checked = False
        BtnToolPickIn.Checked = False
        BtnToolPickOut.Checked = False
        InitCursor()
    End Sub
    ''' <summary>
    ''' The other tools empty SelectionRect and SelectionPercent together; the draw code parses the
    ''' string whenever the rectangle is non-empty, so the two must stay in step.
    ''' </summary>
    Private Sub BtnToolSelect_Click(sender As Object, e As EventArgs) Handles BtnToolSelect.Click
        On Error Resume Next
        ToolType = "SELECTION"
        SelectionRect = Nothing
        SelectionPercent = ""
        BtnToolGeneral.Checked = False
        BtnToolSelect.Checked = True
        BtnToolPencil.Checked = False
        BtnToolPickIn.Checked = False
        BtnToolPickOut.Checked = False
        InitCursor()
    End Sub
    Private Sub BtnToolPencil_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnToolPencil.Click
        On Error Resume Next
        ' LW and LC serve every tool; for the pencil their tips say they set the stroke width and
        ' color.
        MyToolTip.SetToolTip(LW, "Çizim kalınlığını değiştirebilirsiniz.")
        MyToolTip.SetToolTip(LC, "Çizim rengini değiştirebilirsiniz. Arka planı şeffaf yapmak için Beyaz rengi kullanınız.")
        ToolType = "PENCIL"
        SelectionRect = Nothing
        SelectionPercent = ""
        BtnToolGeneral.Checked = False
        BtnToolSelect.Checked = False
        BtnToolPencil.Checked = True
        BtnToolPickIn.Checked = False
        BtnToolPickOut.Checked = False
        InitCursor()
    End Sub
    Private Sub BtnToolPickIn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnToolPickIn.Click
        On Error Resume Next
        ' For the pick tools LW.Value becomes the ReplaceColor tolerance and LC's color the
        ' replacement color, so the tips are reworded to say that.
        MyToolTip.SetToolTip(LW, "Renk seçimi için tolerans değerini değiştirebilirsiniz.")
        MyToolTip.SetToolTip(LC, "Seçtiğiniz rengin değiştirilmesini istediğiniz rengi seçebilirsiniz.")
        ToolType = "PICKIN"
        SelectionRect = Nothing
        SelectionPercent = ""
        BtnToolGeneral.Checked = False
        BtnToolSelect.Checked = False
        BtnToolPencil.Checked = False
        BtnToolPickIn.Checked = True
        BtnToolPickOut.Checked = False
        InitCursor()
    End Sub
    ''' <summary>
    ''' Same setup as the pick-in tool; the difference is only in the MouseUp case, which passes
    ''' _invert True to ReplaceColor.
    ''' </summary>
    Private Sub BtnToolPickOut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnToolPickOut.Click
        On Error Resume Next
        MyToolTip.SetToolTip(LW, "Renk seçimi için tolerans değerini değiştirebilirsiniz.")
        MyToolTip.SetToolTip(LC, "Seçtiğiniz renkten farklı olan renklerin değiştirilmesini istediğiniz rengi seçebilirsiniz.")
        ToolType = "PICKOUT"
        SelectionRect = Nothing
        SelectionPercent = ""
        BtnToolGeneral.Checked = False
        BtnToolSelect.Checked = False
        BtnToolPencil.Checked = False
        BtnToolPickIn.Checked = False
        BtnToolPickOut.Checked = True
        InitCursor()
    End Sub
    ''' <summary>
    ''' The crop uses the current SelectionRect; with no selection the paint case only lays the
    ''' image out again.
    ''' </summary>
    Private Sub BtnCrop_Click(sender As Object, e As EventArgs) Handles BtnCrop.Click
        CMD = "Crop"
        Imzam.Refresh()
    End Sub
    ''' <summary>
    ''' The pencil cursor size depends on Percent, so the cursor is rebuilt before the layout is
    ''' recomputed for the new zoom.
    ''' </summary>
    Private Sub Percent_ValueChanged(sender As Object, e As EventArgs) Handles Percent.ValueChanged
        InitCursor()
        CMD = "Resize"
        Imzam.Refresh()
    End Sub
#End Region

#Region " Undo & Redo "
    ''' <summary>
    ''' Counts the filled slots among 1 to MaxUndo; slot 0 is never looked at.
    ''' </summary>
    Private Function GetUndoCount() As Integer
        Dim UndoCount = 0
        For i As Integer = 1 To MaxUndo
            If Undo(i) IsNot Nothing Then UndoCount += 1
        Next i
        Return UndoCount
    End Function
    ''' <summary>
    ''' Undo is enabled when any slot below UndoRedo holds a snapshot, Redo when any slot above it
    ''' does. Example: slots 1 to 5 filled and UndoRedo = 3 enable both; UndoRedo = 1 disables Undo,
    ''' since the first test fails before its loop runs.
    ''' </summary>
    Private Sub UndoRedoEnable()
        On Error Resume Next
        BtnUndo.Enabled = False
        If UndoRedo > 1 Then
            For i As Integer = UndoRedo - 1 To 0 Step -1
                If Undo(i) IsNot Nothing Then
                    BtnUndo.Enabled = (UndoRedo > 1)
                    Exit For
                End If
            Next
        End If
        BtnRedo.Enabled = False
        If UndoRedo < MaxUndo Then
            For i As Integer = UndoRedo + 1 To MaxUndo
                If Undo(i) IsNot Nothing Then
                    BtnRedo.Enabled = (UndoRedo < MaxUndo)
                    Exit For
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Steps one slot down and makes that snapshot current, returning True only if some slot below
    ''' holds one; because AddUndo packs the slots from 1, the slot one below is the one found. At
    ''' slot 1 or with no history it returns False and the canvas is left as it is.
    ''' </summary>
    Private Function GoUndo() As Boolean
        On Error Resume Next
        Dim bol As Boolean = False
        If (UndoRedo - 1) >= 1 And (UndoRedo - 1) <= MaxUndo Then
            For i As Integer = UndoRedo - 1 To 1 Step -1
                If Undo(i) IsNot Nothing Then
                    UndoRedo -= 1
                    iClone = Nothing
                    iClone = Undo(UndoRedo)
                    bol = True
                    Exit For
                End If
            Next
        End If
        UndoRedoEnable()
        Return bol
    End Function
    ''' <summary>
    ''' Mirror of GoUndo: one slot up, only if a later snapshot exists. That happens only after an
    ''' undo and before the next edit, since AddUndo drops the slots above UndoRedo.
    ''' </summary>
    Private Function GoRedo() As Boolean
        On Error Resume Next
        Dim bol As Boolean = False
        If (UndoRedo + 1) >= 1 And (UndoRedo + 1) <= MaxUndo Then
            For i As Integer = UndoRedo + 1 To MaxUndo
                If Undo(i) IsNot Nothing Then
                    UndoRedo += 1
                    iClone = Nothing
                    iClone = Undo(UndoRedo)
                    bol = True
                    Exit For
                End If
            Next
        End If
        UndoRedoEnable()
        Return bol
    End Function
    ''' <summary>
    ''' A new snapshot goes right after the current position: the undone snapshots above it are
    ''' dropped first. When all MaxUndo slots are full, the oldest is dropped.
    ''' </summary>
    Private Sub AddUndo()
        On Error Resume Next
        ' Example: slots 1 to 4 filled and UndoRedo = 2 after two undos; slots 3 and 4 are
        ' disposed, the search below finds slot 2, and the new snapshot lands in slot 3.
        For i As Integer = UndoRedo + 1 To MaxUndo
            If Undo(i) IsNot Nothing Then Undo(i).Dispose() : Undo(i) = Nothing
        Next
        ' The new position is one past the highest filled slot, or 1 for an empty history.
        UndoRedo = 1
        For i As Integer = MaxUndo To 1 Step -1
            If Undo(i) IsNot Nothing Then
                UndoRedo = i + 1
                Exit For
            End If
        Next
        ' Reached only when all MaxUndo slots were already full, which makes UndoRedo equal to
        ' MaxUndo + 1 here.
        If UndoRedo > MaxUndo Then
            ' This shifts slots 2..MaxUndo down to 1..MaxUndo - 1.
            For i As Integer = 1 To MaxUndo - 1
                If Undo(i) IsNot Nothing Then
                    Undo(i).Dispose()
                    If Undo(i) IsNot Nothing Then Undo(i) = Nothing
                End If
                ' Each copy of slot i + 1 is made before the next pass disposes that slot, so the
                ' loop must run upward as it does.
                Undo(i) = New Bitmap(Undo(i + 1))
            Next i
            UndoRedo = MaxUndo
        End If
        ' The snapshot is a separate copy, not the iClone object, and keeps its transparency.
        Undo(UndoRedo) = New Bitmap(iClone)
        UndoRedoEnable()
    End Sub
    ''' <summary>
    ''' Disposes every snapshot and resets the position, after which UndoRedoEnable disables both
    ''' history buttons; it runs when a file is chosen, on Remove, Reset and Save, and when the form
    ''' closes.
    ''' </summary>
    Private Sub ClearUndo()
        On Error Resume Next
        ' Undo'yı temizle
        For i As Integer = 1 To MaxUndo
            If Undo(i) IsNot Nothing Then
                Undo(i).Dispose()
                If Undo(i) IsNot Nothing Then Undo(i) = Nothing
            End If
        Next
        UndoRedo = 1
        UndoRedoEnable()
    End Sub
    Private Sub BtnUndo_Click(sender As Object, e As EventArgs) Handles BtnUndo.Click
        CMD = "Undo"
        Imzam.Refresh()
    End Sub
    Private Sub BtnRedo_Click(sender As Object, e As EventArgs) Handles BtnRedo.Click
        CMD = "Redo"
        Imzam.Refresh()
    End Sub
#End Region

#Region " Imzam_Paint "
    Private Sub Imzam_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles Imzam.Paint
        On Error Resume Next
        ' While NoLoad is set a case is drawing, so a paint raised during that work is dropped
        ' rather than drawn over it.
        If NoLoad Then Exit Sub
        ' Most commands end by setting CMD to Resize and calling this handler again with the same
        ' e; Resize sets the layout and calls once more with CMD empty, which lands in Case Else
        ' and draws. A command thus runs as command, then Resize, then draw, all inside one paint.
        Select Case CMD
            Case "ChooseFile"
                ' Orduğumuz CMD, Choose File
                '----------------------------------------------------------------------------------
                CMD = ""
                ' The dialog opens in the folder of the last chosen file, or
                ' MainFrm.MyDocumentsPath before any; that folder is created if it is missing so
                ' the dialog can open there.
                Dim ImzaDirectory = IIf(ImzaLastDirectory = "", MainFrm.MyDocumentsPath, ImzaLastDirectory)
                If My.Computer.FileSystem.DirectoryExists(ImzaDirectory) = False Then
                    My.Computer.FileSystem.CreateDirectory(ImzaDirectory)
                End If
                Dim dlg As New OpenFileDialog With {.Filter = "Görsel dosyaları|*.bmp;*.jpg;*.jpeg;*.png;*.tif;*.tiff;*.gif", .Multiselect = False, .Title = "İmzanıza ait görsel dosyasını seçiniz.", .InitialDirectory = ImzaDirectory}
                ' A cancelled dialog keeps the image, its zoom and its history, and only draws again.
                If dlg.ShowDialog() <> DialogResult.OK Then Call Imzam_Paint(sender, e) : Exit Sub
                ' A new file replaces the history: the undo slots are cleared, the zoom goes back
                ' to 100 and the hand tool is picked before the image is loaded.
                ClearUndo()
                iClone = Nothing
                Percent.Value = 100
                ImzaLastDirectory = IO.Path.GetDirectoryName(dlg.FileName)
                BtnToolGeneral_Click(Nothing, Nothing)
                ' iClone starts as the very ImzamOriginal.Image object; since the edits replace
                ' iClone with new bitmaps, ImzamOriginal keeps the file as loaded, and Reset goes
                ' back to it.
                ImzamOriginal.Image = Image.FromFile(dlg.FileName)
                iClone = ImzamOriginal.Image
                SelectionRect = Nothing
                SelectionPercent = ""
                ' Zero sizes tell Resize there is no previous layout, so it centers the image or
                ' places it 10 pixels in.
                SizeX = 0
                SizeY = 0
                SizeW = 0
                SizeH = 0
                CMD = "Resize"
                Call Imzam_Paint(sender, e)
                ' The first snapshot is taken once the image is laid out and drawn, so Undo can
                ' come back to the file as loaded.
                AddUndo()

            Case "Remove"
                ' Orduğumuz CMD, Remove
                '----------------------------------------------------------------------------------
                CMD = ""
                ' Clears image, history, selection and zoom; the final draw finds iClone Nothing
                ' and paints only the background color.
                ClearUndo()
                SelectionRect = Nothing
                SelectionPercent = ""
                iClone = Nothing
                Percent.Value = 100
                ImzamOriginal.Image = Nothing
                BtnToolGeneral_Click(Nothing, Nothing)
                SizeX = 0
                SizeY = 0
                SizeW = 0
                SizeH = 0
                CMD = "Resize"
                Call Imzam_Paint(sender, e)
                UndoRedoEnable()

            Case "Reset"
                ' Orduğumuz CMD, Reset
                '----------------------------------------------------------------------------------
                CMD = ""
                ' Goes back to the image as loaded and restarts the history with it as the only
                ' snapshot; the zoom and pan are kept, since Percent and the layout fields are
                ' left as they are.
                ClearUndo()
                SelectionRect = Nothing
                SelectionPercent = ""
                iClone = Nothing
                iClone = ImzamOriginal.Image
                FirstPoint = New Point(-1, -1)
                OldPoint = New Point(-1, -1)
                CMD = "Resize"
                Call Imzam_Paint(sender, e)
                AddUndo()

            Case "Crop"
                ' Orduğumuz CMD, Crop
                '----------------------------------------------------------------------------------
                CMD = ""
                ' SelectionRect is in canvas pixels and is turned into image pixels by removing
                ' the image offset and undoing the zoom. Example: SizeX = 30, Percent = 50 and a
                ' selection at X = 80 that is 40 wide give image X = (80 - 30) * 100 / 50 = 100
                ' and width 80.
                If (Not (iClone Is Nothing) And (SelectionRect.Width > 0) And (SelectionRect.Height > 0)) Then
                    SelectionRect.X = CDec((SelectionRect.X - SizeX) * 100 / Percent.Value)
                    SelectionRect.Y = CDec((SelectionRect.Y - SizeY) * 100 / Percent.Value)
                    SelectionRect.Width = CDec(SelectionRect.Width * 100 / Percent.Value)
                    SelectionRect.Height = CDec(SelectionRect.Height * 100 / Percent.Value)
                    ' The crop is a new bitmap of the selection's size, filled by drawing that
                    ' part of iClone into it pixel for pixel.
                    Dim NewImage As New Bitmap(SelectionRect.Width, SelectionRect.Height)
                    Dim NewGraph As Graphics = Graphics.FromImage(NewImage)
                    NewGraph.DrawImage(iClone, New Rectangle(0, 0, SelectionRect.Width, SelectionRect.Height), New Rectangle(SelectionRect.X, SelectionRect.Y, SelectionRect.Width, SelectionRect.Height), GraphicsUnit.Pixel)
                    iClone = NewImage
                    SelectionRect = Nothing
                    SelectionPercent = ""
                    ' After a crop the hand tool is picked and the result becomes a snapshot;
                    ' without a selection only the Resize below runs.
                    BtnToolGeneral_Click(Nothing, Nothing)
                    AddUndo()
                End If
                CMD = "Resize"
                Call Imzam_Paint(sender, e)

            Case "SetUp"
                ' Orduğumuz CMD, SetUp
                '----------------------------------------------------------------------------------
                CMD = ""
                If Not (iClone Is Nothing) Then
                    SelectionRect = Nothing
                    SelectionPercent = ""
                    ' Scales the image to 200 pixels wide with the height in proportion, so 500 x
                    ' 150 becomes 200 x 60; BtnSave accepts only this width.
                    Dim NewImage As New Bitmap(200, CInt((200 * iClone.Height) / iClone.Width))
                    Dim NewGraph As Graphics = Graphics.FromImage(NewImage)
                    NewGraph.DrawImage(iClone, New RectangleF(0, 0, NewImage.Width, NewImage.Height))
                    iClone = NewImage
                    BtnToolGeneral_Click(Nothing, Nothing)
                    CMD = "Resize"
                    Call Imzam_Paint(sender, e)
                    AddUndo()
                End If

            Case "Resize"
                ' Orduğumuz CMD, Resize
                '----------------------------------------------------------------------------------
                CMD = ""
                If iClone Is Nothing Then
                    SizeX = 0
                    SizeY = 0
                    SizeW = 0
                    SizeH = 0
                End If
                ' tW and tH keep the previous on-screen size so a zoom change can keep the view
                ' centered on the same part of the image.
                Dim tW = SizeW
                Dim tH = SizeH
                ' Example: 150% of a 400 x 100 image gives SizeW = 600, and SizeH = 600 * 100 /
                ' 400 = 150, so the aspect is kept.
                SizeW = Int(Percent.Value / 100 * iClone.Width)
                SizeH = Int(SizeW * iClone.Height / iClone.Width)
                ' An image narrower than the canvas less MaxUndo pixels is centered on that axis;
                ' Int rounds down, so a 300-wide canvas and a 101-wide image give SizeX = Int(150
                ' - 50.5) = 99.
                If SizeW < Imzam.Width - MaxUndo Then
                    SizeX = Int(Imzam.Width / 2 - SizeW / 2)
                    GoTo DevamEt1
                End If
                ' A wider image with no previous layout starts 10 pixels in from the left edge.
                If tW <= 0 Then
                    SizeX = 10
                Else
                    ' Otherwise the image point under the canvas center stays there. Example:
                    ' canvas 400 wide (center 200), SizeX = -100 and tW = 600 put image offset
                    ' 300, the middle, at the center; at SizeW = 1200, hdW = 1200 * 300 / 600 =
                    ' 600 and SizeX = 200 - 600 = -400, so the center again shows the middle.
                    Dim hdW = SizeW * (Imzam.Width / 2 - SizeX) / tW
                    SizeX = Imzam.Width / 2 - hdW
                End If
DevamEt1:
                ' The vertical axis follows the same three rules with the canvas Height, SizeH and
                ' tH.
                If SizeH < Imzam.Height - MaxUndo Then
                    SizeY = Int(Imzam.Height / 2 - SizeH / 2)
                    GoTo DevamEt2
                End If
                If tH <= 0 Then
                    SizeY = 10
                Else
                    Dim hdH = SizeH * (Imzam.Height / 2 - SizeY) / tH
                    SizeY = Imzam.Height / 2 - hdH
                End If
DevamEt2:
                ' CMD is already empty here, so this call draws the image through Case Else.
                Call Imzam_Paint(sender, e)

            Case "Undo"
                ' Orduğumuz CMD, UnDo
                '----------------------------------------------------------------------------------
                If GoUndo() Then
                    CMD = "Resize"
                    Call Imzam_Paint(sender, e)
                End If

            Case "Redo"
                ' Orduğumuz CMD, Redo
                '----------------------------------------------------------------------------------
                If GoRedo() Then
                    CMD = "Resize"
                    Call Imzam_Paint(sender, e)
                End If

            Case "MouseDown"
                ' Orduğumuz CMD, MouseDown
                '----------------------------------------------------------------------------------
                CMD = ""
                ' The whole image is redrawn at each mouse step with NearestNeighbor, so zoomed
                ' pixels show as sharp blocks rather than blurred ones.
                NoLoad = True
                e.Graphics.InterpolationMode = InterpolationMode.NearestNeighbor
                e.Graphics.Clear(Imzam.BackColor)
                If Not (iClone Is Nothing) Then e.Graphics.DrawImage(iClone, New Rectangle(SizeX, SizeY, SizeW, SizeH))
                NoLoad = False
                ' A press with any tool drops the selection, so every new drag starts without one.
                SelectionRect = Nothing
                SelectionPercent = ""
                Select Case ToolType
                    Case "GENERAL"
                    Case "SELECTION"
                    Case "PENCIL"
                        ' The pencil draws twice: on the canvas at screen scale, so the stroke
                        ' shows at once, and on a copy of iClone at image scale, which is the
                        ' result that is kept.
                        If MouseEvent.Button = Windows.Forms.MouseButtons.Left Then
                            ' The on-screen width is the stroke width scaled by the zoom: width 6
                            ' at 150% is 9 canvas pixels.
                            Dim LineWidth = (Percent.Value * LW.Value) / 100
                            e.Graphics.CompositingQuality = CompositingQuality.HighQuality
                            e.Graphics.SmoothingMode = SmoothingMode.AntiAlias
                            Dim p As New Pen(LC.BackColor, LineWidth) With {.EndCap = LineCap.Round, .Alignment = System.Drawing.Drawing2D.PenAlignment.Center, .DashStyle = DashStyle.Solid}
                            If PCircle.BorderStyle = BorderStyle.FixedSingle Then
                                e.Graphics.FillEllipse(New SolidBrush(LC.BackColor), New Rectangle(MouseEvent.X - (LineWidth / 2), MouseEvent.Y - (LineWidth / 2), LineWidth, LineWidth))
                                ' At the press OldPoint equals the press point, so this line has
                                ' zero length and the filled shape above marks the spot.
                                e.Graphics.DrawLine(p, OldPoint, MouseEvent.Location)
                            Else
                                e.Graphics.FillRectangle(New SolidBrush(LC.BackColor), New Rectangle(MouseEvent.X - (LineWidth / 2), MouseEvent.Y - (LineWidth / 2), LineWidth, LineWidth))
                                e.Graphics.DrawLine(p, OldPoint, MouseEvent.Location)
                            End If
                            ' Example of the mapping: with SizeX = 50 and Percent = 200, canvas X
                            ' 150 becomes image X (150 - 50) * 100 / 200 = 50.
                            Dim MakePoint1 As New Point(CDec((OldPoint.X - SizeX) * 100 / Percent.Value), CDec((OldPoint.Y - SizeY) * 100 / Percent.Value))
                            Dim MakePoint2 As New Point(CDec((MouseEvent.X - SizeX) * 100 / Percent.Value), CDec((MouseEvent.Y - SizeY) * 100 / Percent.Value))
                            ' Each step draws into a new copy of iClone, with the pen width in
                            ' image pixels taken from LW.Value, and only then replaces iClone.
                            Dim NewImage As New Bitmap(iClone)
                            Dim NewGraph As Graphics = Graphics.FromImage(NewImage)
                            NewGraph.CompositingQuality = CompositingQuality.HighQuality
                            NewGraph.SmoothingMode = SmoothingMode.AntiAlias
                            p = New Pen(LC.BackColor, LW.Value) With {.EndCap = LineCap.Round, .Alignment = System.Drawing.Drawing2D.PenAlignment.Center, .DashStyle = DashStyle.Solid}
                            If PCircle.BorderStyle = BorderStyle.FixedSingle Then
                                NewGraph.FillEllipse(New SolidBrush(LC.BackColor), New Rectangle(CDec(MakePoint2.X - (LW.Value / 2)), CDec(MakePoint2.Y - (LW.Value / 2)), CDec(LW.Value), CDec(LW.Value)))
                                NewGraph.DrawLine(p, MakePoint1, MakePoint2)
                            Else
                                NewGraph.FillRectangle(New SolidBrush(LC.BackColor), New Rectangle(CDec(MakePoint2.X - (LW.Value / 2)), CDec(MakePoint2.Y - (LW.Value / 2)), CDec(LW.Value), CDec(LW.Value)))
                                NewGraph.DrawLine(p, MakePoint1, MakePoint2)
                            End If
                            ' Undo için ekler
                            iClone = NewImage
                        End If
                    Case "PICKIN"
                    Case "PICKOUT"
                End Select
                MouseEvent = Nothing
                Exit Sub
            Case "MouseMove"
                ' Orduğumuz CMD, MouseMove
                '----------------------------------------------------------------------------------
                CMD = ""
                NoLoad = True
                e.Graphics.InterpolationMode = InterpolationMode.NearestNeighbor
                e.Graphics.Clear(Imzam.BackColor)
                If Not (iClone Is Nothing) Then e.Graphics.DrawImage(iClone, New Rectangle(SizeX, SizeY, SizeW, SizeH))
                NoLoad = False
                Select Case ToolType
                    Case "GENERAL"
                        ' Hand tool: a drag pans by moving SizeY and SizeX. Moving down applies
                        ' only while the top edge is above 10 and stops at 10; moving up applies
                        ' only while the bottom edge is past Height - 10 and stops there. Example:
                        ' Height 300, SizeH 500, SizeY = -150 and a 100-pixel drag up give hdY =
                        ' -250, whose bottom at 250 is short of 290, so SizeY becomes 290 - 500 =
                        ' -210.
                        Dim hdY = SizeY + (MouseEvent.Y - OldPoint.Y)
                        If MouseEvent.Y > OldPoint.Y And SizeY < 10 Then
                            If hdY > 10 Then hdY = 10
                            SizeY = hdY
                        ElseIf MouseEvent.Y < OldPoint.Y And SizeY + SizeH > Imzam.Height - 10 Then
                            If (hdY + SizeH) < (Imzam.Height - 10) Then hdY = (Imzam.Height - 10) - SizeH
                            SizeY = hdY
                        End If
                        ' The horizontal axis uses the same limits with SizeX, SizeW and Width, so
                        ' a centered image smaller than the canvas does not move at all.
                        Dim hdX = SizeX + (MouseEvent.X - OldPoint.X)
                        If MouseEvent.X > OldPoint.X And SizeX < 10 Then
                            If hdX > 10 Then hdX = 10
                            SizeX = hdX
                        ElseIf MouseEvent.X < OldPoint.X And SizeX + SizeW > Imzam.Width - 10 Then
                            If (hdX + SizeW) < (Imzam.Width - 10) Then hdX = (Imzam.Width - 10) - SizeW
                            SizeX = hdX
                        End If
                        ' Each move pans by its own step from the last point, not by the whole drag.
                        OldPoint = MouseEvent.Location
                    Case "SELECTION"
                        If MouseEvent.Button <> Windows.Forms.MouseButtons.Left Then Exit Sub
                        ' The rectangle is built from the press point and the current point in
                        ' either order, so dragging up or to the left gives the same shape with a
                        ' positive size.
                        SelectionRect = New Rectangle(IIf(MouseEvent.X > FirstPoint.X, FirstPoint.X, MouseEvent.X), IIf(MouseEvent.Y > FirstPoint.Y, FirstPoint.Y, MouseEvent.Y), Math.Abs(MouseEvent.X - FirstPoint.X), Math.Abs(MouseEvent.Y - FirstPoint.Y))
                        ' It is then clipped to the drawn image: the left and top edges move onto
                        ' the image edge, and the right and bottom edges are cut to 2 pixels
                        ' inside it.
                        If SelectionRect.Left < SizeX Then
                            SelectionRect.Width = SelectionRect.Right - SizeX
                            SelectionRect.X = SizeX
                        End If
                        If SelectionRect.Top < SizeY Then
                            SelectionRect.Height = SelectionRect.Bottom - SizeY
                            SelectionRect.Y = SizeY
                        End If
                        If SelectionRect.Right > SizeX + SizeW Then SelectionRect.Width = (SizeX + SizeW) - SelectionRect.Left - 2
                        If SelectionRect.Bottom > SizeY + SizeH Then SelectionRect.Height = (SizeY + SizeH) - SelectionRect.Top - 2
                        ' The selection is stored relative to the image origin together with its
                        ' zoom, so the draw cases can rebuild it: 40|20|100|60|200 seen at 100%
                        ' becomes X 20, Y 10, 50 wide and 30 high from the image origin.
                        SelectionPercent = CStr(SelectionRect.X - SizeX) & "|" & CStr(SelectionRect.Y - SizeY) & "|" & CStr(SelectionRect.Width) & "|" & CStr(SelectionRect.Height) & "|" & CStr(Percent.Value)
                        Dim p As New Pen(Color.DarkGray, 1) With {.EndCap = LineCap.Round, .Alignment = PenAlignment.Center, .DashStyle = DashStyle.Dot}
                        e.Graphics.DrawRectangle(p, SelectionRect)
                    Case "PENCIL"
                        ' Same two-scale drawing as at the press, now with a real segment from
                        ' OldPoint to the current point.
                        If MouseEvent.Button = Windows.Forms.MouseButtons.Left Then
                            Dim LineWidth = (Percent.Value * LW.Value) / 100
                            e.Graphics.CompositingQuality = CompositingQuality.HighQuality
                            e.Graphics.SmoothingMode = SmoothingMode.AntiAlias
                            Dim p As New Pen(LC.BackColor, LineWidth) With {.EndCap = LineCap.Round, .Alignment = System.Drawing.Drawing2D.PenAlignment.Center, .DashStyle = DashStyle.Solid}
                            If PCircle.BorderStyle = BorderStyle.FixedSingle Then
                                e.Graphics.FillEllipse(New SolidBrush(LC.BackColor), New Rectangle(MouseEvent.X - (LineWidth / 2), MouseEvent.Y - (LineWidth / 2), LineWidth, LineWidth))
                                e.Graphics.DrawLine(p, OldPoint, MouseEvent.Location)
                            Else
                                e.Graphics.FillRectangle(New SolidBrush(LC.BackColor), New Rectangle(MouseEvent.X - (LineWidth / 2), MouseEvent.Y - (LineWidth / 2), LineWidth, LineWidth))
                                e.Graphics.DrawLine(p, OldPoint, MouseEvent.Location)
                            End If
                            Dim MakePoint1 As New Point(CDec((OldPoint.X - SizeX) * 100 / Percent.Value), CDec((OldPoint.Y - SizeY) * 100 / Percent.Value))
                            Dim MakePoint2 As New Point(CDec((MouseEvent.X - SizeX) * 100 / Percent.Value), CDec((MouseEvent.Y - SizeY) * 100 / Percent.Value))
                            Dim NewImage As New Bitmap(iClone)
                            Dim NewGraph As Graphics = Graphics.FromImage(NewImage)
                            NewGraph.CompositingQuality = CompositingQuality.HighQuality
                            NewGraph.SmoothingMode = SmoothingMode.AntiAlias
                            p = New Pen(LC.BackColor, LW.Value) With {.EndCap = LineCap.Round, .Alignment = System.Drawing.Drawing2D.PenAlignment.Center, .DashStyle = DashStyle.Solid}
                            If PCircle.BorderStyle = BorderStyle.FixedSingle Then
                                NewGraph.FillEllipse(New SolidBrush(LC.BackColor), New Rectangle(CDec(MakePoint2.X - (LW.Value / 2)), CDec(MakePoint2.Y - (LW.Value / 2)), CDec(LW.Value), CDec(LW.Value)))
                                NewGraph.DrawLine(p, MakePoint1, MakePoint2)
                            Else
                                NewGraph.FillRectangle(New SolidBrush(LC.BackColor), New Rectangle(CDec(MakePoint2.X - (LW.Value / 2)), CDec(MakePoint2.Y - (LW.Value / 2)), CDec(LW.Value), CDec(LW.Value)))
                                NewGraph.DrawLine(p, MakePoint1, MakePoint2)
                            End If
                            ' Undo için ekler
                            iClone = NewImage
                        End If
                        ' The pencil path moves OldPoint, so each segment joins the last one, as the
                        ' hand path does. For the selection tool OldPoint stays at the press point.
                        OldPoint = MouseEvent.Location
                    Case "PICKIN"
                    Case "PICKOUT"
                End Select
                MouseEvent = Nothing
                Exit Sub
            Case "MouseUp"
                ' Orduğumuz CMD, MouseUp
                '----------------------------------------------------------------------------------
                CMD = ""
                NoLoad = True
                e.Graphics.InterpolationMode = InterpolationMode.NearestNeighbor
                e.Graphics.Clear(Imzam.BackColor)
                If Not (iClone Is Nothing) Then e.Graphics.DrawImage(iClone, New Rectangle(SizeX, SizeY, SizeW, SizeH))
                If (SelectionRect.Width > 0) And (SelectionRect.Height > 0) Then
                    ' The on-screen selection is rebuilt from SelectionPercent for the current
                    ' zoom and pan, then clipped as during the drag.
                    SelectionRect.X = SizeX + CInt(CDbl(Percent.Value) * CDbl(Split(SelectionPercent, "|", Compare:=CompareMethod.Binary)(0)) / CDbl(Split(SelectionPercent, "|", Compare:=CompareMethod.Binary)(4)))
                    SelectionRect.Y = SizeY + CInt(CDbl(Percent.Value) * CDbl(Split(SelectionPercent, "|", Compare:=CompareMethod.Binary)(1)) / CDbl(Split(SelectionPercent, "|", Compare:=CompareMethod.Binary)(4)))
                    SelectionRect.Width = CDbl(Percent.Value) * CDbl(Split(SelectionPercent, "|", Compare:=CompareMethod.Binary)(2)) / CDbl(Split(SelectionPercent, "|", Compare:=CompareMethod.Binary)(4))
                    SelectionRect.Height = CDbl(Percent.Value) * CDbl(Split(SelectionPercent, "|", Compare:=CompareMethod.Binary)(3)) / CDbl(Split(SelectionPercent, "|", Compare:=CompareMethod.Binary)(4))
                    If SelectionRect.Left < SizeX Then
                        SelectionRect.Width = SelectionRect.Right - SizeX
                        SelectionRect.X = SizeX
                    End If
                    If SelectionRect.Top < SizeY Then
                        SelectionRect.Height = SelectionRect.Bottom - SizeY
                        SelectionRect.Y = SizeY
                    End If
                    If SelectionRect.Right > SizeX + SizeW Then SelectionRect.Width = (SizeX + SizeW) - SelectionRect.Left - 2
                    If SelectionRect.Bottom > SizeY + SizeH Then SelectionRect.Height = (SizeY + SizeH) - SelectionRect.Top - 2
                    Dim p As New Pen(Color.DarkGray, 1) With {.EndCap = LineCap.Round, .Alignment = PenAlignment.Center, .DashStyle = DashStyle.Dot}
                    e.Graphics.DrawRectangle(p, SelectionRect)
                End If
                NoLoad = False
                Select Case ToolType
                    Case "GENERAL"
                    Case "SELECTION"
                        If MouseEvent.Location = OldPoint Then
                            ' Eğer fare aynı yerdeyse
                            SelectionRect = Nothing
                            SelectionPercent = ""
                        End If
                    Case "PENCIL"
                        ' One snapshot per stroke, taken at release, so a single Undo removes the
                        ' whole stroke.
                        AddUndo()
                    Case "PICKIN"
                        ' The release point is mapped to an image pixel and its color is read from
                        ' a copy of iClone; ReplaceColor then recolors with LC's color at a
                        ' tolerance of LW.Value.
                        Dim MakePoint1 As New Point(CDec((MouseEvent.X - SizeX) * 100 / Percent.Value), CDec((MouseEvent.Y - SizeY) * 100 / Percent.Value))
                        Dim OldBmp As New Bitmap(iClone)
                        iClone = ReplaceColor(iClone, OldBmp.GetPixel(MakePoint1.X, MakePoint1.Y), LC.BackColor, LW.Value, , MouseEvent.X, MouseEvent.Y)
                        CMD = "Resize"
                        Call Imzam_Paint(sender, e)
                        AddUndo()
                    Case "PICKOUT"
                        Dim MakePoint1 As New Point(CDec((MouseEvent.X - SizeX) * 100 / Percent.Value), CDec((MouseEvent.Y - SizeY) * 100 / Percent.Value))
                        Dim OldBmp As New Bitmap(iClone)
                        ' Same as PICKIN, but with _invert True, so the pixels outside the
                        ' tolerance window are the ones that change.
                        iClone = ReplaceColor(iClone, OldBmp.GetPixel(MakePoint1.X, MakePoint1.Y), LC.BackColor, LW.Value, True, MouseEvent.X, MouseEvent.Y)
                        CMD = "Resize"
                        Call Imzam_Paint(sender, e)
                        AddUndo()
                End Select
                MouseEvent = Nothing
                ' Back to (-1,-1); on later hand and pencil moves the handlers test FirstPoint
                ' against the image bounds before anything is sent to the paint.
                FirstPoint = New Point(-1, -1)
                OldPoint = New Point(-1, -1)
                Exit Sub
            Case "MouseWheel"
                ' Orduğumuz CMD, MouseWheel
                '----------------------------------------------------------------------------------
                If MouseEvent.Delta < 0 Then
                    ' Each wheel notch steps Percent by its Increment toward Minimum or Maximum
                    ' and stops at the limit.
                    Percent.Value = IIf(Percent.Value - Percent.Increment >= Percent.Minimum, Percent.Value - Percent.Increment, Percent.Minimum)
                Else
                    Percent.Value = IIf(Percent.Value + Percent.Increment <= Percent.Maximum, Percent.Value + Percent.Increment, Percent.Maximum)
                End If
                CMD = "Resize"
                Call Imzam_Paint(sender, e)
            Case Else
                ' Orduğumuz CMD hiçbiri değilse, normal olarak kendimiz işlemleri yapıp direk görseli çiziyoruz...
                '----------------------------------------------------------------------------------
                NoLoad = True
                ' Plain draw: background, the image in its layout rectangle, then the selection
                ' rebuilt from SelectionPercent.
                e.Graphics.InterpolationMode = InterpolationMode.NearestNeighbor
                e.Graphics.Clear(Imzam.BackColor)
                If Not (iClone Is Nothing) Then e.Graphics.DrawImage(iClone, New Rectangle(SizeX, SizeY, SizeW, SizeH))
                If (SelectionRect.Width > 0) And (SelectionRect.Height > 0) Then
                    SelectionRect.X = SizeX + CInt(CDbl(Percent.Value) * CDbl(Split(SelectionPercent, "|", Compare:=CompareMethod.Binary)(0)) / CDbl(Split(SelectionPercent, "|", Compare:=CompareMethod.Binary)(4)))
                    SelectionRect.Y = SizeY + CInt(CDbl(Percent.Value) * CDbl(Split(SelectionPercent, "|", Compare:=CompareMethod.Binary)(1)) / CDbl(Split(SelectionPercent, "|", Compare:=CompareMethod.Binary)(4)))
                    SelectionRect.Width = CDbl(Percent.Value) * CDbl(Split(SelectionPercent, "|", Compare:=CompareMethod.Binary)(2)) / CDbl(Split(SelectionPercent, "|", Compare:=CompareMethod.Binary)(4))
                    SelectionRect.Height = CDbl(Percent.Value) * CDbl(Split(SelectionPercent, "|", Compare:=CompareMethod.Binary)(3)) / CDbl(Split(SelectionPercent, "|", Compare:=CompareMethod.Binary)(4))
                    ' Here the left and top edges are only moved, not shortened, and the right and
                    ' bottom edges clip exactly at the image edge, with no 2-pixel inset.
                    If SelectionRect.X < SizeX Then SelectionRect.X = SizeX
                    If SelectionRect.Y < SizeY Then SelectionRect.Y = SizeY
                    If SelectionRect.Right > SizeX + SizeW Then SelectionRect.Width = (SizeX + SizeW) - SelectionRect.Left
                    If SelectionRect.Bottom > SizeY + SizeH Then SelectionRect.Height = (SizeY + SizeH) - SelectionRect.Top
                    Dim p As New Pen(Color.DarkGray, 1) With {.EndCap = LineCap.Round, .Alignment = PenAlignment.Center, .DashStyle = DashStyle.Dot}
                    e.Graphics.DrawRectangle(p, SelectionRect)
                End If
                NoLoad = False
        End Select
    End Sub
#End Region

#Region " Imzam_Mouse"
    Private Sub Imzam_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Imzam.MouseDown
        ' For tools other than selection, a press outside the drawn image only shows the default
        ' cursor; the selection tool may start outside because its rectangle is clipped later.
        If ToolType <> "SELECTION" Then
            If e.X < SizeX Or e.Y < SizeY Or e.X > SizeX + SizeW Or e.Y > SizeY + SizeH Then
                InitCursor(True)
                Exit Sub
            End If
        End If
        InitCursor()
        If e.Button = MouseButtons.Left Then
            ' FirstPoint and OldPoint both start at the press point, and the args reach the paint
            ' through MouseEvent.
            FirstPoint = e.Location
            OldPoint = e.Location
            CMD = "MouseDown"
            MouseEvent = e
            Imzam.Refresh()
        End If
    End Sub
    Private Sub Imzam_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Imzam.MouseMove
        If ToolType <> "SELECTION" Then
            If e.X < SizeX Or e.Y < SizeY Or e.X > SizeX + SizeW Or e.Y > SizeY + SizeH Then
                InitCursor(True)
            Else
                InitCursor()
            End If
            ' A drag whose FirstPoint lies outside the drawn image is ignored, and so is any move
            ' without the left button.
            If FirstPoint.X < SizeX Or FirstPoint.X > SizeX + SizeW Or FirstPoint.Y < SizeY Or FirstPoint.Y > SizeY + SizeH Then Exit Sub
            If e.Button <> MouseButtons.Left Then
                Exit Sub
            End If
        Else
            ' The selection tool skips the bounds tests so its drag can run past the image edges.
            InitCursor()
        End If
        If e.Button = MouseButtons.Left Then
            CMD = "MouseMove"
            MouseEvent = e
            Imzam.Refresh()
        End If
    End Sub
    Private Sub Imzam_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Imzam.MouseUp
        If ToolType <> "SELECTION" Then
            If e.X < SizeX Or e.Y < SizeY Or e.X > SizeX + SizeW Or e.Y > SizeY + SizeH Then
                InitCursor(True)
            Else
                InitCursor()
            End If
            ' Same tests as on a move, so a release only counts for a press that began on the
            ' image.
            If FirstPoint.X < SizeX Or FirstPoint.X > SizeX + SizeW Or FirstPoint.Y < SizeY Or FirstPoint.Y > SizeY + SizeH Then Exit Sub
            If e.Button <> MouseButtons.Left Then
                Exit Sub
            End If
        Else
            InitCursor()
        End If
        If e.Button = MouseButtons.Left Then
            CMD = "MouseUp"
            MouseEvent = e
            Imzam.Refresh()
        End If
    End Sub
    Private Sub Imzam_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Imzam.MouseWheel
        ' Wheel turns are passed on like the other mouse events; the paint case changes Percent
        ' and lays the image out again.
        CMD = "MouseWheel"
        MouseEvent = e
        Imzam.Refresh()
    End Sub
#End Region

    Private Sub BtnReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnReset.Click
        CMD = "Reset"
        Imzam.Refresh()
    End Sub
    Private Sub LC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LC.Click
        On Error Resume Next
        ' The dialog opens on the current color; the result is written back and the cursor rebuilt
        ' so its fill matches.
        Dim C As New ColorDialog With {.Color = LC.BackColor, .FullOpen = True}
        C.ShowDialog()
        LC.BackColor = C.Color
        InitCursor()
    End Sub
    Private Sub ImzaFrm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next
        ' SupportsTransparentBackColor lets the form accept a BackColor with an alpha below 255.
        Me.SetStyle(Windows.Forms.ControlStyles.SupportsTransparentBackColor, True)
        ' The form starts with an empty history, so both history buttons begin disabled.
        UndoRedo = 1
        UndoRedoEnable()
        MyToolTip.SetToolTip(LW, "Çizim kalınlığını değiştirebilirsiniz.")
        MyToolTip.SetToolTip(LC, "Çizim rengini değiştirebilirsiniz. Arka planı şeffaf yapmak için Beyaz rengi kullanınız.")
        MyToolTip.SetToolTip(PCircle, "Dairesel çizim aracını kullan.")
        MyToolTip.SetToolTip(PSquare, "Dörtgen çizim aracını kullan.")
    End Sub
    Private Sub BtnSetUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSetUp.Click
        CMD = "SetUp"
        Imzam.Refresh()
    End Sub
    Private Sub LW_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LW.ValueChanged
        ' The cursor size follows the stroke width on every change of value or text.
        InitCursor()
    End Sub
    Private Sub LW_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LW.TextChanged
        InitCursor()
    End Sub
    Private Sub PCircle_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PCircle.Click
        On Error Resume Next
        ' The FixedSingle border marks the chosen pencil shape; GetCircleCursor and the pencil
        ' paint code test PCircle's border to pick circle or square.
        PSquare.BorderStyle = BorderStyle.None
        PCircle.BorderStyle = BorderStyle.FixedSingle
        InitCursor()
    End Sub
    Private Sub PSquare_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PSquare.Click
        On Error Resume Next
        PSquare.BorderStyle = BorderStyle.FixedSingle
        PCircle.BorderStyle = BorderStyle.None
        InitCursor()
    End Sub
    Private Sub BtnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSave.Click
        On Error Resume Next
        ' Saving needs the 200-pixel width that the SetUp command produces; any other width stops
        ' here with a message.
        If iClone.Width <> 200 Then
            MsgBox("İmza görselinizi henüz boyutlandırmadınız. Olması gereken boyut için 'Boyutlandır' seçeneğini kullanınız.", MsgBoxStyle.Information)
            Exit Sub
        End If
        ' After Undo or Redo iClone is an undo slot, which ClearUndo disposes: a copy is kept.
        iClone = New Bitmap(iClone)
        ClearUndo()
        ' The result goes to ImzaValue and MainFrm.Imzam, and its BMP bytes are written to the
        ' imza column of the TC row whose tcme equals MainFrm.txtTC.Text.
        ImzaValue = iClone
        If Not (ImzaValue Is Nothing) Then
            Dim ms As New MemoryStream()
            MainFrm.Imzam.Image = ImzaValue
            MainFrm.Imzam.Refresh()
            MainFrm.Imzam.Image.Save(ms, Imaging.ImageFormat.Bmp)
            Dim bytBLOBData As Byte() = ms.ToArray()
            Dim bytLength As UInt32 = ms.Length
            ms.Close()
            ' Both values go in as command parameters; when no row matches, ExecuteNonQuery
            ' returns 0 and the failure message is shown.
            Using Cmd As New SQLite.SQLiteCommand With {.Connection = Connection, .CommandText = "update TC set imza=@imza where tcme=@tcme"}
                Cmd.Parameters.AddWithValue("@imza", bytBLOBData)
                Cmd.Parameters.AddWithValue("@tcme", MainFrm.txtTC.Text)
                If Cmd.ExecuteNonQuery > 0 Then
                    MsgBox("İmza görseliniz kaydedildi.", MsgBoxStyle.OkOnly, "Elreto Uzlaştırmacı Uygulaması")
                Else
                    MsgBox("İmza görseliniz kaydedilirken bir hata oluştu.", MsgBoxStyle.OkOnly, "Elreto Uzlaştırmacı Uygulaması")
                End If
            End Using
        End If
    End Sub
    Private Sub Percent_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles Percent.Scroll
        ' Scrolling forwards to Percent_ValueChanged, which rebuilds the cursor and the layout for
        ' the new zoom.
        Percent_ValueChanged(sender, e)
    End Sub
    Private Sub ImzaFrm_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        ' Each opening lays out the signature that BtnImza_Click (MainFrm.Bilgilerim.vb) hands in.
        If Visible Then CMD = "Resize"
    End Sub
    Private Sub ImzaFrm_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        On Error Resume Next
        ' All snapshots are disposed when the form closes.
        ClearUndo()
    End Sub
    Private Sub Percent_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles Percent.Scroll
        ' This Scroll handler forwards in the same way, passing no sender or args.
        Percent_ValueChanged(Nothing, Nothing)
    End Sub
End Class
