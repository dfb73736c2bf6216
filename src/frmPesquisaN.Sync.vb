' Drives external automation scripts that move field values from a client application into this
' form's text boxes through the clipboard, and prepares a chosen local PDF for display.
' Btnsync_Click runs a fixed chain of AutoTask calls. Each call formats client text on a worker
' thread, runs a script with a timeout, waits up to five seconds for a status file in the OJTools
' temp folder, then copies the clipboard text into a target box and deletes the status file.
' btnLocalFolder_Click empties the export folder, copies a PDF there with a placeholder MHT file,
' matches regex patterns from config files against its text, converts it with header data, and
' shows a copy in WebView2_1.
Imports System.Data.SqlClient
Imports System.IO
Imports Newtonsoft.Json
Imports iText.IO.Font.Constants
Imports iText.Kernel.Font
Imports iText.Kernel.Pdf
Imports iText.Kernel.Pdf.Canvas.Parser
Imports iText.Kernel.Pdf.Canvas.Parser.Listener
Imports iText.Layout
Imports iText.Layout.Element
Imports System.Threading
Imports System.Net.Http
Imports HtmlAgilityPack
Imports MimeKit
Imports System.Text.Json
Imports System.Security
Imports SharpCompress
Imports Microsoft.Web.WebView2.Core
Imports Microsoft.Web.WebView2.WinForms

Partial Public Class frmPesquisaN
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every step is awaited, so one script finishes before the next begins on the shared
    ''' clipboard. Errors are logged and swallowed, so the caller's chain goes on after a field
    ''' fails.
    ''' </summary>
    Private Async Function AutoTask(script As String, statusFileName As String, targetTextBox As TextBox) As Task
        Try
            ' FormatarTextoCliente runs on a thread-pool thread and finishes before the script
            ' starts.
            Await Task.Run(Sub() FormatarTextoCliente())

            Await AhkScripts.ExecuteScriptAsync(script, 5000)
            Await Task.Delay(500)

            ' The file sits under Documents\OJTools\ExportarEmails\temp. Each caller in
            ' Btnsync_Click passes a different name, so a file left by one field cannot end
            ' another field's wait.
            Dim statusFilePath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "OJTools", "ExportarEmails", "temp", statusFileName)

            ' Wait for the status file to be available (if it doesn't exist)
            Dim deadline As DateTime = DateTime.Now.AddMilliseconds(5000)
            ' The loop ends on either condition. If the file never appears, the clipboard is still
            ' read, and File.Delete on a missing path does not throw.
            Do While Not File.Exists(statusFilePath) AndAlso DateTime.Now < deadline
                ' The script has ended by now, so a status file still missing after 5 seconds
                ' will not come; polling every 100 ms until then.
                Await Task.Delay(100)
            Loop

            ' Move clipboard fetch to main thread, once the script has signalled completion
            Dim clipboardContent = Await GetClipboardTextAsync()
            ' Invoke UI updates on main thread
            InvokeOnMainThread(Sub()
                                   ' The target box is written through InvokeOnMainThread, so the
                                   ' write happens on the thread that owns the control.
                                   targetTextBox.Text = clipboardContent
                               End Sub)

            ' Delete the status file to prevent leftover files
            File.Delete(statusFilePath)
        Catch ex As Exception
            ' When an earlier step throws, the box is not updated and the status file is left in
            ' place.
            LogError(ex.ToString())
        End Try
    End Function

    ''' <summary>
    ''' Reads the clipboard on the UI thread, which owns it.
    ''' </summary>
    Private Function GetClipboardTextAsync() As Task(Of String)
        ' The returned task is already completed and carries whatever clipboardText holds when
        ' InvokeOnMainThread returns. Clipboard.GetText gives an empty string when the clipboard
        ' holds no text.
        Dim clipboardText As String = ""
        InvokeOnMainThread(Sub() clipboardText = Clipboard.GetText())
        Return Task.FromResult(clipboardText)
    End Function

    ' The sync programs put the clipboard text into the client application's fields.
    Private Sub Syncscf12()
        ' Each Sync method starts its executable without the shell and returns without waiting for
        ' it to exit, so the caller cannot tell when the fields are filled.
        Process.Start(New ProcessStartInfo(GetScriptPath("syncSCnuipc.exe")) With {.UseShellExecute = False})
    End Sub

    Private Sub Syncscf4()
        Process.Start(New ProcessStartInfo(GetScriptPath("syncSCnuipcF4.exe")) With {.UseShellExecute = False})
    End Sub

    Private Sub Syncscreferencia()
        Process.Start(New ProcessStartInfo(GetScriptPath("syncSCreferencia.exe")) With {.UseShellExecute = False})
    End Sub

    ''' <summary>
    ''' Uploads the merged PDF, whose name is on the clipboard, into the client application. It runs
    ''' on a worker thread after the form has closed, so it touches no control; the timeout is above
    ''' the 7.5 s of pauses in the script.
    ''' </summary>
    Private Sub Executefull()
        Try
            ' Wait blocks this worker thread until the script ends or 15000 ms pass. A fault in
            ' the task arrives wrapped in an AggregateException, which the catch logs.
            AhkScripts.ExecuteScriptAsync(AhkScripts.UploadPdf, 15000).Wait()
        Catch ex As Exception
            LogError(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Shows the PDF through a viewer page in the temp folder; OnPdfDisplayCompleted removes the
    ''' page and the display copy once the navigation has completed.
    ''' </summary>
    Private Async Function DisplayPDFInWebView2(pdfPath As String) As Task
        ' CoreWebView2 is Nothing until this completes, so the handler and navigation below must
        ' come after it.
        Await WebView2_1.EnsureCoreWebView2Async()
        Dim viewerPath As String = Path.Combine(Path.GetTempPath(), "pdfviewer.html")
        ' Uri.AbsoluteUri turns the PDF path into an escaped file URI, so spaces and accented
        ' characters survive. The page name is fixed, so each call overwrites the previous page.
        File.WriteAllText(viewerPath, $"<!DOCTYPE html><html><body style=""margin:0""><embed src=""{New Uri(pdfPath).AbsoluteUri}"" type=""application/pdf"" width=""100%"" height=""100%""></body></html>")
        ' The handler is attached before Navigate, so the completion of this navigation reaches
        ' OnPdfDisplayCompleted.
        AddHandler WebView2_1.CoreWebView2.NavigationCompleted, AddressOf OnPdfDisplayCompleted
        WebView2_1.CoreWebView2.Navigate(New Uri(viewerPath).AbsoluteUri)
    End Function

    Private Async Sub Btnsync_Click(sender As Object, e As EventArgs) Handles btnsync.Click
        Try
            ' Both execute buttons stay disabled for the whole sequence, and Finally turns them
            ' back on even when a step throws.
            btnExecutefull.Enabled = False
            btnExecute.Enabled = False

            ' The selected paper type is put on the clipboard for the ScTipoPapel script. With no
            ' selection, this step is skipped and the field reads start at once.
            If cboTipoPapel.SelectedItem IsNot Nothing Then
                Clipboard.SetText(cboTipoPapel.SelectedItem.ToString())

                Await AhkScripts.ExecuteScriptAsync(AhkScripts.ScTipoPapel, 5000)
                Await Task.Delay(500)

            End If

            ' The calls run one after another because each AutoTask reads the clipboard after its
            ' own script. Running them in sequence keeps each box paired with its script's output.
            Await AutoTask(AhkScripts.ScReferencia, "status_referencia.txt", txtnstrHeaderText)
            Await AutoTask(AhkScripts.ScNuipc, "status_nuipc.txt", txtResultDetails)
            ' The NUIPC value is copied into the second details box as soon as it is read, before
            ' the later scripts run.
            txtResultDetails1.Text = txtResultDetails.Text

            Await AutoTask(AhkScripts.ScMagistrado, "status_SCMagistrado.txt", txtMagistrado)
            Await AutoTask(AhkScripts.ScUnidadeOrganica, "status_SCUnidadeOrganicaV1.txt", txtUnidadeOrganica)
            Await AutoTask(AhkScripts.ScAreaProcessual, "status_SCAreaProcessual.txt", txtAreaProcessual)
            Await AutoTask(AhkScripts.ScApresentante, "status_SCApresentante.txt", txtApresentante)
            Await AutoTask(AhkScripts.ScObservacoes, "status_SCObservacoes.txt", txtObservacoes)
            Await AutoTask(AhkScripts.ScF7, "status_SCf7.txt", txtF7)

        Catch ex As Exception
            LogError(ex.ToString())
            ' AutoTask catches its own errors, so this handler only sees exceptions from the
            ' paper-type step or the box copy.
            MessageBox.Show($"Error during sync: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            btnExecutefull.Enabled = True
            btnExecute.Enabled = True
        End Try
    End Sub
    Private Async Sub btnLocalFolder_Click(sender As Object, e As EventArgs) Handles btnLocalFolder.Click
        Dim openFileDialog As New OpenFileDialog()
        openFileDialog.Filter = "Ficheiros PDF (*.pdf)|*.pdf"
        openFileDialog.Title = "Selecionar um Ficheiro PDF"

        ' When the saved folder no longer exists, the dialog opens in Documents instead.
        Dim lastOpenedFolder As String = My.Settings.LastOpenedFolder
        If Directory.Exists(lastOpenedFolder) Then
            openFileDialog.InitialDirectory = lastOpenedFolder
        Else
            openFileDialog.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        End If

        If openFileDialog.ShowDialog() = DialogResult.OK Then
            ' The folder is saved right after the dialog closes, so it is remembered even if a
            ' later step fails.
            My.Settings.LastOpenedFolder = Path.GetDirectoryName(openFileDialog.FileName)
            My.Settings.Save()

            lstResults.Items.Clear()
            lstResultsRef.Items.Clear()
            txtResultDetailsRef.Clear()
            txtResultDetails.Clear()

            Dim file_Path As String = openFileDialog.FileName
            ' The export folder comes from txtStrHeaderExport. Every top-level file in it is
            ' deleted next, while subfolders are left alone.
            Dim destinationFolder As String = txtStrHeaderExport.Text

            ' Delete all files in the destinationFolder
            Try
                ' A failure to empty the folder is only written to the console, and processing
                ' continues.
                Dim filesToDelete = Directory.GetFiles(destinationFolder)
                For Each fileToDelete In filesToDelete
                    File.Delete(fileToDelete)
                Next
                Console.WriteLine("Todos os ficheiros na pasta temporária foram eliminados com sucesso.")
            Catch ex As Exception
                Console.WriteLine($"Erro ao eliminar ficheiros na pasta temporária: {ex.Message}")
            End Try

            ' Copy the selected file to the temp folder
            Dim destinationFilePath As String = Path.Combine(destinationFolder, Path.GetFileName(file_Path))
            Try
                ' An existing file of the same name is overwritten. On failure the method returns
                ' with the result lists already cleared.
                File.Copy(file_Path, destinationFilePath, True)
                Console.WriteLine($"Ficheiro copiado para: {destinationFilePath}")
            Catch ex As Exception
                Console.WriteLine($"Erro ao copiar ficheiro para a pasta temporária: {ex.Message}")
                Return
            End Try

            ' Create the 001-email.mht file in the destinationFolder
            Dim emailFilePath As String = Path.Combine(destinationFolder, "001-email.mht")
            Try
                ' The placeholder holds only the single header line MIME-Version: 1.0.
                File.WriteAllText(emailFilePath, "MIME-Version: 1.0")
                Console.WriteLine($"Ficheiro 001-email.mht criado em: {emailFilePath}")
            Catch ex As Exception
                Console.WriteLine($"Erro ao criar ficheiro 001-email.mht: {ex.Message}")
                Return
            End Try

            ' Extract text from the copied PDF and process it
            rdoDigitalizacao.Checked = True
            Dim pdfText As String
            Try
                pdfText = PDFProcessor.ExtractTextFromPDF(destinationFilePath)
            Catch ex As Exception
                Console.WriteLine($"Erro ao extrair texto do PDF: {ex.Message}")
                Return
            End Try

            ' Load patterns from local configuration files
            Dim nuipcPatternsPath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "OJTools", "ExportarEmails", "config", "regex_nuipc.txt")
            Dim refPatternsPath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "OJTools", "ExportarEmails", "config", "regex_ref.txt")

            Dim nuipcPatterns As String()
            Dim refPatterns As String()

            Try
                nuipcPatterns = File.ReadAllLines(nuipcPatternsPath)
                refPatterns = File.ReadAllLines(refPatternsPath)
            Catch ex As Exception
                Console.WriteLine($"Erro ao ler ficheiros de padrões: {ex.Message}")
                Return
            End Try

            ' Create an instance of EmailContentProcessor
            Dim emailContentProcessor As New EmailContentProcessor(Me)

            ' The NUIPC patterns are used first, then the reference patterns. Every line of both
            ' files is matched against the whole PDF text, and the reference list goes along with
            ' each call.
            For Each pattern In nuipcPatterns.Concat(refPatterns)
                emailContentProcessor.SearchPattern(pattern, Path.GetFileName(destinationFilePath), pdfText, Me, refPatterns, True)
            Next
            ' Only the first entry of each list is shown, in upper case. For example, an entry
            ' "ab-12" appears as "AB-12".
            If lstResultsRef.Items.Count > 0 Then
                txtResultDetailsRef.Text = lstResultsRef.Items(0).ToString().ToUpper()
            End If
            If lstResults.Items.Count > 0 Then
                txtResultDetails.Text = lstResults.Items(0).ToString().ToUpper()
            End If

            Try
                Dim header As HeaderInfo = GetCurrentHeaderInfo()
                header.IsDigitalizacao = True

                ' Source and target are the same path, so the converted output replaces the copy
                ' in the export folder. The header passed in has IsDigitalizacao set.
                ConverterEmail.ConvertEmailToPDF(destinationFilePath, destinationFilePath, header)
                Console.WriteLine("PDF processado com sucesso.")
            Catch ioEx As IOException
                Console.WriteLine($"Erro de acesso ao arquivo: {ioEx.Message}")
                Return
            Catch ex As Exception
                Console.WriteLine($"Erro ao processar PDF: {ex.Message}")
                Return
            End Try

            ' Display the PDF from the temp folder in WebView2_1
            Dim tempFile As String = Path.Combine(Path.GetTempPath(), "display_copy.pdf")

            Try
                ' The viewer reads a separate copy in the system temp folder, and that copy is
                ' overwritten on each selection.
                File.Copy(destinationFilePath, tempFile, True)

                Console.WriteLine($"Cópia para exibição criada em: {tempFile}")
            Catch ex As Exception
                Console.WriteLine($"Erro ao criar cópia para exibição: {ex.Message}")
                Return
            End Try

            ' Display the PDF from the temp folder in WebView2_1
            Try
                Await DisplayPDFInWebView2(tempFile)
                Console.WriteLine("PDF exibido com sucesso no WebView2")
            Catch ex As Exception
                Console.WriteLine($"Erro ao exibir PDF: {ex.Message}")
            End Try

            ' The tab switches even when the display failed, but not when an earlier step
            ' returned.
            TabControl1.SelectedTab = TabPage6
        End If
    End Sub

End Class
