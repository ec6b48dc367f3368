Imports System.Web
Imports System.Security.Cryptography.X509Certificates
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports System.Security.Policy
Imports OpenQA.Selenium
Imports OpenQA.Selenium.Chrome
Imports System.Management
Imports System.Drawing.Drawing2D
Imports System.Reflection

Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

    Private Sub PrintBilgi(lRowDosya As Long)

        ' A failing step, printing included, stops here and its error is shown to the user.
        On Error GoTo PrintHata

        Dim doc As New Printing.PrintDocument()
        Dim dialog As New PrintDialog

        doc.DocumentName = "Bilgi"
        doc.DefaultPageSettings.PrinterResolution.Kind = Printing.PrinterResolutionKind.High 'Yüksek kalitede yazdırıcı çözünürlüğü, yüksek kalite resimleri ayrıntılarıyla yazdırır.

        ' Lets the printer chosen in the dialog reach doc's printer settings before Print.
        dialog.Document = doc

        If (dialog.ShowDialog() = DialogResult.OK) Then
            ' Added only after OK, so cancelling prints nothing; doc is new per call, so it gets
            ' one handler each time.
            AddHandler doc.PrintPage, AddressOf PrintPageHandler
            doc.Print()
        End If

        Exit Sub
PrintHata:
        MsgBox(Err.Description, MsgBoxStyle.Critical, "Elreto Uzlaştırmacı Uygulaması")

    End Sub

    ''' <summary>
    ''' Only a property named Image of type Image matches; if it is unset, the control is drawn instead.
    ''' </summary>
    Private Function GetControlImage(ctlIn As Control) As Image
        'Here we "capture" (snap) an image of our control

        Dim imgI As PropertyInfo = ctlIn.GetType.GetProperty("Image", GetType(Image))
        'Check to see if a PictureBox or other image already exists within this control
        If imgI Is Nothing OrElse imgI.GetValue(ctlIn, Nothing) Is Nothing Then
            'If no image exists then draw the control into a new bitmap
            Dim BuildImg As New Bitmap(ctlIn.Width, ctlIn.Height)
            ctlIn.DrawToBitmap(BuildImg, ctlIn.ClientRectangle)
            Return BuildImg
        Else
            'If image exists then we reuse that (not doing this wouldn't show Radiobutton, Checkbox or even an existing Picturebox control's image
            Return DirectCast(imgI.GetValue(ctlIn, Nothing), Image)
        End If
    End Function

End Class
