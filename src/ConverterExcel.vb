' Converts an Excel workbook to a PDF by driving a hidden Excel instance through COM interop.
' ConvertExcelToPDF creates the application, opens the file read-only and passes the workbook to
' ProcessAndExportWorkbook. That method runs ProcessWorksheet on each sheet and then exports the
' whole workbook. ProcessWorksheet limits the print area to the used cells, trims trailing blank
' rows and columns, and sets header and footer handling, margins, fit-to-width scaling and
' orientation. Per-sheet failures are logged and skipped, while failures to create, open or export
' end in a message box from the entry point instead of being rethrown.
Imports Microsoft.Office.Interop
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Core

Public Class ConverterExcel
    Public Shared Sub ConvertExcelToPDF(excelPath As String, pdfPath As String, removeHeadersFooters As Boolean)
        Dim excelApp As Excel.Application = Nothing
        Dim workbook As Excel.Workbook = Nothing

        Try
            LogMessage("Starting Excel to PDF conversion")
            LogMessage($"Input file: {excelPath}")
            LogMessage($"Output file: {pdfPath}")

            excelApp = CreateExcelApplication()
            ' CreateExcelApplication signals failure with Nothing rather than an exception, so the
            ' failure is turned into one here to reach the shared error handling.
            If excelApp Is Nothing Then
                Throw New Exception("Failed to create Excel application")
            End If

            workbook = OpenWorkbook(excelApp, excelPath)
            If workbook Is Nothing Then
                Throw New Exception("Failed to open workbook")
            End If

            ' The suffix test ignores case, so "Sales.XLSB" gets the scanned range in
            ' ProcessWorksheet, while every other extension uses Excel's UsedRange.
            ProcessAndExportWorkbook(workbook, pdfPath, removeHeadersFooters, excelPath.EndsWith(".xlsb", StringComparison.OrdinalIgnoreCase))

            LogMessage("Conversion completed successfully")
        Catch ex As Exception
            LogMessage($"Error in ConvertExcelToPDF: {ex.Message}")
            LogMessage($"Stack Trace: {ex.StackTrace}")
            ' The error is shown to the user and not rethrown, so callers return normally whether
            ' or not a PDF was written.
            MessageBox.Show($"Error converting Excel to PDF: {ex.Message}", "Conversion Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' The workbook reference is released before Quit and the application reference after
            ' it. The forced collection and the wait for finalizers let any remaining COM wrappers
            ' be finalized so the hidden Excel process can exit.
            SafeReleaseComObject(workbook)
            If excelApp IsNot Nothing Then
                Try
                    excelApp.Quit()
                Catch ex As Exception
                    LogMessage($"Error quitting Excel application: {ex.Message}")
                End Try
                SafeReleaseComObject(excelApp)
            End If
            GC.Collect()
            GC.WaitForPendingFinalizers()
        End Try
    End Sub

    Public Shared Function CreateExcelApplication() As Excel.Application
        Try
            Dim excelApp As New Excel.Application()
            ' Excel is hidden and alerts are off so no dialog can block the run, and macros are
            ' force-disabled for any file it opens.
            excelApp.Visible = False
            excelApp.DisplayAlerts = False
            excelApp.AutomationSecurity = MsoAutomationSecurity.msoAutomationSecurityForceDisable
            Return excelApp
        Catch ex As Exception
            LogMessage($"Error creating Excel application: {ex.Message}")
            Return Nothing
        End Try
    End Function

    Public Shared Function OpenWorkbook(excelApp As Excel.Application, filePath As String) As Excel.Workbook
        Try
            ' The file opens read-only without refreshing external links, and nothing here saves
            ' it, so the trimming and page setup only shape the exported copy.
            Return excelApp.Workbooks.Open(filePath, UpdateLinks:=False, ReadOnly:=True)
        Catch ex As Exception
            LogMessage($"Error opening workbook: {ex.Message}")
            Return Nothing
        End Try
    End Function

    Public Shared Sub ProcessAndExportWorkbook(workbook As Excel.Workbook, pdfPath As String, removeHeadersFooters As Boolean, isXLSB As Boolean)
        Try
            LogMessage("Starting workbook processing and export")

            For Each worksheet As Excel.Worksheet In workbook.Worksheets
                Try
                    ' A failing sheet is logged here after ProcessWorksheet has already logged it.
                    ' The sheet keeps whatever settings were applied before the failure, and
                    ' export still goes ahead.
                    ProcessWorksheet(worksheet, removeHeadersFooters, isXLSB)
                Catch ex As Exception
                    LogMessage($"Error processing worksheet '{worksheet.Name}': {ex.Message}")
                End Try
            Next

            ' The whole workbook is exported, each sheet using the print area and page setup set
            ' above.
            workbook.ExportAsFixedFormat(Excel.XlFixedFormatType.xlTypePDF, pdfPath)

            LogMessage("Workbook exported to PDF successfully")
        Catch ex As Exception
            LogMessage($"Error in ProcessAndExportWorkbook: {ex.Message}")
            LogMessage($"Stack Trace: {ex.StackTrace}")
            ' The exception is rethrown so ConvertExcelToPDF reports it and still runs its
            ' cleanup.
            Throw
        End Try
    End Sub

    Public Shared Sub ProcessWorksheet(worksheet As Excel.Worksheet, removeHeadersFooters As Boolean, isXLSB As Boolean)
        Try
            LogMessage($"Processing worksheet: {worksheet.Name}")

            Dim usedRange As Excel.Range
            If isXLSB Then
                usedRange = GetActualUsedRange(worksheet)
            Else
                usedRange = worksheet.UsedRange
            End If

            RemoveEmptyRowsAndColumns(usedRange)
            ' Address() gives an absolute reference such as "$A$1:$D$20", so printing is limited
            ' to that block.
            worksheet.PageSetup.PrintArea = usedRange.Address()

            If removeHeadersFooters Then
                RemoveHeadersAndFooters(worksheet)
            Else
                AdjustForHeadersAndFooters(worksheet)
            End If

            ' Turning Zoom off lets the FitTo settings apply: one page wide, and False for the
            ' height allows as many pages tall as the data needs.
            worksheet.PageSetup.Zoom = False
            worksheet.PageSetup.FitToPagesWide = 1
            worksheet.PageSetup.FitToPagesTall = False

            ' At 0.25 inch, or 18 points, the side margins are the same in both header modes.
            worksheet.PageSetup.LeftMargin = worksheet.Application.InchesToPoints(0.25)
            worksheet.PageSetup.RightMargin = worksheet.Application.InchesToPoints(0.25)
            ' Kept headers and footers keep the 1-inch margins AdjustForHeadersAndFooters set.
            If removeHeadersFooters Then
                worksheet.PageSetup.TopMargin = worksheet.Application.InchesToPoints(0.5)
                worksheet.PageSetup.BottomMargin = worksheet.Application.InchesToPoints(0.5)
            End If

            ' Width and Height are in points, so a range 600 wide by 400 tall prints landscape,
            ' and equal sizes fall to portrait.
            If usedRange.Width > usedRange.Height Then
                worksheet.PageSetup.Orientation = Excel.XlPageOrientation.xlLandscape
            Else
                worksheet.PageSetup.Orientation = Excel.XlPageOrientation.xlPortrait
            End If

            LogMessage($"Finished processing worksheet: {worksheet.Name}")
        Catch ex As Exception
            LogMessage($"Error processing worksheet '{worksheet.Name}': {ex.Message}")
            Throw
        End Try
    End Sub

    Private Shared Function GetActualUsedRange(worksheet As Excel.Worksheet) As Excel.Range
        Try
            LogMessage($"Getting actual used range for worksheet: {worksheet.Name}")

            Dim maxRow As Long = 1
            Dim maxColumn As Long = 1

            ' Get last non-empty row
            maxRow = CType(worksheet.Cells(worksheet.Rows.Count, 1), Excel.Range).End(Excel.XlDirection.xlUp).Row

            ' Get last non-empty column
            maxColumn = CType(worksheet.Cells(1, worksheet.Columns.Count), Excel.Range).End(Excel.XlDirection.xlToLeft).Column

            ' Check each column for its last non-empty row
            For col As Long = 1 To maxColumn
                ' End(xlUp) from a column's bottom cell lands on its last filled cell, or on row 1
                ' when the column is empty. The width comes from row 1 alone, and each column
                ' within it may raise maxRow past column A's end. Example: A1:A5 and C1:C9 filled
                ' gives maxRow 5, maxColumn 3, then 9, so the range is A1:C9.
                Dim lastNonEmptyRow As Long = CType(worksheet.Cells(worksheet.Rows.Count, col), Excel.Range).End(Excel.XlDirection.xlUp).Row
                If lastNonEmptyRow > maxRow Then
                    maxRow = lastNonEmptyRow
                End If
            Next

            ' Handle empty sheet case
            If maxRow = 1 And maxColumn = 1 Then
                ' An empty sheet and a sheet holding only A1 both end here, and both give the same
                ' one-cell range.
                Return worksheet.Range("A1")
            Else
                Return worksheet.Range(worksheet.Cells(1, 1), worksheet.Cells(maxRow, maxColumn))
            End If
        Catch ex As Exception
            LogMessage($"Error getting actual used range: {ex.Message}")
            ' Any failure falls back to Excel's own UsedRange so the sheet can still be processed.
            Return worksheet.UsedRange
        End Try
    End Function

    Public Shared Sub RemoveEmptyRowsAndColumns(usedRange As Excel.Range)
        Try
            LogMessage("Removing empty rows and columns")

            ' The counts are taken once. Both loops walk from the last index down so a deletion
            ' never shifts an index still to be visited. Each loop stops at the first non-blank
            ' row or column, so only trailing blanks are removed and blank rows or columns inside
            ' the data stay.
            Dim rowCount As Integer = usedRange.Rows.Count
            Dim colCount As Integer = usedRange.Columns.Count

            ' Get WorksheetFunction reference
            Dim wf As Excel.WorksheetFunction
            wf = usedRange.Worksheet.Application.WorksheetFunction

            ' Remove empty rows from bottom to top
            For i As Integer = rowCount To 1 Step -1
                ' CountA counts non-empty cells, so zero means this row of the range is entirely
                ' blank.
                If wf.CountA(usedRange.Rows(i)) = 0 Then
                    usedRange.Rows(i).Delete()
                Else
                    Exit For
                End If
            Next

            ' Remove empty columns from right to left
            For i As Integer = colCount To 1 Step -1
                If wf.CountA(usedRange.Columns(i)) = 0 Then
                    usedRange.Columns(i).Delete()
                Else
                    Exit For
                End If
            Next

            LogMessage("Finished removing empty rows and columns")
        Catch ex As Exception
            ' Errors are only logged, which leaves the range untrimmed but lets ProcessWorksheet
            ' carry on.
            LogMessage($"Error in RemoveEmptyRowsAndColumns: {ex.Message}")
        End Try
    End Sub

    Public Shared Sub RemoveHeadersAndFooters(worksheet As Excel.Worksheet)
        Try
            LogMessage($"Removing headers and footers from worksheet: {worksheet.Name}")

            ' Reset header/footer for consistency (no content)
            worksheet.PageSetup.LeftHeader = ""
            ' Only the six text sections are emptied. Margins are left to ProcessWorksheet, which
            ' then sets 0.5 inch top and bottom.
            worksheet.PageSetup.CenterHeader = ""
            worksheet.PageSetup.RightHeader = ""
            worksheet.PageSetup.LeftFooter = ""
            worksheet.PageSetup.CenterFooter = ""
            worksheet.PageSetup.RightFooter = ""
        Catch ex As Exception
            LogMessage($"Error removing headers and footers: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' This sets one-inch top and bottom body margins (72 points) and places the header and footer
    ''' half an inch from the page edge. That leaves room for the existing header and footer text,
    ''' which is kept unchanged.
    ''' </summary>
    Public Shared Sub AdjustForHeadersAndFooters(worksheet As Excel.Worksheet)
        Try
            LogMessage($"Adjusting for headers and footers in worksheet: {worksheet.Name}")

            ' Add space for headers and footers
            worksheet.PageSetup.TopMargin = worksheet.Application.InchesToPoints(1)
            worksheet.PageSetup.BottomMargin = worksheet.Application.InchesToPoints(1)
            worksheet.PageSetup.HeaderMargin = worksheet.Application.InchesToPoints(0.5)
            worksheet.PageSetup.FooterMargin = worksheet.Application.InchesToPoints(0.5)
        Catch ex As Exception
            LogMessage($"Error adjusting for headers and footers: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' This lowers the COM wrapper's reference count and logs instead of throwing, so it can run
    ''' inside Finally blocks. Clearing obj only affects this ByVal copy, not the caller's variable.
    ''' </summary>
    Public Shared Sub SafeReleaseComObject(obj As Object)
        Try
            If obj IsNot Nothing Then
                Marshal.ReleaseComObject(obj)
            End If
        Catch ex As Exception
            LogMessage($"Error releasing COM object: {ex.Message}")
        Finally
            obj = Nothing
        End Try
    End Sub

    Public Shared Sub LogMessage(message As String)
        ' Each message goes to the console with a local timestamp down to milliseconds.
        Console.WriteLine($"{DateTime.Now:yyyy-MM-dd HH:mm:ss.fff} - {message}")
    End Sub
End Class
