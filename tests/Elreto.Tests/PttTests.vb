Imports System.IO
Imports UglyToad.PdfPig.Core
Imports UglyToad.PdfPig.Fonts.Standard14Fonts
Imports UglyToad.PdfPig.Writer

''' <summary>The PTT tracking number that GetTakipNo reads off a notification's PDF.</summary>
Public Class PttTests

    ''' <summary>A PDF file with one page for each array of lines.</summary>
    Private Shared Function Pdf(ParamArray pages As String()()) As String
        Dim builder As New PdfDocumentBuilder()
        Dim font = builder.AddStandard14Font(Standard14Font.Helvetica)
        For Each lines As String() In pages
            Dim page = builder.AddPage(UglyToad.PdfPig.Content.PageSize.A4)
            For i As Integer = 0 To lines.Length - 1
                page.AddText(lines(i), 12, New PdfPoint(50, 750 - 20 * i), font)
            Next
        Next
        Dim file As String = Path.GetTempFileName()
        IO.File.WriteAllBytes(file, builder.Build())
        Return file
    End Function

    <Fact>
    Public Sub GetTakipNo_ReadsTheStarredThirteenDigitsOfTheFirstPageOnly()
        Dim frm As New MainFrm
        Assert.Equal("2791234567890", CallPrivate(frm, "GetTakipNo", Pdf({"T.C. ANKARA", "Barkod No : *2791234567890*"})))
        ' A letter among the thirteen, or the number only on the second page, gives nothing.
        Assert.Equal("", CallPrivate(frm, "GetTakipNo", Pdf({"*27912345A7890*"}, {"*2791234567890*"})))
    End Sub

End Class
