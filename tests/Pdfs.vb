Imports UglyToad.PdfPig
Imports UglyToad.PdfPig.Core
Imports UglyToad.PdfPig.Writer

''' <summary>Small PDFs for the tests, one page per text, and their pages read back.</summary>
Public Module Pdfs
    ''' <summary>
    ''' Each argument becomes one A4 page with 12-point Helvetica text at (60, 700). A call with
    ''' three texts gives three pages in the same order.
    ''' </summary>
    Public Function MakePdf(ParamArray pageTexts As String()) As Byte()
        Dim builder As New PdfDocumentBuilder()
        Dim font = builder.AddStandard14Font(Fonts.Standard14Fonts.Standard14Font.Helvetica)
        For Each pageText In pageTexts
            builder.AddPage(Content.PageSize.A4).AddText(pageText, 12, New PdfPoint(60, 700), font)
        Next
        Return builder.Build()
    End Function

    Public Function PageTexts(pdfPath As String) As List(Of String)
        ' The file is read into memory first, so the returned list does not depend on any handle
        ' still open on the PDF.
        Using document = PdfDocument.Open(File.ReadAllBytes(pdfPath))
            Return document.GetPages().Select(Function(p) p.Text).ToList()
        End Using
    End Function
End Module
