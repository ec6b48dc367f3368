' Stand-in for Spire.Pdf, which no registry here serves: only the members that the program calls
' (GetTakipNo reads the text of a PDF's first page), handing the work on to the PdfPig package.
Imports System.Collections.Generic
Imports UglyToad.PdfPig

Namespace Spire.Pdf

    Public Class PdfPageBase
        Friend ReadOnly Text As String

        Friend Sub New(ByVal pageText As String)
            Text = pageText
        End Sub
    End Class

    Public Class PdfDocument
        Private ReadOnly m_Pages As New List(Of PdfPageBase)

        Public Sub LoadFromFile(ByVal fileName As String)
            m_Pages.Clear()
            Using doc As UglyToad.PdfPig.PdfDocument = UglyToad.PdfPig.PdfDocument.Open(fileName)
                For Each page As Content.Page In doc.GetPages()
                    m_Pages.Add(New PdfPageBase(DocumentLayoutAnalysis.TextExtractor.ContentOrderTextExtractor.GetText(page)))
                Next
            End Using
        End Sub

        Public ReadOnly Property Pages As IList(Of PdfPageBase)
            Get
                Return m_Pages
            End Get
        End Property

        Public Sub Close()
            m_Pages.Clear()
        End Sub
    End Class

End Namespace

Namespace Spire.Pdf.Texts

    Public Class PdfTextExtractOptions
        Public Property IsExtractAllText As Boolean
    End Class

    Public Class PdfTextExtractor
        Private ReadOnly m_Page As PdfPageBase

        Public Sub New(ByVal page As PdfPageBase)
            m_Page = page
        End Sub

        Public Function ExtractText(ByVal options As PdfTextExtractOptions) As String
            Return m_Page.Text
        End Function
    End Class

End Namespace
