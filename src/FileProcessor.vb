Imports System.IO
Imports System.Runtime.InteropServices
Imports iText.Kernel.Pdf
Imports iText.Kernel.Pdf.Navigation
Imports iText.Kernel.Utils
Imports iText.Kernel.Exceptions
Imports SharpCompress.Archives
Imports SharpCompress.Common

''' <summary>
''' This class reads its folders and options straight from the form's controls and shows message
''' boxes, so calls belong on the form's thread.
''' </summary>
Public Class FileProcessor
    Private formInstance As frmPesquisaN
    ''' <summary>
    ''' This delegate is invoked afresh at each use, so the header values are read at the moment of
    ''' the call and must not be Nothing.
    ''' </summary>
    Private getHeaderInfo As Func(Of HeaderInfo)

    Public Sub New(ByRef form As frmPesquisaN, getHeaderInfoFunc As Func(Of HeaderInfo))
        Me.formInstance = form
        Me.getHeaderInfo = getHeaderInfoFunc
    End Sub

    ' Function to save the file as and merge emails
    Public Function SaveAndMergeEmails() As String
        Dim strFolderPath As String = formInstance.txtStrHeaderExport.Text
        Dim outputFolderPath As String = formInstance.txtStrHeaderOutput.Text

        Dim mergedPDFPath As String = String.Empty

        Try
            formInstance.ShowProgress()

            ' Create directories if they don't exist
            If Not Directory.Exists(strFolderPath) Then Directory.CreateDirectory(strFolderPath)
            If Not Directory.Exists(outputFolderPath) Then Directory.CreateDirectory(outputFolderPath)

            ' Process the files in the folder
            Dim files As String() = Directory.GetFiles(strFolderPath)
            formInstance.UpdateProgress(0, files.Length)

            Dim filesProcessed As Integer = 0
            ' The file list was read before any conversion, so PDFs created in this loop are not
            ' visited again. The merge reads the folder afresh and picks them up.
            For Each filePath As String In files
                Try
                    ConvertFileToPDF(filePath, strFolderPath)
                    filesProcessed += 1
                    formInstance.UpdateProgress(filesProcessed, files.Length)
                Catch ex As Exception
                    Console.WriteLine($"Error converting file to PDF: {filePath}. Error: {ex.Message}")
                End Try
            Next

            ' Mesclar ou copiar PDFs com base no checkbox
            ' Verificar se o usuário marcou para não mesclar os PDFs
            If formInstance.chkSkipMergePDF.Checked Then
                ' Se o checkbox estiver marcado, copiar os PDFs
                mergedPDFPath = CopyPDFsToOutput(strFolderPath, outputFolderPath)
            Else
                ' Caso contrário, mesclar os PDFs
                mergedPDFPath = MergePDFs(strFolderPath, outputFolderPath)
            End If

            ' Verificação de erro
            If String.IsNullOrEmpty(mergedPDFPath) Then
                ' This lands in the outer Catch, so every failure reaches the caller as an empty
                ' string, and the Finally block still hides the progress display.
                Throw New Exception("Failed to merge or copy PDFs.")
            End If

            ' Move video/audio files
            MoveAudioVideoFiles(strFolderPath, outputFolderPath)

            ' Progress is forced to full even when some conversions failed.
            formInstance.UpdateProgress(files.Length, files.Length)

            ' Copy the new filename (without the path) to the clipboard
            Dim newFileName As String = Path.GetFileName(mergedPDFPath)
            ' Clipboard access needs an STA thread. A failure here also returns an empty string
            ' after the PDF exists.
            Clipboard.SetText(newFileName)
            Console.WriteLine($"Filename '{newFileName}' copied to clipboard")

            Return mergedPDFPath

        Catch ex As Exception
            Console.WriteLine($"Error in SaveAndMergeEmails: {ex.Message}")
            Return String.Empty
        Finally
            formInstance.HideProgress()
        End Try
    End Function

    ' Convert a file to PDF
    Private Sub ConvertFileToPDF(filePath As String, outputFolderPath As String)
        ' Matching is case-insensitive. A file with no extension yields an empty string and falls
        ' to Case Else.
        Dim fileExtension As String = Path.GetExtension(filePath).ToLower()
        Dim fileNameWithoutExtension As String = Path.GetFileNameWithoutExtension(filePath)
        Dim pdfPath As String = Path.Combine(outputFolderPath, fileNameWithoutExtension & ".pdf")

        If fileExtension <> ".pdf" Then
            ' The output name drops the extension. When that PDF already exists, as for "a.pdf"
            ' beside "a.docx" or "a.doc" beside "a.xls", the whole name is kept instead: "a.docx.pdf".
            If File.Exists(pdfPath) Then pdfPath = Path.Combine(outputFolderPath, Path.GetFileName(filePath) & ".pdf")
            Try
                Select Case fileExtension
                    Case ".mht"
                        ConverterEmail.ConvertEmailToPDF(filePath, pdfPath, getHeaderInfo.Invoke())
                    Case ".doc", ".docx", ".dot", ".dotx", ".docm", ".dotm", ".docb", ".rtf", ".txt", ".wps", ".odt", ".xml", ".html", ".htm", ".mhtml", ".epub", ".eml"
                        ConverterWord.ConvertWordToPDF(filePath, pdfPath)
                    Case ".xls", ".xlsx", ".xlsm", ".xlsb", ".xlt", ".xltx", ".xltm", ".ods", ".prn", ".slk", ".dif", ".xlam", ".xla", ".xlw", ".xlr", ".xlk"
                        ConverterExcel.ConvertExcelToPDF(filePath, pdfPath, True)
                    Case ".csv"
                        ConverterCsv.ConvertCsvToPdf(filePath, pdfPath)
                    Case ".ppt", ".pptx"
                        ConverterPowerPoint.ConvertPowerPointToPDF(filePath, pdfPath)
                    Case ".jpg", ".jpeg", ".bmp", ".gif", ".png", ".svg", ".webp", ".tif", ".tiff", ".emf", ".wmf", ".dib", ".rle", ".ico", ".icon", ".pcx", ".eps", ".raw"
                        ConverterImage.ConvertImageToPDF(filePath, pdfPath)
                    Case ".zip", ".7z", ".rar"
                        ProcessArchiveFile(filePath, outputFolderPath)
                    ' Media files are left in place here with one warning per file.
                    ' MoveAudioVideoFiles moves them after the merge.
                    Case ".mp4", ".mkv", ".flv", ".avi", ".wmv", ".mp3", ".wav", ".flac", ".aac", ".ogg", ".mov", ".m4v", ".3gp", ".webm", ".mpeg", ".mpg", ".vob", ".ogv", ".rm", ".rmvb", ".asf", ".ts", ".divx", ".dat", ".swf", ".mts", ".m2ts", ".dv", ".wma", ".m4a", ".alac", ".aiff", ".dsd", ".mid", ".midi", ".ra", ".ape", ".opus", ".amr", ".ac3", ".au", ".mp2", ".pcm"
                        ' Pula a conversão de arquivos de vídeo e áudio
                        MsgBox("Atenção: Video/audio detectados, verifique a pasta HabilusMail", MsgBoxStyle.Exclamation)
                    Case Else
                        Console.WriteLine($"Unsupported file type: {fileExtension}")
                End Select
            Catch ex As Exception
                Console.WriteLine($"Error in ConvertFileToPDF: {ex.Message}")
                ' A failed conversion left no PDF, so the user is told the merge lacks the file.
                If Not File.Exists(pdfPath) Then MessageBox.Show($"Error converting {Path.GetFileName(filePath)} to PDF: {ex.Message}", "Conversion Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

    ' Process archive files (zip, 7z, rar) and extract them
    Private Sub ProcessArchiveFile(archiveFilePath As String, outputFolderPath As String)
        ' The random folder name keeps extracted files apart from the export folder's own files.
        ' Because it sits inside the export folder, the PDFs moved out of it land where MergePDFs
        ' later looks.
        Dim tempExtractFolder As String = Path.Combine(outputFolderPath, Path.GetRandomFileName())
        Try
            Directory.CreateDirectory(tempExtractFolder)
            Using archive As IArchive = ArchiveFactory.Open(archiveFilePath)
                For Each entry As IArchiveEntry In archive.Entries
                    If Not entry.IsDirectory Then
                        entry.WriteToDirectory(tempExtractFolder, New ExtractionOptions() With {
                        .ExtractFullPath = True,
                        .Overwrite = True
                    })
                    End If
                Next
            End Using
            ' Conversion and moving must finish before the Finally block deletes the extraction
            ' folder. Anything not moved out, such as media files or unconverted originals from
            ' the archive, is discarded with it.
            ProcessDirectory(tempExtractFolder, outputFolderPath)
        Catch ex As Exception
            Console.WriteLine($"Error processing archive file {archiveFilePath}: {ex.Message}")
        Finally
            ' Recursive delete removes everything left from the archive, including files that
            ' could not be converted.
            If Directory.Exists(tempExtractFolder) Then Directory.Delete(tempExtractFolder, True)
        End Try
    End Sub

    ' Process directory to handle files in subdirectories
    Private Sub ProcessDirectory(directoryPath As String, mainDir As String)
        ' First, convert all files to PDF
        For Each filePath As String In Directory.GetFiles(directoryPath)
            If Path.GetExtension(filePath).ToLower() <> ".pdf" Then
                ' Converted PDFs are written beside their sources inside the extraction folder and
                ' collected by the next loop. A nested archive extracts into its own random folder
                ' under directoryPath, so its PDFs are already here before that loop runs.
                ConvertFileToPDF(filePath, directoryPath)
            End If
        Next

        ' Now, move all PDFs to the main directory
        For Each pdfPath As String In Directory.GetFiles(directoryPath, "*.pdf")
            Dim destinationPath As String = Path.Combine(mainDir, Path.GetFileName(pdfPath))
            Try
                If File.Exists(destinationPath) Then
                    Dim newDestinationPath As String = destinationPath
                    Dim counter As Integer = 1
                    While File.Exists(newDestinationPath)
                        ' The suffix is always inserted into the original name, so "a.pdf" becomes
                        ' "a (1).pdf", then "a (2).pdf", never "a (1) (2).pdf". Every name here
                        ' ends in ".pdf", so LastIndexOf finds a dot.
                        newDestinationPath = destinationPath.Insert(destinationPath.LastIndexOf("."), $" ({counter})")
                        counter += 1
                    End While
                    destinationPath = newDestinationPath
                End If
                File.Move(pdfPath, destinationPath)
            Catch ex As Exception
                Console.WriteLine($"Error moving {pdfPath} to {destinationPath}. Error: {ex.Message}")
            End Try
        Next

        ' Process subdirectories recursively
        For Each subDirectory In Directory.GetDirectories(directoryPath)
            ProcessDirectory(subDirectory, mainDir)
        Next
    End Sub

    ' Delete file with retry logic
    Private Sub DeleteFileWithRetry(filePath As String)
        ' Only IOException is retried, up to 5 attempts with 1 second between them, which is at
        ' most 4 seconds of waiting. Any other error is shown once and ends the attempts.
        Const maxAttempts As Integer = 5
        For attempt As Integer = 1 To maxAttempts
            Try
                File.Delete(filePath)
                Exit For
            Catch ex As IOException
                If attempt = maxAttempts Then
                    Console.WriteLine($"Failed to delete file after {maxAttempts} attempts: {filePath}")
                Else
                    Threading.Thread.Sleep(1000)
                End If
            Catch ex As Exception
                Console.WriteLine($"Unexpected error while deleting file {filePath}: {ex.Message}")
                MessageBox.Show($"Unexpected error while deleting file: {ex.Message}", "File Delete Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit For
            End Try
        Next
    End Sub

    ' Function to check if PDF is protected
    Public Function IsProtectedPDF(filePath As String) As Boolean
        Try
            Using reader As New PdfReader(filePath)
                Using pdfDoc As New PdfDocument(reader)
                    Using destDoc As New PdfDocument(New PdfWriter(New MemoryStream()))
                        ' Copying page 1 runs the same copy the iText merge performs. Any failure,
                        ' including a corrupt or page-less file, is reported as protected and
                        ' sends the whole batch to QPDF.
                        pdfDoc.GetPage(1).CopyTo(destDoc)
                    End Using
                End Using
            End Using
            Console.WriteLine($"Unprotected PDF: {filePath}")
            Return False
        Catch ex As BadPasswordException
            Console.WriteLine($"Protected PDF detected (BadPasswordException): {filePath}")
            Return True
        Catch ex As iText.IO.Exceptions.IOException
            Console.WriteLine($"Protected PDF detected (IOException): {filePath}")
            Return True
        Catch ex As Exception
            Console.WriteLine($"Potentially protected PDF (unexpected error): {filePath}")
            Console.WriteLine($"Error: {ex.Message}")
            Return True
        End Try
    End Function

    ' Function to merge PDF files
    Private Function MergePDFs(strFolderPath As String, outputFolderPath As String) As String
        Try
            Console.WriteLine($"Starting PDF merge process")
            Console.WriteLine($"Input folder: {strFolderPath}")
            Console.WriteLine($"Output folder: {outputFolderPath}")

            ' Busca por todos os arquivos PDF na pasta de entrada
            Dim pdfFiles As String() = Directory.GetFiles(strFolderPath, "*.pdf")
            Array.Sort(pdfFiles, StringComparer.OrdinalIgnoreCase)

            Console.WriteLine($"Found {pdfFiles.Length} PDF files")

            If pdfFiles.Length = 0 Then
                Console.WriteLine($"Error: No PDF files found to merge in {strFolderPath}.")
                Return String.Empty
            End If

            ' Obtém informações do cabeçalho para o nome do arquivo de saída
            Dim headerData As HeaderInfo = getHeaderInfo.Invoke()
            Dim mergedPDFFileName As String = CleanFileName(headerData.HeaderText) & ".pdf"
            Dim mergedPDFPath As String = Path.Combine(outputFolderPath, mergedPDFFileName)

            Console.WriteLine($"Output file will be: {mergedPDFPath}")

            ' Verifica se a pasta de saída existe
            If Not Directory.Exists(outputFolderPath) Then
                Console.WriteLine($"Error: Output folder path {outputFolderPath} does not exist.")
                Return String.Empty
            End If

            ' Verifica se há arquivos PDF protegidos
            Dim hasProtectedFiles As Boolean = False
            For Each pdfFile As String In pdfFiles
                Console.WriteLine($"Checking file: {pdfFile}")
                If IsProtectedPDF(pdfFile) Then
                    hasProtectedFiles = True
                    Console.WriteLine($"Protected PDF detected: {pdfFile}")
                    ' One protected file is enough to switch the whole batch to QPDF, so the
                    ' remaining files are not checked.
                    Exit For
                End If
            Next

            Console.WriteLine($"Has protected files: {hasProtectedFiles}")

            ' Usa QPDF para mesclar se encontrar PDFs protegidos, iText7 caso contrário
            If hasProtectedFiles Then
                Console.WriteLine("Using QPDF for merging (protected PDFs detected)")
                MergeWithQPDF(pdfFiles, mergedPDFPath)
            Else
                Console.WriteLine("Using iText7 for merging (all PDFs unprotected)")
                MergeWithIText7(pdfFiles, mergedPDFPath)
            End If

            Console.WriteLine($"PDFs merged successfully. Output file: {mergedPDFPath}")

            Console.WriteLine("PDF merge process completed successfully")

            Return mergedPDFPath

        Catch ex As Exception
            Console.WriteLine($"Error merging PDFs: {ex.Message}")
            If ex.InnerException IsNot Nothing Then
                Console.WriteLine($"Inner Exception: {ex.InnerException.Message}")
            End If
            Console.WriteLine($"Stack Trace: {ex.StackTrace}")
            Return String.Empty
        End Try
    End Function

    Public Sub MergeWithQPDF(pdfFiles As String(), outputPath As String)
        Try
            ' The executable lies in the folder named by the text box, with or without a trailing
            ' path separator.
            Dim qpdfPath As String = Path.Combine(formInstance.txtStrHeaderQpdf.Text, "qpdf.exe")
            If Not File.Exists(qpdfPath) Then
                Throw New FileNotFoundException($"QPDF executable not found at: {qpdfPath}")
            End If

            ' Obtenha o caminho do diretório e o nome do arquivo de saída separadamente
            Dim inputDirectory As String = Path.GetDirectoryName(pdfFiles(0)) & "\"
            Dim outputFileName As String = Path.GetFileName(outputPath)
            Dim outputDirectory As String = Path.GetDirectoryName(outputPath) & "\"

            Dim qpdfCommand As String = $"""{qpdfPath}"" --empty --pages ""{inputDirectory}*.pdf"" -- ""{outputDirectory}{outputFileName}"""

            ' Shell waits for QPDF to finish. Success below is judged by the output file, so a
            ' file left from an earlier run under the same name is removed first.
            Console.WriteLine($"Executing QPDF command: {qpdfCommand}")
            If File.Exists(outputPath) Then File.Delete(outputPath)

            ' Execute o comando de mesclagem
            Shell(qpdfCommand, AppWinStyle.Hide, True)

            ' Copia o nome do arquivo de saída para a área de transferência
            Clipboard.SetText(outputFileName)

            ' Aguarda um pouco para garantir que o arquivo foi criado
            Threading.Thread.Sleep(2000)

            ' Verifica se o arquivo de saída foi criado
            If File.Exists(outputPath) Then
                Console.WriteLine($"PDFs merged successfully using QPDF. Output file: {outputPath}")
            Else
                Throw New Exception($"QPDF did not create the output file: {outputPath}")
            End If

        Catch ex As Exception
            Throw New Exception($"Error in MergeWithQPDF: {ex.Message}", ex)
        End Try
    End Sub

    ' Função para mesclar usando iText7
    Public Sub MergeWithIText7(pdfFiles As String(), outputPath As String)
        Using writer As New PdfWriter(outputPath)
            Using pdfDoc As New PdfDocument(writer)
                ' Each input file gets one top-level bookmark named after the file, attached to
                ' the root outline. Pages follow the order of pdfFiles (MergePDFs sorts it by name).
                Dim bookmarks As PdfOutline = pdfDoc.GetOutlines(False)
                Dim currentPage As Integer = 0

                For Each pdfFile As String In pdfFiles
                    ' A failing file is logged and skipped, and the merge continues with the next
                    ' one. Only a failure to open the output propagates to MergePDFs.
                    Try
                        Console.WriteLine($"Processing file: {pdfFile}")
                        Using reader As New PdfDocument(New PdfReader(pdfFile))
                            Dim pageCount As Integer = reader.GetNumberOfPages()
                            Console.WriteLine($"Number of pages in {pdfFile}: {pageCount}")

                            Dim fileName As String = Path.GetFileNameWithoutExtension(pdfFile)
                            Dim outline As PdfOutline = bookmarks.AddOutline(fileName)

                            For i As Integer = 1 To pageCount
                                Dim page As PdfPage = reader.GetPage(i).CopyTo(pdfDoc)
                                pdfDoc.AddPage(page)
                                Console.WriteLine($"Copied page {i} from {pdfFile}")
                            Next

                            ' The destination is created after this file's pages are added,
                            ' because the target page must already exist. currentPage counts the
                            ' pages added by earlier files. With files of 3 and 2 pages, the
                            ' second bookmark points to page 4.
                            Dim destination As PdfDestination = PdfExplicitDestination.CreateFit(pdfDoc.GetPage(currentPage + 1))
                            outline.AddDestination(destination)
                            currentPage += pageCount
                        End Using
                    Catch ex As Exception
                        Console.WriteLine($"Error processing file {pdfFile}: {ex.Message}")
                        Console.WriteLine($"Stack Trace: {ex.StackTrace}")
                    End Try
                Next

                Console.WriteLine($"Total pages in merged document: {pdfDoc.GetNumberOfPages()}")
            End Using
        End Using
    End Sub


    ' Function to copy PDFs to the output folder without merging
    Private Function CopyPDFsToOutput(inputFolderPath As String, outputFolderPath As String) As String
        Try
            ' Prepara o nome do arquivo PDF com base no cabeçalho
            Dim headerData As HeaderInfo = getHeaderInfo.Invoke()
            Dim mergedPDFFileName As String = CleanFileName(headerData.HeaderText) & ".pdf"
            Dim mergedPDFPath As String = Path.Combine(outputFolderPath, mergedPDFFileName)

            ' Obtém todos os arquivos PDF na pasta de entrada
            Dim pdfFiles As String() = Directory.GetFiles(inputFolderPath, "*.pdf")
            Array.Sort(pdfFiles, StringComparer.OrdinalIgnoreCase)

            If pdfFiles.Length > 0 Then
                ' Copia todos os PDFs para a pasta de saída, renomeando se necessário
                For i As Integer = 0 To pdfFiles.Length - 1
                    Dim fileName As String
                    ' The first PDF takes the header name and later ones get a numeric suffix, as
                    ' in "Case.pdf", "Case_1.pdf", "Case_2.pdf". Existing files with these names
                    ' are overwritten, and the returned path is the first one.
                    If i = 0 Then
                        fileName = mergedPDFFileName
                    Else
                        fileName = $"{Path.GetFileNameWithoutExtension(mergedPDFFileName)}_{i}.pdf"
                    End If
                    Dim destPath As String = Path.Combine(outputFolderPath, fileName)
                    File.Copy(pdfFiles(i), destPath, True)
                    Console.WriteLine($"Copied PDF to output: {destPath}")
                Next

                Return mergedPDFPath
            Else
                Console.WriteLine("No PDF files found to copy.")
                Return String.Empty
            End If
        Catch ex As Exception
            Console.WriteLine($"Error copying PDFs: {ex.Message}")
            Return String.Empty
        End Try
    End Function

    ' Clean up invalid characters from file name
    Private Function CleanFileName(fileName As String) As String
        Dim invalidChars = Path.GetInvalidFileNameChars()
        ' Splitting with RemoveEmptyEntries collapses runs of invalid characters and drops leading
        ' and trailing ones. For example, "A//B:C." becomes "A_B_C". Trailing dots are removed
        ' because Windows strips them from file names. HeaderText must not be Nothing, or Split
        ' throws.
        Dim cleanedFileName = String.Join("_", fileName.Split(invalidChars, StringSplitOptions.RemoveEmptyEntries)).TrimEnd("."c)

        ' Certifique-se de que o nome do arquivo não está vazio e retorne um valor padrão se necessário
        If String.IsNullOrWhiteSpace(cleanedFileName) Then
            ' A header made only of invalid characters, dots or spaces falls back to this name.
            cleanedFileName = "NewFile"
        End If

        Return cleanedFileName
    End Function

    ' Print PDF file
    Public Sub PrintPDF(pdfPath As String)
        Try
            Dim printProcess As New Process()
            printProcess.StartInfo = New ProcessStartInfo With {
                .Verb = "print",
                .FileName = pdfPath,
                .UseShellExecute = True,
                .WindowStyle = ProcessWindowStyle.Hidden
            }
            printProcess.Start()
        Catch ex As Exception
            MessageBox.Show($"Error printing PDF: {ex.Message}", "Print Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ' Email PDF file using the associated email address
    Public Sub EmailPDF(pdfPath As String, emailSubject As String)
        Dim outlookApp As Object = Nothing
        Dim mailItem As Object = Nothing

        ' Captura todas as informações do cabeçalho de uma vez
        Dim headerData As HeaderInfo = getHeaderInfo.Invoke()
        Dim groupEmail As String = headerData.GroupEmail

        Try
            outlookApp = CreateObject("Outlook.Application")
            mailItem = outlookApp.CreateItem(0) ' 0 represents olMailItem

            With mailItem
                .To = groupEmail
                ' The subject is the caller's text followed by the procedural area and the
                ' presenter, separated by " - ".
                .Subject = emailSubject & " - " & headerData.AreaProcessual & " - " & headerData.Apresentante
                .Body = headerData.AreaProcessual & " - " & headerData.Apresentante & " - " & headerData.Observacoes
                .Attachments.Add(pdfPath)

                ' Send the email without user interaction
                .Send()
            End With

            Console.WriteLine("Email sent successfully")
        Catch ex As Exception
            MessageBox.Show($"Error sending email: {ex.Message}", "Email Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' The COM objects are released even when sending fails; a failed release is logged and
            ' does not end the export. The forced collection then finalizes any remaining
            ' runtime wrappers that still hold Outlook references.
            ConverterExcel.SafeReleaseComObject(mailItem)
            ConverterExcel.SafeReleaseComObject(outlookApp)

            ' Force garbage collection to release COM resources
            GC.Collect()
            GC.WaitForPendingFinalizers()
        End Try
    End Sub

    Private Sub MoveAudioVideoFiles(sourceFolderPath As String, destinationFolderPath As String)
        ' Lista de extensões de arquivos de áudio e vídeo a serem movidos
        Dim audioVideoExtensions As String() = {".mp4", ".mkv", ".flv", ".avi", ".wmv", ".mp3", ".wav", ".flac", ".aac", ".ogg", ".mov", ".m4v", ".3gp", ".webm", ".mpeg", ".mpg", ".vob", ".ogv", ".rm", ".rmvb", ".asf", ".ts", ".divx", ".dat", ".swf", ".mts", ".m2ts", ".dv", ".wma", ".m4a", ".alac", ".aiff", ".dsd", ".mid", ".midi", ".ra", ".ape", ".opus", ".amr", ".ac3", ".au", ".mp2", ".pcm"}

        ' Obtém todos os arquivos na pasta de origem
        For Each filePath As String In Directory.GetFiles(sourceFolderPath)
            ' Verifica se o arquivo é um arquivo de áudio ou vídeo
            If audioVideoExtensions.Contains(Path.GetExtension(filePath).ToLower()) Then
                ' Cria um caminho de destino para o arquivo
                Dim destinationPath As String = Path.Combine(destinationFolderPath, Path.GetFileName(filePath))

                ' Move o arquivo para a pasta de destino, substituindo o de uma exportação anterior
                If File.Exists(destinationPath) Then File.Delete(destinationPath)
                File.Move(filePath, destinationPath)
                Console.WriteLine($"Moved audio/video file: {filePath} to {destinationPath}")
            End If
        Next
    End Sub


End Class
