' Generates a random opaque color that differs from several fixed colors, and picks black or white
' text for a background by its weighted brightness.
Imports System.Runtime.InteropServices
Imports System.Web
Imports System.Data.SQLite
Imports Agni.Translators
Imports System.Web.HttpUtility
Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

    Public Function RandomRGBColor() As Color
        Try
DoColors:
            Application.DoEvents()
            Dim N As Object = Color.FromArgb(255, GetRandom(0, 255), GetRandom(0, 255), GetRandom(0, 255))
            ' Compares ARGB values, so a candidate matching control, control-light, white, black
            ' or blue is redrawn by jumping back to the label.
            If N.ToArgb <> System.Drawing.SystemColors.Control.ToArgb _
                And N.ToArgb <> System.Drawing.SystemColors.ControlLight.ToArgb _
                And N.ToArgb <> Color.White.ToArgb _
                And N.ToArgb <> Color.Black.ToArgb _
                And N.ToArgb <> Color.Blue.ToArgb Then Return N
            GoTo DoColors

        Catch ex As Exception
            Return Color.Orange
        End Try
    End Function
    Public Function IdealTextColor(ByVal bg As Color)

        Try
            Dim tgtThreshold As Integer = 105
            ' The weighted channel sum gives the brightness; pure red gives 76, so 255 - 76 = 179
            ' is not below 105 and the text is white.
            Dim bgThreshold As Integer = bg.R * 0.299 + bg.G * 0.587 + bg.B * 0.114
            Dim fg As Color = IIf(255 - bgThreshold < tgtThreshold, Color.Black, Color.White)
            Return fg
        Catch ex As Exception : Return Color.DimGray : End Try


    End Function

End Class
