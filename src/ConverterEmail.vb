Imports System.IO
Imports System.Threading
Imports System.Runtime.InteropServices
Imports Word = Microsoft.Office.Interop.Word
Imports System.Text.RegularExpressions
Imports System.Text
Imports iText.Kernel.Pdf
Imports iText.Kernel.Pdf.Canvas
Imports iText.Layout.Element
Imports iText.Layout.Properties

''' <summary>
''' Converts saved e-mails to PDF through Word, or stamps an existing scanned PDF, using the fields
''' of a HeaderInfo.
''' </summary>
Public Class ConverterEmail

#Region "conversao email para pdf"
    ' Win32 API declaration
    Private Declare Function GetWindowThreadProcessId Lib "user32.dll" (ByVal hWnd As IntPtr, ByRef lpdwProcessId As Integer) As Integer

    ''' <summary>
    ''' Scanning mode stamps an existing PDF from the same folder. Otherwise Word opens the e-mail
    ''' text and exports it to outputPath.
    ''' </summary>
    Public Shared Sub ConvertEmailToPDF(ByVal mailPath As String, ByVal outputPath As String, ByVal headerInfo As HeaderInfo)
        Console.WriteLine($"ConvertEmailToPDF called. IsDigitalizacao: {headerInfo.IsDigitalizacao}")
        Console.WriteLine($"Original input path: {mailPath}")

        If headerInfo.IsDigitalizacao Then
            ' Find the first PDF file in the directory
            Dim pdfDirectory As String = Path.GetDirectoryName(mailPath)
            ' Only the folder of mailPath is used in this mode. The first PDF that GetFiles
            ' returns is stamped, and the order of that list is not guaranteed when the folder
            ' holds several PDFs.
            Dim pdfFiles As String() = Directory.GetFiles(pdfDirectory, "*.pdf")

            If pdfFiles.Length > 0 Then
                Dim actualPdfPath As String = pdfFiles(0)
                Console.WriteLine($"Found PDF file: {actualPdfPath}")

                Console.WriteLine("Digitalizacao mode: Adding header to existing PDF")
                AddHeaderToExistingPDF(actualPdfPath, outputPath, headerInfo)

                ' Rename the output file to match the input file name
                If Path.GetFullPath(outputPath).ToLower() <> Path.GetFullPath(actualPdfPath).ToLower() Then
                    ' The stamped copy takes the scanned file's name inside the output folder,
                    ' overwriting any file of that name. If that folder is the input folder, the
                    ' source PDF itself is replaced. The paths are compared in full, so two
                    ' spellings of the same file are one; the case-insensitive test follows
                    ' Windows path rules.
                    File.Copy(outputPath, Path.Combine(Path.GetDirectoryName(outputPath), Path.GetFileName(actualPdfPath)), True)
                    File.Delete(outputPath)
                End If
            Else
                Console.WriteLine("Error: No PDF file found in the directory")
                Return
            End If
        Else
            Console.WriteLine("Non-Digitalizacao mode: Converting email to PDF")

            Dim wordApp As Word.Application = Nothing
            Dim doc As Word.Document = Nothing
            Dim wordProcess As Process = Nothing
            ' GetTempFileName creates an empty file straight away. The Finally block deletes it on
            ' every path, including failures before it is filled.
            Dim tempFilePath As String = Path.GetTempFileName()

            Try
                wordApp = New Word.Application()
                ' Together with the pauses after Open and after the header, this adds about three
                ' seconds to each conversion.
                Thread.Sleep(2000)
                wordApp.Visible = False

                ' The process is looked up from Word's window so that cleanup can kill it if Quit
                ' leaves it running. A Nothing result just skips the kill.
                wordProcess = GetWordProcess(wordApp)

                If Not File.Exists(mailPath) Then
                    Throw New FileNotFoundException($"The file '{mailPath}' was not found.")
                End If

                Dim fileContent As String = File.ReadAllText(mailPath)
                ' Everything before the first "MIME-Version: 1.0" is dropped so Word opens the
                ' temp file starting at the MIME headers. A file without that marker throws here to
                ' the caller, and no PDF is produced.
                Dim mimeIndex As Integer = fileContent.IndexOf("MIME-Version: 1.0")

                If mimeIndex <> -1 Then
                    Dim processedContent As String = fileContent.Substring(mimeIndex)
                    File.WriteAllText(tempFilePath, processedContent)
                Else
                    Throw New InvalidOperationException("MIME-Version: 1.0 not found in the email file.")
                End If

                doc = wordApp.Documents.Open(tempFilePath)
                Thread.Sleep(500)

                ResizeImages(doc)
                AddCustomHeaderToWord(doc, headerInfo)
                Thread.Sleep(500)

                doc.ExportAsFixedFormat(outputPath, Word.WdExportFormat.wdExportFormatPDF)

            Catch comEx As COMException
                Console.WriteLine($"COM Error in ConvertEmailToPDF: {comEx.Message} (HRESULT: {comEx.HResult})")
                Throw
            Catch ex As Exception
                Console.WriteLine($"Error in ConvertEmailToPDF: {ex.Message}")
                Throw
            Finally
                CleanupWordObjects(doc, wordApp, wordProcess)

                If File.Exists(tempFilePath) Then
                    File.Delete(tempFilePath)
                End If
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Writes a copy of inputPath to outputPath with a single-line header band on the first page
    ''' only.
    ''' </summary>
    Public Shared Sub AddHeaderToExistingPDF(ByVal inputPath As String, ByVal outputPath As String, ByVal headerInfo As HeaderInfo)
        Console.WriteLine($"AddHeaderToExistingPDF called. Input: {inputPath}, Output: {outputPath}")

        Try
            ' inputPath and outputPath must be different files, because the input is still being
            ' read while the output is written. The stamped PDF is only complete once these Using
            ' blocks dispose.
            Using pdfReader As New PdfReader(inputPath)
                Using pdfWriter As New PdfWriter(outputPath)
                    Using pdfDocument As New PdfDocument(pdfReader, pdfWriter)
                        Console.WriteLine($"PDF opened successfully. Number of pages: {pdfDocument.GetNumberOfPages()}")

                        Dim firstPage As PdfPage = pdfDocument.GetFirstPage()
                        Dim pageSize As iText.Kernel.Geom.Rectangle = firstPage.GetPageSize()
                        Console.WriteLine($"Page size: {pageSize.GetWidth()}x{pageSize.GetHeight()}")

                        Dim headerHeight As Single = 50 ' Adjust this value as needed

                        ' Move the page content down: the matrix goes in a stream ahead of the
                        ' content and the state is restored in a stream after it.
                        Dim canvas As New PdfCanvas(firstPage.NewContentStreamBefore(), firstPage.GetResources(), pdfDocument)
                        canvas.SaveState()
                        canvas.ConcatMatrix(1, 0, 0, 1, 0, -headerHeight) ' Move down by adjusting the Y-coordinate
                        canvas = New PdfCanvas(firstPage.NewContentStreamAfter(), firstPage.GetResources(), pdfDocument)
                        canvas.RestoreState()

                        ' Add header in the "new" space
                        Dim layoutCanvas As New iText.Layout.Canvas(New PdfCanvas(firstPage), New iText.Kernel.Geom.Rectangle(0, pageSize.GetHeight() - headerHeight, pageSize.GetWidth(), headerHeight))

                        AddHeaderToCanvas(layoutCanvas, headerInfo, New iText.Kernel.Geom.Rectangle(0, 0, pageSize.GetWidth(), headerHeight))

                        layoutCanvas.Close()
                        Console.WriteLine("Header added successfully to PDF")
                    End Using
                End Using
            End Using
        Catch ex As Exception
            Console.WriteLine($"Error in AddHeaderToExistingPDF: {ex.Message}")
            Console.WriteLine(ex.StackTrace)
            Throw
        End Try
    End Sub

    Private Shared Sub AddHeaderToCanvas(ByVal canvas As iText.Layout.Canvas, ByVal headerInfo As HeaderInfo, ByVal pageSize As iText.Kernel.Geom.Rectangle)
        Dim paragraph As New Paragraph()
        paragraph.SetTextAlignment(TextAlignment.CENTER)
        paragraph.SetFontSize(8)
        paragraph.SetMargin(0)
        paragraph.SetPaddingBottom(0) ' Remove bottom padding
        paragraph.SetMultipliedLeading(0.9) ' Adjust line spacing if needed

        Dim headerText As New StringBuilder()

        ' The text always starts with the date, so every later field is preceded by " - ".
        headerText.Append("Data: " + DateTime.Now.ToString("dd-MM-yyyy"))

        If Not String.IsNullOrEmpty(headerInfo.UnidadeOrganica) Then
            If headerText.Length > 0 Then headerText.Append(" - ")
            headerText.Append(headerInfo.UnidadeOrganica)
        End If

        If Not String.IsNullOrEmpty(headerInfo.Magistrado) Then
            If headerText.Length > 0 Then headerText.Append(" - ")
            headerText.Append("Magistrado: " + headerInfo.Magistrado)
        End If

        If Not String.IsNullOrEmpty(headerInfo.ResultDetails1) Then
            If headerText.Length > 0 Then headerText.Append(" - ")
            ' NUIPC is upper-cased here, as in the Word header.
            headerText.Append("NUIPC: " + headerInfo.ResultDetails1.ToUpper())
        End If

        If Not String.IsNullOrEmpty(headerInfo.HeaderText) Then
            If headerText.Length > 0 Then headerText.Append(" - ")
            headerText.Append("Referência: " + headerInfo.HeaderText)
        End If

        paragraph.Add(headerText.ToString())
        canvas.Add(paragraph)

        ' DigiType, when present, is drawn as a second centred line under the main header text.
        If Not String.IsNullOrEmpty(headerInfo.DigiType) Then
            Dim digiTypeParagraph As New Paragraph()
            digiTypeParagraph.SetTextAlignment(TextAlignment.CENTER)
            digiTypeParagraph.SetFontSize(8)
            digiTypeParagraph.SetMargin(0)
            digiTypeParagraph.SetPaddingTop(0) ' Remove top padding
            digiTypeParagraph.SetMultipliedLeading(0.9) ' Adjust line spacing if needed
            digiTypeParagraph.Add(headerInfo.DigiType)
            canvas.Add(digiTypeParagraph)
        End If
    End Sub

    ''' <summary>
    ''' Shrinks oversized inline pictures so each fits the page's text area.
    ''' </summary>
    Private Shared Sub ResizeImages(ByVal Document As Word.Document)
        ' The usable area is the page minus margins, gutter and a further 50 points. Example: A4
        ' (595 x 842) with 72-point margins and no gutter gives 401 wide by 648 high.
        Dim pageHeight As Double = Document.PageSetup.PageHeight - (Document.PageSetup.TopMargin + Document.PageSetup.BottomMargin + 50)
        Dim pageWidth As Double = Document.PageSetup.PageWidth - (Document.PageSetup.LeftMargin + Document.PageSetup.RightMargin + Document.PageSetup.Gutter + 50)
        ' Resize InlineShapes
        For i As Integer = 1 To Document.InlineShapes.Count
            ' Only embedded and linked pictures are considered. Other inline shapes keep their
            ' size.
            If Document.InlineShapes(i).Type = Word.WdInlineShapeType.wdInlineShapePicture Or
            Document.InlineShapes(i).Type = Word.WdInlineShapeType.wdInlineShapeLinkedPicture Then
                Dim ils As Word.InlineShape = Document.InlineShapes(i)

                ' Images already inside the area are left alone. Images are never enlarged.
                If ils.Width > pageWidth Or ils.Height > pageHeight Then
                    ' Maintain aspect ratio
                    ils.LockAspectRatio = Microsoft.Office.Core.MsoTriState.msoTrue
                    Dim ratioX As Double = pageWidth / ils.Width
                    Dim ratioY As Double = pageHeight / ils.Height

                    ' Only the tighter axis is set, and the locked aspect ratio makes Word adjust
                    ' the other. Example: 1000 x 500 in a 401 x 648 area gives ratioX 0.401 and
                    ' ratioY 1.296, so the width becomes 401 and the height follows to about
                    ' 200.5.
                    If ratioX < ratioY Then
                        ils.Width = ils.Width * ratioX
                    Else
                        ils.Height = ils.Height * ratioY
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds a bordered one-cell table in the first-page header. Nothing changes when EnableHeader
    ''' is False.
    ''' </summary>
    Private Shared Sub AddCustomHeaderToWord(ByVal doc As Word.Document, ByVal headerInfo As HeaderInfo)
        If headerInfo.EnableHeader Then
            ' Get the first section of the document
            Dim section As Word.Section = doc.Sections(1)

            ' Set the header to be different for the first page
            section.PageSetup.DifferentFirstPageHeaderFooter = True

            ' Clear any existing headers
            Dim header As Word.HeaderFooter = section.Headers(Word.WdHeaderFooterIndex.wdHeaderFooterFirstPage)
            ' Only the first-page header is cleared and replaced. The other pages keep whatever
            ' headers the document already had.
            header.Range.Delete()

            ' Add table to the header
            Dim table As Word.Table = header.Range.Tables.Add(header.Range, 1, 1)

            ' Add borders to the table
            table.Borders.Enable = True
            table.Borders.OutsideLineStyle = Word.WdLineStyle.wdLineStyleSingle
            table.Borders.OutsideLineWidth = Word.WdLineWidth.wdLineWidth150pt

            ' Set the table alignment and preferred width
            table.Rows.SetLeftIndent(0, Word.WdRulerStyle.wdAdjustNone)
            table.PreferredWidth = doc.PageSetup.PageWidth - doc.PageSetup.LeftMargin - doc.PageSetup.RightMargin
            table.AllowAutoFit = False

            ' Set content in the single cell
            Dim cellRange As Word.Range = table.Cell(1, 1).Range
            Dim cellText As StringBuilder = New StringBuilder()

            ' Add "Registo de Entrada" as the first line
            cellText.AppendLine("Registo de Entrada")

            ' Add Unidade Comarca, Nucleo, and Seccao on a single line
            Dim locationInfo As New StringBuilder()
            ' Each field appears only when its Display flag is set and its value is not empty.
            ' Separators are added only between fields that are present.
            If headerInfo.DisplayUnidadeComarca AndAlso Not String.IsNullOrEmpty(headerInfo.UnidadeComarca) Then
                locationInfo.Append(headerInfo.UnidadeComarca)
            End If
            If headerInfo.DisplayUnidadeNucleo AndAlso Not String.IsNullOrEmpty(headerInfo.UnidadeNucleo) Then
                If locationInfo.Length > 0 Then locationInfo.Append(" - ")
                locationInfo.Append(headerInfo.UnidadeNucleo)
            End If
            If headerInfo.DisplayUnidadeSeccao AndAlso Not String.IsNullOrEmpty(headerInfo.UnidadeSeccao) Then
                If locationInfo.Length > 0 Then locationInfo.Append(" - ")
                locationInfo.Append(headerInfo.UnidadeSeccao)
            End If
            If locationInfo.Length > 0 Then
                cellText.AppendLine(locationInfo.ToString())
            End If

            Dim lines As List(Of String) = New List(Of String)()

            ' Linha 1 - Área Processual + Utilizador + Data Registo
            Dim line1 As New StringBuilder()
            If headerInfo.DisplayAreaProcessual AndAlso Not String.IsNullOrEmpty(headerInfo.AreaProcessual) Then
                line1.Append(headerInfo.AreaProcessual)
            End If
            If headerInfo.DisplayUserName Then
                If line1.Length > 0 Then line1.Append(" - ")
                ' This is the Windows logon name of the account running the conversion,
                ' upper-cased.
                line1.Append(Environment.UserName.ToUpper())
            End If
            If headerInfo.DisplayDataRegisto Then
                If line1.Length > 0 Then line1.Append(" - ")
                line1.Append("Data Registo: " + DateTime.Now.ToString("dd-MM-yyyy"))
            End If
            If line1.Length > 0 Then lines.Add(line1.ToString())

            ' Linha 2 - Apresentante + Magistrado + Unidade Orgânica
            Dim line2 As New StringBuilder()
            If headerInfo.DisplayApresentante AndAlso Not String.IsNullOrEmpty(headerInfo.Apresentante) Then
                line2.Append("Apresentante: " + headerInfo.Apresentante)
            End If
            If headerInfo.DisplayMagistrado AndAlso Not String.IsNullOrEmpty(headerInfo.Magistrado) Then
                If line2.Length > 0 Then line2.Append(" - ")
                line2.Append("Magistrado: " + headerInfo.Magistrado)
            End If
            If headerInfo.DisplayUnidadeOrganica AndAlso Not String.IsNullOrEmpty(headerInfo.UnidadeOrganica) Then
                If line2.Length > 0 Then line2.Append(" - ")
                line2.Append(headerInfo.UnidadeOrganica)
            End If
            If line2.Length > 0 Then lines.Add(line2.ToString())

            ' Linha 3 - Observações + NUIPC + Referência
            Dim line3 As New StringBuilder()
            If headerInfo.DisplayObservacoes AndAlso Not String.IsNullOrEmpty(headerInfo.Observacoes) Then
                line3.Append(headerInfo.Observacoes)
            End If
            If headerInfo.DisplayNuipcText AndAlso Not String.IsNullOrEmpty(headerInfo.ResultDetails1) Then
                If line3.Length > 0 Then line3.Append(" - ")
                line3.Append("NUIPC: " + headerInfo.ResultDetails1.ToUpper())
            End If
            If headerInfo.DisplayReferencia AndAlso Not String.IsNullOrEmpty(headerInfo.HeaderText) Then
                If line3.Length > 0 Then line3.Append(" - ")
                line3.Append("Referência: " + headerInfo.HeaderText)
            End If
            If line3.Length > 0 Then lines.Add(line3.ToString())


            ' cellText already ends with a line break from AppendLine, so the detail lines start
            ' on their own paragraphs.
            cellText.Append(String.Join(vbCrLf, lines))

            cellRange.Text = cellText.ToString()

            ' Format text in the cell
            FormatHeaderText(cellRange)

            ' Set cell padding to minimize extra space
            table.Cell(1, 1).TopPadding = 2
            table.Cell(1, 1).BottomPadding = 2
            table.Cell(1, 1).LeftPadding = 4
            table.Cell(1, 1).RightPadding = 4

            ' Ensure the table doesn't autofit in a way that adds extra space
            table.AutoFitBehavior(Word.WdAutoFitBehavior.wdAutoFitFixed)

            ' Remove any space after the header content
            header.Range.ParagraphFormat.SpaceAfter = 0
        End If
    End Sub

#Region "Formatar Cabecalho"
    ''' <summary>
    ''' Paragraphs 1 and 2 are always styled as title lines. When no location line was added,
    ''' paragraph 2 is the first detail line and gets the bold, centred title style.
    ''' </summary>
    Private Shared Sub FormatHeaderText(ByVal cellRange As Word.Range)
        ' Formatar as duas primeiras linhas (título e subtítulo) com 10 e negrito e alinhamento centrado
        For i As Integer = 1 To 2
            With cellRange.Paragraphs(i).Range.Font
                .Name = "Tahoma"
                .Size = 10 ' Definir o tamanho da fonte para ambas as linhas
                .Bold = True
            End With
            cellRange.Paragraphs(i).Alignment = Word.WdParagraphAlignment.wdAlignParagraphCenter ' Alinhamento centrado
        Next

        ' Adicionar espaçamento extra após a segunda linha
        cellRange.Paragraphs(2).SpaceAfter = 22

        ' Formatar as linhas restantes sem negrito, alinhadas à esquerda e com espaçamento uniforme
        For i As Integer = 3 To cellRange.Paragraphs.Count
            With cellRange.Paragraphs(i).Range.Font
                .Name = "Tahoma"
                .Size = 10
                .Bold = 0
                .Italic = 0
                .Color = Word.WdColor.wdColorBlack
            End With

            cellRange.Paragraphs(i).Alignment = Word.WdParagraphAlignment.wdAlignParagraphLeft ' Linhas restantes à esquerda
            cellRange.Paragraphs(i).SpaceBefore = 0 ' Remover qualquer espaço antes
            cellRange.Paragraphs(i).SpaceAfter = 6 ' Adicionar espaço uniforme após cada linha
        Next

        ' Ajuste de linhas para evitar excesso de espaço entre elas
        cellRange.ParagraphFormat.LineSpacingRule = Word.WdLineSpacing.wdLineSpaceSingle
    End Sub

#End Region

    ''' <summary>
    ''' GetWindowThreadProcessId writes the process id into processId. Any failure returns Nothing
    ''' instead of throwing.
    ''' </summary>
    Private Shared Function GetWordProcess(ByVal wordApp As Word.Application) As Process
        Try
            Dim processId As Integer = 0
            GetWindowThreadProcessId(wordApp.Application.Hwnd, processId)
            Return Process.GetProcessById(processId)
        Catch ex As Exception
            Console.WriteLine($"Failed to get Word process: {ex.Message}")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Releases in a fixed order: document, then Word, then the process. The ByRef arguments are
    ''' set to Nothing so the caller's references are cleared too.
    ''' </summary>
    Private Shared Sub CleanupWordObjects(ByRef doc As Word.Document, ByRef wordApp As Word.Application, ByRef wordProcess As Process)
        ' Clean up document
        If doc IsNot Nothing Then
            ' Close is tried up to three times, one second apart. The COM object is released even
            ' if every attempt fails.
            For i As Integer = 1 To 3
                Try
                    doc.Close(Word.WdSaveOptions.wdDoNotSaveChanges)
                    Exit For
                Catch ex As Exception
                    Console.WriteLine($"Attempt {i} to close document failed: {ex.Message}")
                    If i = 3 Then
                        Console.WriteLine("Failed to close document after max retries.")
                    Else
                        Thread.Sleep(1000) ' Wait for 1 second before retrying
                    End If
                End Try
            Next
            Marshal.ReleaseComObject(doc)
            doc = Nothing
        End If

        ' Clean up Word application
        If wordApp IsNot Nothing Then
            ' Quit is retried the same way as Close, and the reference is released regardless of
            ' the outcome.
            For i As Integer = 1 To 3
                Try
                    wordApp.Quit()
                    Exit For
                Catch ex As Exception
                    Console.WriteLine($"Attempt {i} to quit Word application failed: {ex.Message}")
                    If i = 3 Then
                        Console.WriteLine("Failed to quit Word application after max retries.")
                    Else
                        Thread.Sleep(1000) ' Wait for 1 second before retrying
                    End If
                End Try
            Next
            Marshal.ReleaseComObject(wordApp)
            wordApp = Nothing
        End If

        ' Terminate the Word process if it still exists
        If wordProcess IsNot Nothing AndAlso Not wordProcess.HasExited Then
            Try
                wordProcess.Kill()
                Console.WriteLine("Word process forcefully terminated.")
            Catch ex As Exception
                Console.WriteLine($"Failed to forcefully terminate Word process: {ex.Message}")
            End Try
        End If

        ' Force garbage collection
        GC.Collect()
        GC.WaitForPendingFinalizers()
    End Sub
#End Region

End Class
