' Extracts the plain text of a PDF with iText, reading pages in order and joining their text with
' no separator. An IOException causes up to three attempts in total, one second apart; the third
' failure is rethrown, and any other exception ends the call at once.
Imports System.IO
Imports System.Text.Json
Imports iText.Kernel.Pdf
Imports iText.Kernel.Pdf.Canvas.Parser
Imports iText.Layout
Imports iText.Kernel.Pdf.Canvas.Parser.Listener
Imports System.Text
Imports iText.IO.Font
''' <summary>
''' Liest den Text aus übergebenen PDF Dateien aus
''' </summary>
Public Class PDFProcessor


    Public Shared Function ExtractTextFromPDF(pdfPath As String) As String
        Dim textContent As New StringBuilder()
        Dim maxRetries As Integer = 3
        Dim success As Boolean = False
        Dim attempt As Integer = 0

        While Not success AndAlso attempt < maxRetries
            Try
                ' Text from a failed attempt is dropped, so a retry does not repeat it.
                textContent.Clear()
                Using pdfDoc As New PdfDocument(New PdfReader(pdfPath))
                    Dim numberOfPages As Integer = pdfDoc.GetNumberOfPages()
                    ' iText numbers pages from 1, so a document with no pages yields an empty
                    ' string.
                    For i As Integer = 1 To numberOfPages
                        Dim page As PdfPage = pdfDoc.GetPage(i)
                        Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                        textContent.Append(PdfTextExtractor.GetTextFromPage(page, strategy))
                    Next
                End Using
                success = True
            Catch ex As IOException
                attempt += 1
                ' Waits only between attempts, never after the last failure.
                If attempt < maxRetries Then
                    Threading.Thread.Sleep(1000)
                Else
                    Throw
                End If
            End Try
        End While

        Return textContent.ToString()
    End Function
End Class
