Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop.Word

Public Class ConverterWord
    ' This method uses Microsoft Word (via Office Interop) to convert a Word document to PDF.
    Public Shared Sub ConvertWordToPDF(wordPath As String, pdfPath As String)
        ' Both start as Nothing so Finally cleans up only what was created before any failure.
        Dim wordApp As Application = Nothing
        Dim wordDocument As Document = Nothing

        Try
            wordApp = New Application()

            wordApp.Visible = False
            wordDocument = wordApp.Documents.Open(wordPath)

            ' Export to PDF
            wordDocument.ExportAsFixedFormat(pdfPath, WdExportFormat.wdExportFormatPDF)
        Catch ex As Exception
            ' Handle any errors: printed, then passed on to the caller
            Console.WriteLine($"Error converting Word to PDF: {ex.Message}")
            Throw
        Finally
            ' Clean up
            If wordDocument IsNot Nothing Then
                ' Close the document without saving before quitting Word, so Word shows no save
                ' prompt.
                wordDocument.Close(SaveChanges:=False)
                Marshal.ReleaseComObject(wordDocument)
            End If
            If wordApp IsNot Nothing Then
                wordApp.Quit()
                Marshal.ReleaseComObject(wordApp)
            End If
            ' Collects leftover COM wrappers, such as the Documents collection, so the Word
            ' process can exit.
            GC.Collect()
            GC.WaitForPendingFinalizers()
        End Try
    End Sub

End Class
