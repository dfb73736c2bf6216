' Code behind the search form's commands. The execute buttons turn the form's header fields into a
' fresh FileProcessor, merge the emails into one file, and then print and/or email it according to
' the ticked radio button. Both execute handlers set the shared fields _selectedOption, _tabName
' and _executeFullAfterClose, then close the form. ExecuteAfterClose saves the option for the next
' load and reads those fields on a separate thread. Small text files under
' Documents\OJTools\ExportarEmails keep the paper type, the output option, the regex reference
' text and the digitalization list between runs. Any header checkbox or textbox change rebuilds
' the FileProcessor, so it always reflects the current form.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.Drawing.Text
Imports Microsoft.Web.WebView2.WinForms
Imports Microsoft.Web.WebView2.Core
Imports System.Net.Http
Imports System.Windows.Forms.VisualStyles
Imports System.Text.Json
Imports System.IO.MemoryMappedFiles
Imports System.Web
Imports SharpCompress
Imports SharpCompress.Archives
Imports SharpCompress.Common
Imports DrataRel.TextPreprocessor
Imports iText.Kernel.Pdf
Imports Newtonsoft.Json

Partial Public Class frmPesquisaN
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Copied from txtResultDetails.Text at the start of each execute handler, so it holds the
    ''' value at the moment of the click rather than following later edits of the box.
    ''' </summary>
    Public nstrnuipc As String
    ''' <summary>
    ''' Copied from txtnstrHeaderText at click time and passed as the second argument of EmailPDF
    ''' for the Email and Email1 options.
    ''' </summary>
    Public nstrHeaderText As String

    ''' <summary>
    ''' Always ticked and protected from unchecking; used when the saved paper type cannot be read,
    ''' and as the second choice in UpdateComboBox. This text must match an entry from the manager
    ''' list exactly, or no row starts checked and none is protected from unchecking.
    ''' </summary>
    Private Const DEFAULT_TIPO_PAPEL As String = "E-Mail - Recibos"

    '-----------------------------------------digi config----------------------

    Friend WithEvents rdoDontPrint As RadioButton
    Friend WithEvents rdoPrint As RadioButton
    Friend WithEvents txtnstrHeaderText As TextBox
    Friend WithEvents txtResultDetails As TextBox
    Friend WithEvents lstResults As ListBox
    Friend WithEvents btnExecute As Button
    Friend WithEvents txtStrHeaderOutput As TextBox
    Friend WithEvents lstResultsRef As ListBox
    Friend WithEvents txtResultDetailsRef As TextBox
    Friend WithEvents Label17 As Label
    Friend WithEvents rtbRef As RichTextBox
    Friend WithEvents rdoEmail As RadioButton
    Friend WithEvents FolderTreeView As TreeView
    Friend WithEvents btnExecutefull As Button
    Friend WithEvents rdoEmail1 As RadioButton
    Friend WithEvents rdoDigitalizacao As RadioButton
    Friend WithEvents WebView2_1 As Microsoft.Web.WebView2.WinForms.WebView2
    Private WithEvents lstDigiConfig As ListBox
    Private WithEvents txtDigiInput As TextBox
    Friend WithEvents dgvTipoPapel As DataGridView
    Friend WithEvents cboTipoPapel As ComboBox


    ''' <summary>
    ''' Rebuilds cboTipoPapel from the grid rows whose first cell is ticked, using the second cell
    ''' as the item text. The selection falls back in order: the saved last value, then
    ''' DEFAULT_TIPO_PAPEL, then the first item. For example, with ticked rows "A" and the default,
    ''' and a saved value "B", the default is selected. With no ticked rows, the combo stays empty
    ''' with nothing selected.
    ''' </summary>
    Private Sub UpdateComboBox()
        Try
            cboTipoPapel.Items.Clear()
            Dim itemCount As Integer = 0
            Dim lastUsedValue As String = LoadLastUsedValue()

            For Each row As DataGridViewRow In dgvTipoPapel.Rows
                ' CBool of an empty cell (Nothing) gives False, so that row is skipped. A value
                ' that cannot convert throws into the Catch, which keeps the items added so far
                ' and applies no selection.
                If CBool(row.Cells(0).Value) Then
                    cboTipoPapel.Items.Add(row.Cells(1).Value.ToString())
                    itemCount += 1
                End If
            Next

            Console.WriteLine($"Updated ComboBox with {itemCount} items")

            If cboTipoPapel.Items.Count > 0 Then
                ' Items.Contains compares with Equals, so the saved text must match an item
                ' exactly, including case.
                If cboTipoPapel.Items.Contains(lastUsedValue) Then
                    cboTipoPapel.SelectedItem = lastUsedValue
                ElseIf cboTipoPapel.Items.Contains(DEFAULT_TIPO_PAPEL) Then
                    cboTipoPapel.SelectedItem = DEFAULT_TIPO_PAPEL
                Else
                    cboTipoPapel.SelectedIndex = 0
                End If
            End If
        Catch ex As Exception
            Console.WriteLine($"Error updating ComboBox: {ex.Message}")
            LogError(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Each new selection is stored in valueToPass and written straight to the last-used file, so
    ''' the next UpdateComboBox call prefers it.
    ''' </summary>
    Private Sub cboTipoPapel_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        If cboTipoPapel.SelectedItem IsNot Nothing Then
            valueToPass = cboTipoPapel.SelectedItem.ToString()
            SaveLastUsedValue(valueToPass)
        End If
    End Sub

    ''' <summary>
    ''' Returns the trimmed file text, or DEFAULT_TIPO_PAPEL when the file is missing or cannot be
    ''' read. An existing but empty file returns "", which matches no item, so UpdateComboBox then
    ''' moves on to the default.
    ''' </summary>
    Private Function LoadLastUsedValue() As String
        Try
            If System.IO.File.Exists(lastUsedConfigPath) Then
                Return System.IO.File.ReadAllText(lastUsedConfigPath).Trim()
            End If
        Catch ex As Exception
            LogError($"Error loading last used value: {ex.Message}")
        End Try
        Return DEFAULT_TIPO_PAPEL
    End Function

    ''' <summary>
    ''' Overwrites the whole file with the bare value, with no newline; LoadLastUsedValue trims
    ''' anyway. On failure only a log entry is written, and valueToPass still holds the new choice
    ''' for this session.
    ''' </summary>
    Private Sub SaveLastUsedValue(ByVal value As String)
        Try
            ' Ensure the config directory exists
            Dim configDir As String = System.IO.Path.GetDirectoryName(lastUsedConfigPath)
            If Not System.IO.Directory.Exists(configDir) Then
                System.IO.Directory.CreateDirectory(configDir)
            End If

            ' Write the value to file
            System.IO.File.WriteAllText(lastUsedConfigPath, value)
        Catch ex As Exception
            LogError($"Error saving last used value: {ex.Message}")
        End Try
    End Sub


    ''' <summary>
    ''' Builds a path in the qpdf\sync folder under Documents without checking that the script
    ''' exists there.
    ''' </summary>
    Private Shared Function GetScriptPath(scriptName As String) As String
        Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "OJTools", "ExportarEmails", "qpdf", "sync", scriptName)
    End Function

    Private Sub LinkLabel1_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs)
        ' Hands the qpdf license page to Process.Start to open outside the form.
        Process.Start("https://qpdf.readthedocs.io/en/stable/license.html")
    End Sub


    ' Event handler for the selection change.
    Private Sub LstResultsRef_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstResultsRef.SelectedIndexChanged
        ' Copying the chosen entry into the details box does more than display it: for the main
        ' list, the TextChanged handler of txtResultDetails then rebuilds the FileProcessor.
        If lstResultsRef.SelectedItem IsNot Nothing Then
            txtResultDetailsRef.Text = lstResultsRef.SelectedItem.ToString()
        End If
    End Sub
    ''' <summary>
    ''' The text put into txtResultDetails becomes nstrnuipc on the next execute click.
    ''' </summary>
    Private Sub LstResults_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstResults.SelectedIndexChanged
        If lstResults.SelectedItem IsNot Nothing Then
            txtResultDetails.Text = lstResults.SelectedItem.ToString()
        End If
    End Sub

    ''' <summary>
    ''' Runs the action on the form's UI thread, blocking through Invoke when called from another
    ''' thread. Exceptions from the action are logged and not rethrown, so callers cannot tell that
    ''' it failed.
    ''' </summary>
    Private Sub InvokeOnMainThread(action As Action)
        Try
            If Me.InvokeRequired Then
                Me.Invoke(action)
            Else
                action()
            End If
        Catch ex As Exception
            LogError(ex.ToString())
        End Try
    End Sub

    ''''''''''''''''''''''''''''''''
    'Main commands
    ''''''''''''''''''''''''''''''''

    Private Sub btnExecute_Click(sender As Object, e As EventArgs) Handles btnExecute.Click
        ' Capture input values
        nstrnuipc = txtResultDetails.Text
        ' Both values are captured before the option check, so they are updated even when the
        ' click ends at the "tick an option" message.
        nstrHeaderText = txtnstrHeaderText.Text
        StatsTracker.Instance.IncrementExecuteCount()

        ' Determine selected option
        _selectedOption = ""
        Dim mergedFilePath As String = ""
        ' _selectedOption has already been reset to "", so an early return for no ticked option
        ' leaves it empty. In that case the buttons are untouched and the form stays open.
        If rdoPrint.Checked Then
            _selectedOption = "Print"
        ElseIf rdoEmail.Checked Then
            _selectedOption = "Email"
        ElseIf rdoEmail1.Checked Then
            _selectedOption = "Email1"
        ElseIf rdoDontPrint.Checked Then
            _selectedOption = "DontPrint"
        ElseIf rdoDigitalizacao.Checked Then
            _selectedOption = "Digitalizacao"
        Else
            MsgBox("Por favor, marque uma opção.")
            Return
        End If

        Try
            ' Disable buttons to prevent re-entry
            btnExecute.Enabled = False
            ' UpdateHeaderInfo must run before SaveAndMergeEmails. It replaces fileProcessor with
            ' a new instance tied to the current form, so the merge uses the header state at the
            ' moment of the click.
            btnExecutefull.Enabled = False

            ' Update header information
            UpdateHeaderInfo()

            ' Save and merge emails
            mergedFilePath = fileProcessor.SaveAndMergeEmails()

            ' An empty or missing path is turned into an exception so the error dialog appears.
            ' The Finally block still closes the form afterwards.
            If String.IsNullOrEmpty(mergedFilePath) Then
                Throw New Exception("Failed to save and merge emails.")
            End If

            ' Perform actions based on the selected option
            Select Case _selectedOption
                ' Print only prints, Email prints and then emails, and Email1 emails without
                ' printing. DontPrint and Digitalizacao do nothing beyond the merge already done.
                Case "Print"
                    fileProcessor.PrintPDF(mergedFilePath)
                Case "Email"
                    fileProcessor.PrintPDF(mergedFilePath)
                    fileProcessor.EmailPDF(mergedFilePath, nstrHeaderText)
                Case "Email1"
                    fileProcessor.EmailPDF(mergedFilePath, nstrHeaderText)
                Case "DontPrint"
            End Select

            UpdateRadioButtonColors()
            ' The tab caption is kept for the key sequence sent after close. If reading it throws,
            ' _tabName keeps its earlier value and the error dialog is shown.
            _tabName = MainForm.Instance.TabControl.SelectedTab.Text
            ' False here means the thread started by ExecuteAfterClose skips Executefull.
            _executeFullAfterClose = False

        Catch ex As Exception
            ' Errors are only shown, not logged, and the form still closes in Finally.
            MessageBox.Show($"An error occurred: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Re-enable buttons
            btnExecute.Enabled = True
            btnExecutefull.Enabled = True
            ' Closing and then calling ExecuteAfterClose happen after both success and failure, so
            ' the ticked option is saved and the tab key sequence is sent even when the merge
            ' failed.
            Me.Close()
            ExecuteAfterClose()
        End Try
    End Sub

    ''' <summary>
    ''' Same steps as btnExecute_Click. The only difference is that _executeFullAfterClose is set to
    ''' True on success, so Executefull runs after the form closes.
    ''' </summary>
    Private Sub btnExecutefull_Click(sender As Object, e As EventArgs) Handles btnExecutefull.Click
        ' Capture input values
        nstrnuipc = txtResultDetails.Text
        nstrHeaderText = txtnstrHeaderText.Text
        StatsTracker.Instance.IncrementExecuteCount()

        ' Determine selected option
        _selectedOption = ""
        Dim mergedFilePath As String = ""
        If rdoPrint.Checked Then
            _selectedOption = "Print"
        ElseIf rdoEmail.Checked Then
            _selectedOption = "Email"
        ElseIf rdoEmail1.Checked Then
            _selectedOption = "Email1"
        ElseIf rdoDontPrint.Checked Then
            _selectedOption = "DontPrint"
        ElseIf rdoDigitalizacao.Checked Then
            _selectedOption = "Digitalizacao"
        Else
            MsgBox("Por favor, marque uma opção.")
            Return
        End If

        Try
            ' Disable buttons to prevent re-entry
            btnExecute.Enabled = False
            btnExecutefull.Enabled = False

            ' Update header information
            UpdateHeaderInfo()

            ' Save and merge emails
            mergedFilePath = fileProcessor.SaveAndMergeEmails()

            If String.IsNullOrEmpty(mergedFilePath) Then
                Throw New Exception("Failed to save and merge emails.")
            End If

            ' Perform actions based on the selected option
            Select Case _selectedOption
                Case "Print"
                    fileProcessor.PrintPDF(mergedFilePath)
                Case "Email"
                    fileProcessor.PrintPDF(mergedFilePath)
                    fileProcessor.EmailPDF(mergedFilePath, nstrHeaderText)
                Case "Email1"
                    fileProcessor.EmailPDF(mergedFilePath, nstrHeaderText)
                Case "DontPrint"
            End Select
            UpdateRadioButtonColors()
            _tabName = MainForm.Instance.TabControl.SelectedTab.Text
            ' Set only after every step before it succeeds. If any step throws, the flag keeps its
            ' earlier value, which ExecuteAfterClose then reads.
            _executeFullAfterClose = True

        Catch ex As Exception
            MessageBox.Show($"An error occurred: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Re-enable buttons
            btnExecute.Enabled = True
            btnExecutefull.Enabled = True
            Me.Close()
            ExecuteAfterClose()
        End Try
    End Sub

    ''''''''''''''''''''''''''''''''
    'Auxiliar Commands
    ''''''''''''''''''''''''''''''''

    Private Sub ExecuteAfterClose()
        ' Write the selected option to a file instead of modifying MainForm
        Dim configPath As String = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "OJTools", "ExportarEmails", "config")
        ' FrmPesquisaN_Load reads this same file to tick the matching radio button, so the next
        ' opening of the form restores this choice. The text is written without a newline, so it
        ' matches the Load cases exactly.
        Dim optionFilePath As String = System.IO.Path.Combine(configPath, "SelectedOption.txt")
        If Not System.IO.Directory.Exists(configPath) Then System.IO.Directory.CreateDirectory(configPath)
        System.IO.File.WriteAllText(optionFilePath, _selectedOption)

        ' Simulate Ctrl+Shift+9 press to update the tab color after a short delay
        Dim ctrlShift9Thread As New Threading.Thread(Sub()
                                                         ' This runs on a new thread, which is a foreground
                                                         ' thread by default, so it keeps the process alive
                                                         ' until it ends. The key sequence is asked for
                                                         ' first. After a one-second sleep, the shared flag
                                                         ' is read, and if it is set, Executefull runs on
                                                         ' this thread rather than on the UI thread.
                                                         MainForm.Instance.SendControlShift9ToTabAfterDelay(_tabName, 250) ' 250 milliseconds delay
                                                         Threading.Thread.Sleep(1000) ' Delay to ensure the sequence of execution
                                                         If _executeFullAfterClose Then
                                                             Executefull()
                                                         End If
                                                     End Sub)
        ctrlShift9Thread.Start()
    End Sub


    ''' <summary>
    ''' Clipboard.SetText rejects an empty string, hence the guard. Syncscf4 runs only after the
    ''' copy has taken place.
    ''' </summary>
    Private Sub BtnCopyResultDetailsf4_Click_1(sender As Object, e As EventArgs) Handles btnCopyResultDetailsf4.Click
        If Not String.IsNullOrEmpty(txtResultDetails.Text) Then
            Clipboard.SetText(txtResultDetails.Text)
            Syncscf4()
        End If
    End Sub

    ''' <summary>
    ''' Same copy as the F4 button, followed by Syncscf12 instead of Syncscf4.
    ''' </summary>
    Private Sub BtnCopyResultDetails_Click_1(sender As Object, e As EventArgs) Handles btnCopyResultDetails.Click
        If Not String.IsNullOrEmpty(txtResultDetails.Text) Then
            Clipboard.SetText(txtResultDetails.Text)
            Syncscf12()
        End If
    End Sub

    ''' <summary>
    ''' Copies the reference details box instead of the main one, then runs Syncscreferencia.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        If Not String.IsNullOrEmpty(txtResultDetailsRef.Text) Then
            Clipboard.SetText(txtResultDetailsRef.Text)
            Syncscreferencia()
        End If
    End Sub
    ''' <summary>
    ''' Copies only, with no sync step afterwards.
    ''' </summary>
    Private Sub BtnCopyResultDetails1_Click(sender As Object, e As EventArgs) Handles btnCopyResultDetails1.Click
        If Not String.IsNullOrEmpty(txtResultDetails.Text) Then
            Clipboard.SetText(txtResultDetails.Text)
        End If
    End Sub
    ''' <summary>
    ''' Copies the reference details box only, with no sync step afterwards.
    ''' </summary>
    Private Sub Button1_Click_1(sender As Object, e As EventArgs) Handles Button1.Click
        If Not String.IsNullOrEmpty(txtResultDetailsRef.Text) Then
            Clipboard.SetText(txtResultDetailsRef.Text)
        End If
    End Sub

    ''' <summary>
    ''' Shared across instances so that any LogError call, on any form or thread, takes the same
    ''' lock.
    ''' </summary>
    Private Shared ReadOnly logLock As New Object()
    ''' <summary>
    ''' The temp folder is created here too, as FrmPesquisaN_Load creates it only at the end of its
    ''' steps. One lock for all forms and threads keeps appends from overlapping.
    ''' </summary>
    Private Sub LogError(errorMessage As String)
        Dim logFilePath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "OJTools", "ExportarEmails", "temp", "errorlog.txt")
        ' DateTime.Now is formatted with the current culture, so the timestamp layout depends on
        ' the machine's settings.
        Dim logEntry As String = $"{DateTime.Now}: {errorMessage}{Environment.NewLine}"
        SyncLock logLock
            Directory.CreateDirectory(Path.GetDirectoryName(logFilePath))
            ' LogError has no Try of its own. A failure here escapes to the caller, even when it
            ' is called from inside a Catch block.
            File.AppendAllText(logFilePath, logEntry)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Deletes only the files directly inside the output folder; subfolders and their contents
    ''' stay. Answering No closes the form. Any failure is logged, such as a missing folder or a
    ''' locked file, and files deleted before the failing one stay deleted.
    ''' </summary>
    Private Sub DeleteFolderContentsMain()
        Try
            Dim folderPath As String = txtStrHeaderOutput.Text
            ' The prompt shows the folder path so the user can see which folder will be emptied.
            Dim result As DialogResult = MessageBox.Show("Tem certeza de que deseja excluir todos os arquivos da pasta HabilusMail? " & folderPath & " ?", "Confirmação de exclusão", MessageBoxButtons.YesNo, MessageBoxIcon.Warning)
            If result = DialogResult.Yes Then
                Dim files As String() = Directory.GetFiles(folderPath)
                For Each fileName As String In files
                    File.Delete(fileName)
                Next
            Else
                Me.Close()
            End If
        Catch ex As Exception
            LogError(ex.ToString())
        End Try
    End Sub
    ''' <summary>
    ''' The tree is rebuilt from scratch after the delete step, whatever the answer was, so it shows
    ''' whatever files remain.
    ''' </summary>
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        DeleteFolderContentsMain()
        FolderTreeView.Nodes.Clear()
        Dim folderPath As String = txtStrHeaderOutput.Text
        Dim rootNode As New TreeNode(folderPath)
        FolderTreeView.Nodes.Add(rootNode)
        ' As on load, a folder that does not exist is shown without files.
        If Directory.Exists(folderPath) Then PopulateTreeViewWithFiles(folderPath, rootNode)
        FolderTreeView.ExpandAll()
    End Sub

    ''' <summary>
    ''' Adds one child node per file name, one level deep. Only UnauthorizedAccessException is
    ''' caught and shown as a placeholder node; other errors, such as a missing folder, reach the
    ''' caller.
    ''' </summary>
    Private Sub PopulateTreeViewWithFiles(dir As String, parentNode As TreeNode)
        Try
            Dim files As String() = Directory.GetFiles(dir) ' Get all files in the provided directory path

            If files.Length <> 0 Then
                Dim fi As FileInfo = Nothing
                For Each f As String In files
                    fi = New FileInfo(f) ' Set the full path
                    parentNode.Nodes.Add(fi.Name) ' Add only the file name to the TreeView
                Next
            End If

            ' Expands the whole tree on every call, not just the node being filled.
            FolderTreeView.ExpandAll() ' Expand all nodes
        Catch ex As UnauthorizedAccessException
            parentNode.Nodes.Add("Access Denied")
        End Try
    End Sub

    Private Sub FolderTreeView_NodeMouseDoubleClick(sender As Object, e As TreeNodeMouseClickEventArgs) Handles FolderTreeView.NodeMouseDoubleClick
        ' The root node's text is the full folder path. Path.Combine returns an absolute second
        ' argument unchanged, so double-clicking the root gives the folder itself; File.Exists is
        ' false for it and nothing opens. The "Access Denied" node likewise points to no file.
        Dim filePath As String = System.IO.Path.Combine(txtStrHeaderOutput.Text, e.Node.Text)
        If System.IO.File.Exists(filePath) Then
            Dim tempFilePath As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), e.Node.Text)
            ' The file is copied to the temp folder, overwriting any earlier copy with the same
            ' name, and that copy is opened. The file in the output folder is therefore not the
            ' one the viewer opens.
            System.IO.File.Copy(filePath, tempFilePath, True)
            Process.Start(tempFilePath)
        End If
    End Sub


    ''' <summary>
    ''' The two AutoHotkey checks come first. If either fails, the form closes before any config or
    ''' folder work starts. Every exception after that is caught by type, logged and shown, and the
    ''' form closes.
    ''' </summary>
    Private Sub FrmPesquisaN_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' First verify required files
            Dim errorMessage As String = AhkScripts.VerifyRequiredFiles()
            If Not String.IsNullOrEmpty(errorMessage) Then
                MessageBox.Show(errorMessage + vbCrLf + vbCrLf +
                "Please ensure AutoHotkey64.exe and required libraries are in the Resources folder.",
                "Missing Required Files", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Me.Close()
                Return
            End If

            ' Initialize AutoHotkey environment
            If Not AhkScripts.Initialize() Then
                MessageBox.Show("Failed to initialize AutoHotkey environment." + vbCrLf +
                          "Please check if AutoHotkey64.exe and required libraries are accessible.",
                          "Initialization Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Me.Close()
                Return
            End If


            InitializeTipoPapelComponents()

            Dim fileRef As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "OJTools", "ExportarEmails", "config", "regex_ref.txt")
            ' The reference file is optional; without it the editor stays empty. Setting Text also
            ' raises RtbRef_TextChanged.
            If File.Exists(fileRef) Then
                rtbRef.Text = File.ReadAllText(fileRef)
                HighlightRegexSyntax(rtbRef)
            End If

            ' Load the selected option from file
            Dim configPath As String = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "OJTools", "ExportarEmails", "config")
            Dim optionFilePath As String = System.IO.Path.Combine(configPath, "SelectedOption.txt")
            ' The first run creates the config folder and stores DontPrint, so the read below
            ' always finds a file.
            If Not System.IO.File.Exists(optionFilePath) Then
                System.IO.Directory.CreateDirectory(configPath)
                System.IO.File.WriteAllText(optionFilePath, "DontPrint") ' Set default option if file not found
            End If
            ' The text is not trimmed, so a file edited to "Print" plus a newline matches no case
            ' and falls back to DontPrint.
            Dim selectedOption As String = System.IO.File.ReadAllText(optionFilePath)
            Select Case selectedOption
                Case "Print"
                    rdoPrint.Checked = True
                Case "Email"
                    rdoEmail.Checked = True
                Case "Email1"
                    rdoEmail1.Checked = True
                Case "DontPrint"
                    rdoDontPrint.Checked = True
                Case "Digitalizacao"
                    rdoDigitalizacao.Checked = True
                Case Else
                    rdoDontPrint.Checked = True ' Default to "Don't Print" if the option is unknown
            End Select
            ' Runs after a radio button is ticked so that the colours match the restored option.
            UpdateRadioButtonColors()

            ' Get the version of the executing assembly
            Dim version As Version = Reflection.Assembly.GetExecutingAssembly().GetName().Version
            ' Display the version in the Label
            Label17.Text = "V." & version.ToString()

            ' A missing output folder leaves the tree empty with no root node, whereas Button3
            ' adds the root even then.
            Dim folderPath As String = txtStrHeaderOutput.Text
            If Directory.Exists(folderPath) Then
                Dim rootNode As New TreeNode(folderPath)
                FolderTreeView.Nodes.Add(rootNode)
                PopulateTreeViewWithFiles(folderPath, rootNode)
                FolderTreeView.ExpandAll()
            End If

            ' Fills the digitalization list and its combo box before the folder step below.
            LoadDigiConfig() ' Load the digi config

            ' The config folder already exists by this point if the option file was created above.
            ' Creating temp and qpdf only at the end is why LogError creates its own folder.
            Dim requiredFolders As String() = {
        Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "OJTools", "ExportarEmails", "temp"),
        Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "OJTools", "ExportarEmails", "config"),
        Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "OJTools", "ExportarEmails", "qpdf")
    }

            For Each folder In requiredFolders
                If Not Directory.Exists(folder) Then
                    Directory.CreateDirectory(folder)
                End If
            Next

        Catch ex As UnauthorizedAccessException
            ' Access problems, other I/O problems and anything else each get their own dialog
            ' title. All three log and then close the form from inside Load.
            MessageBox.Show("Access denied to required folders. Please run the application with appropriate permissions." + vbCrLf + vbCrLf +
                      ex.Message, "Access Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            LogError($"Access denied error during form load: {ex.Message}")
            Me.Close()
        Catch ex As System.IO.IOException
            MessageBox.Show("Error accessing required files or folders." + vbCrLf + vbCrLf +
                      ex.Message, "File Access Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            LogError($"IO error during form load: {ex.Message}")
            Me.Close()
        Catch ex As Exception
            MessageBox.Show($"An unexpected error occurred while loading the form: {ex.Message}",
                      "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            LogError($"Unexpected error during form load: {ex.Message}")
            Me.Close()
        End Try
    End Sub

    '''''''''''''''''''''''''''''''
    'DetecçãoReferenciadeSaida
    '''''''''''''''''''''''''''''''
    Private Sub BtnSaveRef_Click(sender As Object, e As EventArgs) Handles btnSaveRef.Click

        Try
            ' This is the file FrmPesquisaN_Load reads at startup. The config folder is not
            ' created here, so if it is missing, the error goes to the error dialog.
            Dim filePath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "OJTools", "ExportarEmails", "config", "regex_ref.txt")

            File.WriteAllText(filePath, rtbRef.Text)

            MessageBox.Show("Detecção de referência de saida gravado com sucesso", "Success", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show($"Error: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Colours the text pass by pass, one pattern at a time, and a later pass recolours characters
    ''' an earlier pass matched. For example, in "a{2}" the quantifier pass turns "{2}" blue, then
    ''' the digit pass turns "2" orange. The user's caret and selection are saved first and put back
    ''' at the end.
    ''' </summary>
    Private Sub HighlightRegexSyntax(rtb As RichTextBox)
        Dim selectionStart As Integer = rtb.SelectionStart
        Dim selectionLength As Integer = rtb.SelectionLength

        ' Define regex patterns and colors
        Dim patterns As New Dictionary(Of String, Color) From {
            {"(\*|\+|\?|{\d+,?\d*})", Color.Blue},    ' Quantifiers
            {"(\\d|\\D|\\w|\\W|\\s|\\S)", Color.Green},      ' Character classes
            {"(\^|\$)|", Color.Red},                  ' Anchors
            {"(\\b|\|\\\\|\\(|\\)|\[|\])", Color.Purple}, ' Special characters
            {"\d", Color.Orange}                      ' Digits
        }

        ' Apply highlights based on regex patterns
        For Each pattern In patterns
            Dim regex As New Regex(pattern.Key)
            For Each match As Match In regex.Matches(rtb.Text)
                rtb.SelectionStart = match.Index
                rtb.SelectionLength = match.Length
                rtb.SelectionColor = pattern.Value
            Next
        Next

        ' Restore the original selection and color
        rtb.SelectionStart = selectionStart
        rtb.SelectionLength = selectionLength
        ' Setting SelectionColor after restoring the selection sets the colour of the restored
        ' selection and of new typing at the caret, not of the whole text.
        rtb.SelectionColor = Color.Black
    End Sub


    Private Sub RtbRef_TextChanged(sender As Object, e As EventArgs) Handles rtbRef.TextChanged
        ' Runs on every edit and rescans the full text each time, so the cost grows with the
        ' length of the reference text.
        HighlightRegexSyntax(rtbRef)
    End Sub


    Private Sub SaveAndMergeEmails()
        ' The merged file path that fileProcessor returns is discarded here; only the execute
        ' handlers use it.
        fileProcessor.SaveAndMergeEmails()
    End Sub

    ''''''''''''''''''''''''''
    'Definition of Header Text
    ''''''''''''''''''''''''''

    Private Function GetCurrentHeaderInfo() As HeaderInfo
        ' Passed to FileProcessor as a delegate. Each call builds a new HeaderInfo from this form,
        ' so it reflects the controls at the time of the call.
        Return New HeaderInfo(Me)
    End Function

    Private Sub UpdateHeaderInfo()
        ' Replaces the whole FileProcessor instead of updating it, so every keystroke in the
        ' header boxes below creates a new instance.
        fileProcessor = New FileProcessor(Me, AddressOf GetCurrentHeaderInfo)
    End Sub

    ''' <summary>
    ''' Each header checkbox and textbox handler below only rebuilds the FileProcessor, so any
    ''' change to them reaches the next merge.
    ''' </summary>
    Private Sub chkEnableHeader_CheckedChanged(sender As Object, e As EventArgs) Handles chkEnableHeader.CheckedChanged
        UpdateHeaderInfo()
    End Sub
    Private Sub chkDisplayUnidadeComarca_CheckedChanged(sender As Object, e As EventArgs) Handles chkDisplayUnidadeComarca.CheckedChanged
        UpdateHeaderInfo()
    End Sub

    Private Sub chkDisplayUnidadeNucleo_CheckedChanged(sender As Object, e As EventArgs) Handles chkDisplayUnidadeNucleo.CheckedChanged
        UpdateHeaderInfo()
    End Sub

    Private Sub chkDisplayUnidadeseccao_CheckedChanged(sender As Object, e As EventArgs) Handles chkDisplayUnidadeseccao.CheckedChanged
        UpdateHeaderInfo()
    End Sub

    Private Sub chkDisplayUserName_CheckedChanged(sender As Object, e As EventArgs) Handles chkDisplayUserName.CheckedChanged
        UpdateHeaderInfo()
    End Sub

    Private Sub chkDisplayDataRegisto_CheckedChanged(sender As Object, e As EventArgs) Handles chkDisplayDataRegisto.CheckedChanged
        UpdateHeaderInfo()
    End Sub

    Private Sub chkDisplayNuipcText_CheckedChanged(sender As Object, e As EventArgs) Handles chkDisplayNuipcText.CheckedChanged
        UpdateHeaderInfo()
    End Sub
    Private Sub chkDisplayReferencia_CheckedChanged(sender As Object, e As EventArgs) Handles chkDisplayReferencia.CheckedChanged
        UpdateHeaderInfo()
    End Sub

    Private Sub txtStrHeaderUnidadeComarca_TextChanged(sender As Object, e As EventArgs) Handles txtStrHeaderUnidadeComarca.TextChanged
        UpdateHeaderInfo()
    End Sub

    Private Sub txtStrHeaderUnidadeNucleo_TextChanged(sender As Object, e As EventArgs) Handles txtStrHeaderUnidadeNucleo.TextChanged
        UpdateHeaderInfo()
    End Sub

    Private Sub txtStrHeaderUnidadeseccao_TextChanged(sender As Object, e As EventArgs) Handles txtStrHeaderUnidadeseccao.TextChanged
        UpdateHeaderInfo()
    End Sub

    Private Sub txtAreaProcessual_TextChanged(sender As Object, e As EventArgs) Handles txtAreaProcessual.TextChanged
        UpdateHeaderInfo()
    End Sub

    Private Sub txtApresentante_TextChanged(sender As Object, e As EventArgs) Handles txtApresentante.TextChanged
        UpdateHeaderInfo()
    End Sub

    Private Sub txtMagistrado_TextChanged(sender As Object, e As EventArgs) Handles txtMagistrado.TextChanged
        UpdateHeaderInfo()
    End Sub

    Private Sub txtUnidadeOrganica_TextChanged(sender As Object, e As EventArgs) Handles txtUnidadeOrganica.TextChanged
        UpdateHeaderInfo()
    End Sub

    Private Sub txtObservacoes_TextChanged(sender As Object, e As EventArgs) Handles txtObservacoes.TextChanged
        UpdateHeaderInfo()
    End Sub

    Private Sub txtResultDetails_TextChanged(sender As Object, e As EventArgs) Handles txtResultDetails.TextChanged
        ' This also fires when a lstResults selection is copied into the box.
        UpdateHeaderInfo()
    End Sub
    Private Sub txtnstrHeaderText_TextChanged(sender As Object, e As EventArgs) Handles txtnstrHeaderText.TextChanged
        UpdateHeaderInfo()
    End Sub

    ''' <summary>
    ''' Deletes the temporary viewer page and the display copy once a navigation finishes. Failures
    ''' are only written to the console. The handler then detaches itself, even if deleting failed,
    ''' so later navigations delete nothing.
    ''' </summary>
    Private Sub OnPdfDisplayCompleted(sender As Object, e As CoreWebView2NavigationCompletedEventArgs)
        Try
            ' Delete the temporary viewer HTML file
            Dim viewerPath As String = Path.Combine(Path.GetTempPath(), "pdfviewer.html")
            If File.Exists(viewerPath) Then
                File.Delete(viewerPath)
            End If

            ' Delete the display copy
            Dim displayCopyPath As String = Path.Combine(Path.GetTempPath(), "display_copy.pdf")
            If File.Exists(displayCopyPath) Then
                File.Delete(displayCopyPath)
            End If
        Catch ex As Exception
            Console.WriteLine($"Error cleaning up temporary files: {ex.Message}")
        End Try

        ' Remove the event handler so that cleanup only happens once
        RemoveHandler WebView2_1.CoreWebView2.NavigationCompleted, AddressOf OnPdfDisplayCompleted
    End Sub


    ''''''''''''digi config'''''''
    Private Sub btnDigiAdd_Click(sender As Object, e As EventArgs) Handles btnDigiAdd.Click
        ' Whitespace-only input is ignored, but duplicates are not. A text equal to a default item
        ' appears twice until the next load, when LoadDigiConfig drops the saved copy.
        If Not String.IsNullOrWhiteSpace(txtDigiInput.Text) Then
            lstDigiConfig.Items.Add(txtDigiInput.Text)
            txtDigiInput.Clear()
            SaveDigiConfig()
            UpdateDigiComboBox()
        End If
    End Sub

    Private Sub btnDigiDelete_Click(sender As Object, e As EventArgs) Handles btnDigiDelete.Click
        ' SelectedIndex is -1 when nothing is selected, so the button then does nothing.
        If lstDigiConfig.SelectedIndex <> -1 Then
            ' Check if selected item is in DefaultItems
            If DEFAULT_ITEMS.Contains(lstDigiConfig.SelectedItem.ToString()) Then
                MessageBox.Show("Este item não pode ser eliminado.", "Aviso", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If

            ' The list is saved and the combo refilled after every removal, so the file and
            ' cboDigiType stay in step with the list.
            lstDigiConfig.Items.RemoveAt(lstDigiConfig.SelectedIndex)
            SaveDigiConfig()
            UpdateDigiComboBox()
        End If
    End Sub

    Private Sub LoadDigiConfig()
        Try
            Dim configPath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments),
                                          "OJTools",
                                          "ExportarEmails",
                                          "config",
                                          "digi_config.txt")

            ' Defaults always come first and cannot be lost by editing the file. SaveDigiConfig
            ' writes them out too, which is why saved lines equal to a default are skipped below.
            lstDigiConfig.Items.Clear()

            ' First add default items
            For Each item In DEFAULT_ITEMS
                lstDigiConfig.Items.Add(item)
            Next

            ' Then load saved items
            If File.Exists(configPath) Then
                ' Every line becomes an item, so a blank line in the file shows up as an empty
                ' entry.
                Dim savedItems As String() = File.ReadAllLines(configPath)
                For Each item In savedItems
                    ' Only add if not already among the default items
                    If Not DEFAULT_ITEMS.Contains(item) Then
                        lstDigiConfig.Items.Add(item)
                    End If
                Next
            End If

            UpdateDigiComboBox()

        Catch ex As Exception
            LogError($"Error loading digi config: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Refills cboDigiType with the digitalization texts, keeping the current choice while it is
    ''' still listed.
    ''' </summary>
    Private Sub UpdateDigiComboBox()
        ' The current choice is read from Text before Clear resets it. For example, if "X" was
        ' chosen and is still listed, it is selected again; if it was just deleted, the combo is
        ' left with no selection.
        Dim currentChoice As String = cboDigiType.Text
        cboDigiType.Items.Clear()
        For Each item In lstDigiConfig.Items
            cboDigiType.Items.Add(item)
        Next
        cboDigiType.SelectedItem = If(cboDigiType.Items.Contains(currentChoice), currentChoice, Nothing)
    End Sub

    ''' <summary>
    ''' Writes the digitalization texts to the file LoadDigiConfig reads.
    ''' </summary>
    Private Sub SaveDigiConfig()
        Try
            Dim configPath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "OJTools", "ExportarEmails", "config", "digi_config.txt")
            ' Writes every list item, defaults included, one per line, replacing the file. The
            ' config folder is not created here. On failure only a log entry is made, and the list
            ' on screen keeps the change until the form reloads.
            File.WriteAllLines(configPath, lstDigiConfig.Items.Cast(Of Object).Select(Function(item) item.ToString()))
        Catch ex As Exception
            LogError($"Error saving digi config: {ex.Message}")
        End Try
    End Sub


End Class
