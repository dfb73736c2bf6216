Imports System.IO
Imports System.Text
Imports CsvHelper
Imports CsvHelper.Configuration
Imports iText.Kernel.Font
Imports iText.Kernel.Geom
Imports iText.Kernel.Pdf
Imports iText.Layout
Imports iText.Layout.Element
Imports iText.Layout.Properties

Public Class ConverterCsv


    Public Shared Sub ConvertCsvToPdf(csvPath As String, pdfPath As String)
        Try
            Dim records = ReadCsvFile(csvPath)

            Using writer As New PdfWriter(pdfPath)
                Using pdfDoc As New PdfDocument(writer)
                    Dim document As New Document(pdfDoc, PageSize.A4.Rotate())
                    document.SetMargins(20, 20, 20, 20)

                    ' Create a table with the number of columns equal to the number of CSV fields
                    Dim table As New Table(UnitValue.CreatePercentArray(records(0).Count))
                    ' Percent arrays give every column an equal share, so the font size depends on
                    ' the total width only.
                    table.UseAllAvailableWidth()
                    table.SetFixedLayout()

                    ' Bold font for headers, regular font for cells
                    Dim font As PdfFont = PdfFontFactory.CreateFont("Helvetica-Bold")
                    Dim cellfont As PdfFont = PdfFontFactory.CreateFont("Helvetica")


              ' Calculate optimal font size
              Dim fontSize As Single = CalculateOptimalFontSize(records, document.GetPageEffectiveArea(PageSize.A4.Rotate()).GetWidth(), font, cellfont)


                    ' Add header cells
                    For Each header As String In records(0).Keys
                        Dim cell As New Cell()
                        cell.Add(New Paragraph(header).
                   SetFont(font).SetFontSize(fontSize))
                        cell.SetBackgroundColor(iText.Kernel.Colors.ColorConstants.LIGHT_GRAY)
                        table.AddHeaderCell(cell)
                    Next

                    ' Add data cells
                    For Each record As Dictionary(Of String, String) In records
                        For Each value As String In record.Values
                            Dim cell As New Cell()
                            cell.Add(New Paragraph(value).
                   SetFont(cellfont).SetFontSize(fontSize))
                            table.AddCell(cell)
                        Next
                    Next

                    document.Add(table)
                End Using
            End Using
        Catch ex As Exception
            ' Failures, such as a missing or empty file, are written to the console and passed on
            ' to the caller.
            Console.WriteLine($"Error converting CSV to PDF: {ex.Message}")
            Throw
        End Try
    End Sub

    Private Shared Function ReadCsvFile(filePath As String) As List(Of Dictionary(Of String, String))
        ' Determine file encoding
        Dim fileencoding As Encoding = DetermineFileEncoding(filePath)

        ' Determine delimiter
        Dim delimiter As Char = DetermineDelimiter(filePath, fileencoding)

        Using reader As New StreamReader(filePath, fileencoding)
            Dim config As New CsvConfiguration(Globalization.CultureInfo.InvariantCulture) With {
                .HasHeaderRecord = True,
                .MissingFieldFound = Nothing,
                .Delimiter = CStr(delimiter)
            }

            Using csv As New CsvReader(reader, config)
                Dim records As New List(Of Dictionary(Of String, String))

                ' Read the header
                csv.Read()
                csv.ReadHeader()
                Dim headers = csv.HeaderRecord

                ' Get data
                While csv.Read()
                    Dim record As New Dictionary(Of String, String)
                    For Each header As String In headers
                        ' Duplicate header names collapse into one key, so such files yield fewer
                        ' columns.
                        record(header) = csv.GetField(header)
                    Next
                    records.Add(record)
                End While

                ' A header with no data rows gives one empty row, so the header is still printed.
                If records.Count = 0 Then records.Add(headers.Distinct().ToDictionary(Function(h) h, Function(h) ""))

                Return records
            End Using
        End Using
    End Function

    Private Shared Function DetermineFileEncoding(filePath As String) As Encoding
        ' CurrentEncoding is only updated after the first Read. Without a byte order mark it stays
        ' Encoding.Default, the ANSI code page.
        Using reader As New StreamReader(filePath, Encoding.Default, True)
            reader.Read()
            Return reader.CurrentEncoding
        End Using
    End Function

    Private Shared Function DetermineDelimiter(filePath As String, fileEncoding As Encoding) As Char
        Dim possibleDelimiters As Char() = {","c, ";"c, ControlChars.Tab}
        Using reader As New StreamReader(filePath, fileEncoding)
            Dim firstLine = reader.ReadLine()

            If String.IsNullOrEmpty(firstLine) Then
                Return ","c ' Default delimiter if the first line is empty
            End If

            For Each delimiter As Char In possibleDelimiters
                ' Comma is tried first and quotes are ignored, so a semicolon file whose first
                ' line contains a comma is read as comma-delimited.
                If firstLine.Split(delimiter).Length > 1 Then
                    Return delimiter
                End If
            Next
        End Using
        Return ","c ' Default delimiter if none of the possible delimiters are found
    End Function


    ''' <summary>
    ''' Widths are measured at 12pt and scale linearly with size, so 12 times the ratio gives the
    ''' fitting size. For example, A4 landscape is 842pt wide; minus margins that leaves 802. With 5
    ''' columns, 762 is available; a 1524pt total gives 0.5, so 6pt. An all-empty table makes the
    ''' ratio infinite and keeps 12pt. Below 4pt the text wraps inside cells instead.
    ''' </summary>
    Private Shared Function CalculateOptimalFontSize(records As List(Of Dictionary(Of String, String)), pageWidth As Single, headerFont As PdfFont, cellFont As PdfFont) As Single
        Dim columnCount As Integer = records(0).Count
        Dim availableWidth As Single = pageWidth - (columnCount * 4 * 2) ' Subtracting padding on both sides of each column

        ' Calculate total width required for each column
        Dim columnWidths(columnCount - 1) As Single
        For Each record As Dictionary(Of String, String) In records
            Dim columnIndex As Integer = 0
            ' The column index follows each record's key order, the same order used for the header
            ' and data cells.
            For Each kvp As KeyValuePair(Of String, String) In record
                Dim headerWidth As Single = headerFont.GetWidth(kvp.Key, 12)
                Dim cellWidth As Single = cellFont.GetWidth(kvp.Value, 12)
                columnWidths(columnIndex) = Math.Max(columnWidths(columnIndex), Math.Max(headerWidth, cellWidth))
                columnIndex += 1
            Next
        Next

        ' Calculate total width required for all columns
        Dim totalWidth As Single = columnWidths.Sum()

        ' Calculate the scale factor to fit the table to the page width
        Dim scaleFactor As Single = Math.Min(1, availableWidth / totalWidth)

        ' Initial font size based on scale factor
        Dim initialFontSize As Single = 12 * scaleFactor

        ' Ensure the font size is within an acceptable range (4 to 12)
        Return Math.Max(4, Math.Min(12, initialFontSize))
    End Function

End Class
