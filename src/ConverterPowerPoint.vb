' Converts a presentation to PDF using a PowerPoint instance that is created and quit within one
' call. Export failures are printed and rethrown, and the Finally block always closes and releases
' what was opened.
Imports Microsoft.Office.Interop.PowerPoint
Imports Microsoft.Office.Core

Public Class ConverterPowerPoint
    Public Shared Sub ConvertPowerPointToPDF(pptPath As String, pdfPath As String)
        Dim powerPointApp As Microsoft.Office.Interop.PowerPoint.Application = Nothing
        Dim presentation As Presentation = Nothing

        Try
            powerPointApp = New Microsoft.Office.Interop.PowerPoint.Application()
            ' The ReadOnly, Untitled and WithWindow arguments are all msoFalse, so the file opens
            ' editable, under its own name, with no window. The export then writes all slides one
            ' per page at screen intent, without frames, hidden slides or document properties. It
            ' keeps structure tags, turns missing fonts into bitmaps, and does not produce PDF/A.
            presentation = powerPointApp.Presentations.Open(pptPath, MsoTriState.msoFalse, MsoTriState.msoFalse, MsoTriState.msoFalse)

            ' Save as PDF
            presentation.ExportAsFixedFormat(pdfPath, PpFixedFormatType.ppFixedFormatTypePDF, PpFixedFormatIntent.ppFixedFormatIntentScreen, MsoTriState.msoFalse, PpPrintHandoutOrder.ppPrintHandoutVerticalFirst, PpPrintOutputType.ppPrintOutputSlides, MsoTriState.msoFalse, Nothing, PpPrintRangeType.ppPrintAll, "", False, True, True, True, False)
        Catch ex As Exception
            ' Failures are printed and passed on, so the caller can tell that no PDF was written.
            Console.WriteLine($"Error converting PowerPoint to PDF: {ex.Message}")
            Throw
        Finally
            ' Clean up
            If presentation IsNot Nothing Then
                ' The presentation is closed and released before PowerPoint quits, so the
                ' application is not shut down while it still holds an open presentation.
                presentation.Close()
                Runtime.InteropServices.Marshal.ReleaseComObject(presentation)
            End If
            If powerPointApp IsNot Nothing Then
                powerPointApp.Quit()
                Runtime.InteropServices.Marshal.ReleaseComObject(powerPointApp)
            End If
            GC.Collect()
            GC.WaitForPendingFinalizers()
        End Try
    End Sub
End Class
