' Converts an image to a PDF by placing it as a shape on a new blank Word document and exporting
' that document. The Word instance is created and quit within this one call, and errors are
' rethrown after cleanup.
Imports Microsoft.Office.Interop

Public Class ConverterImage
    Public Shared Sub ConvertImageToPDF(imagePath As String, outputPath As String)
        Dim wordApp As Word.Application = Nothing
        Dim wordDoc As Word.Document = Nothing

        Try
            wordApp = New Word.Application()
            wordDoc = wordApp.Documents.Add()

            ' Add image to the document
            wordDoc.Shapes.AddPicture(imagePath)

            ' Save as PDF
            wordDoc.ExportAsFixedFormat(outputPath, Word.WdExportFormat.wdExportFormatPDF)
        Catch ex As Exception
            ' Errors are written to the console and passed on to the caller.
            Console.WriteLine($"Error converting image to PDF: {ex.Message}")
            Throw
        Finally
            ' Clean up
            If wordDoc IsNot Nothing Then
                ' False closes the document without saving it. Each COM object is released before
                ' the forced collection so Word can exit.
                wordDoc.Close(False)
                Runtime.InteropServices.Marshal.ReleaseComObject(wordDoc)
            End If
            If wordApp IsNot Nothing Then
                wordApp.Quit()
                Runtime.InteropServices.Marshal.ReleaseComObject(wordApp)
            End If
            GC.Collect()
            GC.WaitForPendingFinalizers()
        End Try
    End Sub
End Class
