' Runs a settings form that keeps its values as key=value lines in a config.txt file three folders
' below My Documents, and it also manages a grid of paper types whose checked rows are kept
' through tipoPapelConfig. The constructor builds the progress panel and the paper-type grid
' first, then fills the controls from the file or writes defaults to it. LoadConfiguration only
' fills controls. SaveConfiguration copies the text boxes into the shared strHeader… values, adds
' a trailing backslash to the folder paths and rewrites the whole file. The delivery radio buttons
' follow the group e-mail box, and each checkbox click in the grid updates the combo box and saves
' the checked list.
Imports System.ComponentModel
Imports System.IO
Imports System.Windows.Forms.DataFormats
Imports DrataRel.MainForm
Imports Microsoft.Web.WebView2.WinForms
Imports Microsoft.Web.WebView2.Core

Partial Public Class frmPesquisaN
    Inherits System.Windows.Forms.Form


    Public BackgroundWorker1 As New BackgroundWorker
    Public _selectedOption As String = ""
    Public _tabName As String = ""
    Public _executeFullAfterClose As Boolean = False
    Public valueToPass As String = ""
    Private fileProcessor As FileProcessor

    ' Progress UI controls
    Private progressBar As ProgressBar
    Private progressLabel As Label
    Private progressPanel As Panel

    ''' <summary>
    ''' Order matters here: InitializeComponent must create the designer controls before anything
    ''' else runs. The progress panel is added to TabPage1, and the grid columns are built before
    ''' rows are loaded. The configuration is read last, so its values land in controls that already
    ''' exist and are not overwritten by later setup.
    ''' </summary>
    Public Sub New()
        ' Chame InitializeComponent primeiro para garantir que os controles sejam instanciados
        InitializeComponent()

        ' Agora configure o FileProcessor
        fileProcessor = New FileProcessor(Me, AddressOf GetCurrentHeaderInfo)

        ' Initialize progress bar
        InitializeProgressBar()

        'digitalizer system init code!!!
        InitializeTipoPapelComponents()

        ' Both folders sit under the user's My Documents. The log and qpdf defaults in
        ' SetDefaultConfigurationValues point into this same tree, and the export default points
        ' to a temp folder beside config.
        Dim appDataPath As String = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "OJTools", "ExportarEmails")
        Dim configDirectory As String = System.IO.Path.Combine(appDataPath, "config")

        ' Ensure the directories exist
        If Not Directory.Exists(appDataPath) Then Directory.CreateDirectory(appDataPath)
        ' Directory.CreateDirectory also creates missing parent folders, so the second check alone
        ' would be enough. Both checks make sure config.txt can be opened for writing below.
        If Not Directory.Exists(configDirectory) Then Directory.CreateDirectory(configDirectory)

        ' Set the configuration file path
        configFilePath = System.IO.Path.Combine(configDirectory, "config.txt")

        ' Load configuration values directly
        If System.IO.File.Exists(configFilePath) Then
            ' On a later start, only the controls are filled here; the shared strHeader… values
            ' are assigned only when SaveConfiguration runs.
            LoadConfiguration()
        Else
            ' Set default values if the configuration file does not exist
            SetDefaultConfigurationValues()
            ' On first run, the defaults are written straight away, so SaveConfiguration's success
            ' message box appears while the form is still being constructed.
            SaveConfiguration()
        End If

    End Sub
#Region "ProgressSystem##########################################################################################################################" '
    ''' <summary>
    ''' The panel is 50 pixels high and docked at the bottom of TabPage1. The Fill label is added
    ''' before the Top bar, so docking gives the bar the top 23 pixels and the label the remaining
    ''' 27. The panel stays hidden until ShowProgress is called.
    ''' </summary>
    Private Sub InitializeProgressBar()
        ' Create a panel to contain the progress bar and label
        progressPanel = New Panel()
        progressPanel.Height = 50
        progressPanel.Dock = DockStyle.Bottom
        progressPanel.Visible = False

        ' Create the progress bar
        progressBar = New ProgressBar()
        progressBar.Dock = DockStyle.Top
        progressBar.Height = 23

        ' Create the label
        progressLabel = New Label()
        progressLabel.Dock = DockStyle.Fill
        progressLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft

        ' Add controls to the panel
        progressPanel.Controls.Add(progressLabel)
        progressPanel.Controls.Add(progressBar)

        ' Add the panel to the form at the bottom
        TabPage1.Controls.Add(progressPanel)

        ' Bring the panel to the front so it's visible
        progressPanel.BringToFront()
    End Sub

    ''' <summary>
    ''' DoEvents pumps pending window messages, so the panel paints even when the caller keeps the
    ''' UI thread busy with its own work.
    ''' </summary>
    Public Sub ShowProgress()
        ' Show the progress panel
        progressPanel.Visible = True
        System.Windows.Forms.Application.DoEvents()  ' Process UI events to update the display
    End Sub

    Public Sub HideProgress()
        ' Hide the progress panel when complete
        progressPanel.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Safe to call from a worker thread: Invoke runs the same method again on the UI thread and
    ''' waits for it. For example, (3, 10) sets the bar to 3 of 10 and shows "Progresso... 3/10".
    ''' </summary>
    Public Sub UpdateProgress(value As Integer, maxValue As Integer)
        ' Update the progress bar and label
        If Me.InvokeRequired Then
            Me.Invoke(Sub() UpdateProgress(value, maxValue))
        Else
            ' Maximum is set before Value so that a larger new value fits the new range. The value
            ' must still lie between the bar's Minimum (0 unless changed) and maxValue, or the
            ' ProgressBar throws.
            progressBar.Maximum = maxValue
            progressBar.Value = value
            progressLabel.Text = $"Progresso... {value}/{maxValue}"
            System.Windows.Forms.Application.DoEvents()
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Held as a field, but used only inside LoadConfiguration, which opens the file and closes it
    ''' at the end.
    ''' </summary>
    Private configFile As StreamReader

    ''' <summary>
    ''' Each line is split at '=' and matched by its exact, case-sensitive key. Text keys go
    ''' straight into their TextBox. Boolean keys go through Boolean.Parse, which accepts the
    ''' "True"/"False" text that SaveConfiguration writes from Checked.
    ''' </summary>
    Private Sub LoadConfiguration()
        ' Load configuration settings from the ini file
        configFile = New StreamReader(configFilePath) ' Set the configuration file path
        While Not configFile.EndOfStream
            Dim line As String = configFile.ReadLine()
            ' Only the text between the first and second '=' is used as the value. For example,
            ' "strGroupEmail=a=b" yields "a".
            Dim parts As String() = line.Split("="c)
            ' Keys with no matching Case are skipped. This includes strHeaderAdmin and
            ' strHeaderErrorReport, which SaveConfiguration writes but this form never reads back.
            Select Case parts(0)
                Case "strHeaderUnidadeComarca"
                    txtStrHeaderUnidadeComarca.Text = parts(1)
                Case "strHeaderUnidadeNucleo"
                    txtStrHeaderUnidadeNucleo.Text = parts(1)
                Case "strHeaderUnidadeseccao"
                    txtStrHeaderUnidadeseccao.Text = parts(1)
                Case "strHeaderExport"
                    txtStrHeaderExport.Text = parts(1)
                Case "strHeaderLog"
                    txtStrHeaderLog.Text = parts(1)
                Case "strHeaderQpdf"
                    txtStrHeaderQpdf.Text = parts(1)
                Case "strHeaderOutput"
                    txtStrHeaderOutput.Text = parts(1)
                Case "chkEnableHeader"
                    ' An empty value, as in "chkEnableHeader=", checks the box. The same rule
                    ' applies to every checkbox key, including chkSkipMergePDF, whose built-in
                    ' default is False.
                    chkEnableHeader.Checked = If(String.IsNullOrEmpty(parts(1)), True, Boolean.Parse(parts(1)))
                Case "chkSkipMergePDF"
                    chkSkipMergePDF.Checked = If(String.IsNullOrEmpty(parts(1)), True, Boolean.Parse(parts(1)))
                Case "chkDisplayUnidadeComarca"
                    chkDisplayUnidadeComarca.Checked = If(String.IsNullOrEmpty(parts(1)), True, Boolean.Parse(parts(1)))
                Case "chkDisplayUnidadeNucleo"
                    chkDisplayUnidadeNucleo.Checked = If(String.IsNullOrEmpty(parts(1)), True, Boolean.Parse(parts(1)))
                Case "chkDisplayUnidadeseccao"
                    chkDisplayUnidadeseccao.Checked = If(String.IsNullOrEmpty(parts(1)), True, Boolean.Parse(parts(1)))
                Case "chkDisplayUserName"
                    chkDisplayUserName.Checked = If(String.IsNullOrEmpty(parts(1)), True, Boolean.Parse(parts(1)))
                Case "chkDisplayDataRegisto"
                    chkDisplayDataRegisto.Checked = If(String.IsNullOrEmpty(parts(1)), True, Boolean.Parse(parts(1)))
                Case "chkDisplayNuipcText"
                    chkDisplayNuipcText.Checked = If(String.IsNullOrEmpty(parts(1)), True, Boolean.Parse(parts(1)))
                Case "chkDisplayReferencia"
                    chkDisplayReferencia.Checked = If(String.IsNullOrEmpty(parts(1)), True, Boolean.Parse(parts(1)))
                Case "strGroupEmail"
                    txtstrGroupEmail.Text = parts(1)
                Case "chktxtMagistrado"
                    chktxtMagistrado.Checked = If(String.IsNullOrEmpty(parts(1)), True, Boolean.Parse(parts(1)))
                Case "chktxtUnidadeOrganica"
                    chktxtUnidadeOrganica.Checked = If(String.IsNullOrEmpty(parts(1)), True, Boolean.Parse(parts(1)))
                Case "chktxtAreaProcessual"
                    chktxtAreaProcessual.Checked = If(String.IsNullOrEmpty(parts(1)), True, Boolean.Parse(parts(1)))
                Case "chktxtApresentante"
                    chktxtApresentante.Checked = If(String.IsNullOrEmpty(parts(1)), True, Boolean.Parse(parts(1)))
                Case "chktxtObservacoes"
                    chktxtObservacoes.Checked = If(String.IsNullOrEmpty(parts(1)), True, Boolean.Parse(parts(1)))
            End Select
        End While
        configFile.Close()
    End Sub

    ''' <summary>
    ''' These values reach disk only when the constructor finds no config file. They fill the
    ''' controls, and SaveConfiguration then writes them out.
    ''' </summary>
    Private Sub SetDefaultConfigurationValues()
        txtStrHeaderUnidadeComarca.Text = "Comarca Lisboa Norte"
        txtStrHeaderUnidadeNucleo.Text = "Nucleo Loures"
        txtStrHeaderUnidadeseccao.Text = "Unidade Central(MP)"
        txtStrHeaderExport.Text = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "OJTools", "ExportarEmails", "temp")
        txtStrHeaderLog.Text = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "OJTools", "ExportarEmails", "config")
        txtStrHeaderQpdf.Text = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "OJTools", "ExportarEmails", "qpdf")
        txtStrHeaderOutput.Text = "C:\_HabilusMail"
        chkEnableHeader.Checked = True
        chkDisplayUnidadeComarca.Checked = True
        chkDisplayUnidadeNucleo.Checked = True
        chkDisplayUnidadeseccao.Checked = True
        chkDisplayUserName.Checked = True
        chkDisplayDataRegisto.Checked = True
        chkDisplayNuipcText.Checked = True
        chkDisplayReferencia.Checked = True
        chkSkipMergePDF.Checked = False
        txtstrGroupEmail.Text = ""
        chktxtMagistrado.Checked = True
        chktxtUnidadeOrganica.Checked = True
        chktxtAreaProcessual.Checked = False
        chktxtApresentante.Checked = False
        chktxtObservacoes.Checked = False
    End Sub

    ''' <summary>
    ''' Adds a single trailing backslash when the path lacks one. For example, "C:\out" becomes
    ''' "C:\out\", "C:\out\" is returned unchanged, and an empty string stays empty, so the Length
    ''' check also guards the index.
    ''' </summary>
    Private Function AjouterAntislashAuChemin(chemin As String) As String
        Dim backslash As Char = "\"c

        If chemin.Length > 0 AndAlso chemin(chemin.Length - 1) <> backslash Then
            chemin &= backslash
        End If

        Return chemin
    End Function


    ''' <summary>
    ''' Copies the controls into the shared strHeader… and strGroupEmail values first, so the file
    ''' and those values agree. It then rewrites the file in full. Any write error is shown in a
    ''' message box rather than raised, so callers such as BtnSave_Click continue and close the form
    ''' anyway.
    ''' </summary>
    Private Sub SaveConfiguration()
        strHeaderUnidadeComarca = txtStrHeaderUnidadeComarca.Text
        strHeaderUnidadeNucleo = txtStrHeaderUnidadeNucleo.Text
        strHeaderUnidadeseccao = txtStrHeaderUnidadeseccao.Text

        ' Only the four folder paths are normalised. Comarca, núcleo and secção text and the group
        ' e-mail are stored exactly as typed.
        strHeaderExport = AjouterAntislashAuChemin(txtStrHeaderExport.Text)
        strHeaderLog = AjouterAntislashAuChemin(txtStrHeaderLog.Text)
        strHeaderQpdf = AjouterAntislashAuChemin(txtStrHeaderQpdf.Text)
        strHeaderOutput = AjouterAntislashAuChemin(txtStrHeaderOutput.Text)

        strGroupEmail = txtstrGroupEmail.Text

        ' Ensure the directory for the config file exists
        Dim configDirectory As String = System.IO.Path.GetDirectoryName(configFilePath)
        If Not Directory.Exists(configDirectory) Then
            Directory.CreateDirectory(configDirectory)
        End If

        ' Save configuration values to the ini file
        Try
            ' The False argument truncates the file, so every key must be written on each save;
            ' any key left out here would be lost from the file.
            Using writer As New StreamWriter(configFilePath, False) ' Set the configuration file path
                writer.WriteLine($"strHeaderUnidadeComarca={strHeaderUnidadeComarca}")
                writer.WriteLine($"strHeaderUnidadeNucleo={strHeaderUnidadeNucleo}")
                writer.WriteLine($"strHeaderUnidadeseccao={strHeaderUnidadeseccao}")
                writer.WriteLine($"strHeaderExport={strHeaderExport}")
                writer.WriteLine($"strHeaderLog={strHeaderLog}")
                writer.WriteLine($"strHeaderQpdf={strHeaderQpdf}")
                ' These two keys are written from their current shared values, since no control on
                ' this form sets them.
                writer.WriteLine($"strHeaderAdmin={strHeaderAdmin}")
                writer.WriteLine($"strHeaderErrorReport={strHeaderErrorReport}")
                writer.WriteLine($"strHeaderOutput={strHeaderOutput}")
                writer.WriteLine($"strGroupEmail={strGroupEmail}")
                writer.WriteLine($"chkEnableHeader={chkEnableHeader.Checked}")
                writer.WriteLine($"chkSkipMergePDF={chkSkipMergePDF.Checked}")
                writer.WriteLine($"chkDisplayUnidadeComarca={chkDisplayUnidadeComarca.Checked}")
                writer.WriteLine($"chkDisplayUnidadeNucleo={chkDisplayUnidadeNucleo.Checked}")
                writer.WriteLine($"chkDisplayUnidadeseccao={chkDisplayUnidadeseccao.Checked}")
                writer.WriteLine($"chkDisplayUserName={chkDisplayUserName.Checked}")
                writer.WriteLine($"chkDisplayDataRegisto={chkDisplayDataRegisto.Checked}")
                writer.WriteLine($"chkDisplayNuipcText={chkDisplayNuipcText.Checked}")
                writer.WriteLine($"chkDisplayReferencia={chkDisplayReferencia.Checked}")
                writer.WriteLine($"chktxtMagistrado={chktxtMagistrado.Checked}")
                writer.WriteLine($"chktxtUnidadeOrganica={chktxtUnidadeOrganica.Checked}")
                writer.WriteLine($"chktxtAreaProcessual={chktxtAreaProcessual.Checked}")
                writer.WriteLine($"chktxtApresentante={chktxtApresentante.Checked}")
                writer.WriteLine($"chktxtObservacoes={chktxtObservacoes.Checked}")
            End Using

            ' Shown after every successful save, including the first-run save made from the
            ' constructor.
            MsgBox("Ficheiro de configuração guardado com sucesso." & vbCrLf & vbCrLf & "(" & configFilePath & ")")
        Catch ex As Exception
            MsgBox($"erro {ex.Message}")
        End Try
    End Sub


    Private Sub BtnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        ' Save configuration values to the ini file, then close the form. The close is here and
        ' not in SaveConfiguration, which the constructor also calls on first run.
        SaveConfiguration()
        Me.Close()
    End Sub

    Private Sub Creditos_Click(sender As Object, e As EventArgs) Handles creditos.Click
        Process.Start("https://software.example/Downloads/")
    End Sub


    ''' <summary>
    ''' Replaces txtnstrHeaderText only when the clipboard holds non-empty text; otherwise the box
    ''' keeps its current contents.
    ''' </summary>
    Private Sub BtnPasteFromClipboard_Click(sender As Object, e As EventArgs) Handles btnPasteFromClipboard.Click

        ' Verifica se a área de transferência possui texto
        If Clipboard.ContainsText() Then
            ' Obtém o texto da área de transferência
            Dim clipboardText As String = Clipboard.GetText()

            ' Verifica se o texto obtido não é vazio
            If Not String.IsNullOrEmpty(clipboardText) Then
                ' Define o texto na TextBox
                txtnstrHeaderText.Text = clipboardText
            End If
        End If
    End Sub

    ''' <summary>
    ''' Normalises the clicked "number/suffix" entry in place and copies it to txtResultDetails. For
    ''' example, "00042/2023" becomes "42/2023", and "000/2023" becomes "0/2023". Entries with no
    ''' slash, or with more than one slash, are left untouched and are not copied.
    ''' </summary>
    Private Sub LstResults_Click(sender As Object, e As EventArgs) Handles lstResults.Click
        If lstResults.SelectedIndex >= 0 Then
            ' Get the selected item text
            Dim selectedText As String = lstResults.Items(lstResults.SelectedIndex).ToString()
            Dim parts() As String = selectedText.Split("/"c)
            If parts.Length = 2 Then
                ' Remove leading zeros from the first part
                Dim firstPart As String = parts(0).TrimStart("0"c)
                ' Handle case where first part is zero after removing leading zeros
                If String.IsNullOrEmpty(firstPart) Then firstPart = "0"
                ' Update the ListBox item with the formatted text
                lstResults.Items(lstResults.SelectedIndex) = firstPart & "/" & parts(1)
                ' Display the formatted text in the TextBox
                txtResultDetails.Text = firstPart & "/" & parts(1)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as the first paste button, but it fills txtResultDetails, so it overwrites any
    ''' text the list click placed there.
    ''' </summary>
    Private Sub BtnPasteFromClipboard1_Click(sender As Object, e As EventArgs) Handles btnPasteFromClipboard1.Click
        ' Check if the clipboard contains text
        If Clipboard.ContainsText() Then
            ' Get the text from the clipboard
            Dim clipboardText As String = Clipboard.GetText()

            ' Check if the text is not empty
            If Not String.IsNullOrEmpty(clipboardText) Then
                ' Set the TextBox text to the clipboard text
                txtResultDetails.Text = clipboardText
            End If
        End If
    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' A change to the group e-mail can enable or disable the two e-mail options, so their state
    ''' and colours are recomputed on every keystroke.
    ''' </summary>
    Private Sub txtstrGroupEmail_TextChanged(sender As Object, e As EventArgs) Handles txtstrGroupEmail.TextChanged
        UpdateHeaderInfo()
        UpdateRadioButtonsState()
    End Sub

    ''' <summary>
    ''' The e-mail options are available only when the group e-mail holds non-whitespace text.
    ''' rdoPrint, rdoDontPrint and rdoDigitalizacao are never disabled here.
    ''' </summary>
    Private Sub UpdateRadioButtonsState()
        Dim isGroupEmailEmpty As Boolean = String.IsNullOrWhiteSpace(txtstrGroupEmail.Text)
        rdoEmail.Enabled = Not isGroupEmailEmpty
        rdoEmail1.Enabled = Not isGroupEmailEmpty

        ' Ensure rdoDontPrint is automatically checked if rdoEmail and rdoEmail1 are disabled
        If isGroupEmailEmpty Then
            ' A checked option that has just become disabled gets moved to rdoDontPrint. That
            ' change raises rdoDontPrint's CheckedChanged event, which calls this method again.
            ' The nested pass finds rdoDontPrint already True, and assigning the same value raises
            ' no further event, so the recursion stops.
            If rdoEmail.Checked OrElse rdoEmail1.Checked Then
                rdoDontPrint.Checked = True
            End If
        End If

        ' Update the background color of radio buttons
        UpdateRadioButtonColors()
    End Sub

    ''' <summary>
    ''' An option is highlighted light green only while it is checked and, for the print and e-mail
    ''' options, also enabled. A disabled option keeps the default control colour even if it is
    ''' still checked.
    ''' </summary>
    Private Sub UpdateRadioButtonColors()
        ' Update the background color of radio buttons
        rdoPrint.BackColor = If(rdoPrint.Enabled, If(rdoPrint.Checked, Color.LightGreen, SystemColors.Control), SystemColors.Control)
        rdoEmail.BackColor = If(rdoEmail.Enabled, If(rdoEmail.Checked, Color.LightGreen, SystemColors.Control), SystemColors.Control)
        rdoEmail1.BackColor = If(rdoEmail1.Enabled, If(rdoEmail1.Checked, Color.LightGreen, SystemColors.Control), SystemColors.Control)
        rdoDontPrint.BackColor = If(rdoDontPrint.Checked, Color.LightGreen, SystemColors.Control)
        rdoDigitalizacao.BackColor = If(rdoDigitalizacao.Checked, Color.LightGreen, SystemColors.Control)
    End Sub

    ''' <summary>
    ''' All five delivery options share this same handler body. Every check change recomputes the
    ''' enabled state and the highlight colours, so exactly the current choice stays highlighted.
    ''' </summary>
    Private Sub rdoPrint_CheckedChanged(sender As Object, e As EventArgs) Handles rdoPrint.CheckedChanged
        UpdateRadioButtonsState()
    End Sub

    Private Sub rdoEmail_CheckedChanged(sender As Object, e As EventArgs) Handles rdoEmail.CheckedChanged
        UpdateRadioButtonsState()
    End Sub

    Private Sub rdoEmail1_CheckedChanged(sender As Object, e As EventArgs) Handles rdoEmail1.CheckedChanged
        UpdateRadioButtonsState()
    End Sub

    Private Sub rdoDontPrint_CheckedChanged(sender As Object, e As EventArgs) Handles rdoDontPrint.CheckedChanged
        UpdateRadioButtonsState()
    End Sub

    Private Sub rdoDigitalizacao_CheckedChanged(sender As Object, e As EventArgs) Handles rdoDigitalizacao.CheckedChanged
        UpdateRadioButtonsState()
    End Sub

#Region "DigitalizerSystem##########################################################################################################################" '
    Private tipoPapelManager As TipoPapelManager
    Private tipoPapelConfig As TipoPapelConfig
    Private lastUsedConfigPath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments),
                                                      "OJTools", "ExportarEmails", "config", "lastused_tipopapel.txt")
    ''' <summary>
    ''' These two fixed entries are the only items lstDigiConfig receives; the list is cleared and
    ''' refilled from this array during initialisation.
    ''' </summary>
    Private ReadOnly DEFAULT_ITEMS As String() = {"Existe Suporte Fisico", "n.º 13 do art. 144 do CPC"}
    Private isInitialized As Boolean = False
    ' Set when a click's own checkbox edit was committed, so the click handler does not toggle again.
    Private checkBoxCommitted As Boolean = False

    ' Component initialization method
    Private Sub InitializeTipoPapelComponents()
        ' Any failure here shows one error box and logs the exception, and isInitialized stays
        ' False. The constructor then goes on to load the configuration, even if the grid is only
        ' partly set up.
        Try
            ' Initialize core objects
            tipoPapelManager = New TipoPapelManager()
            tipoPapelConfig = New TipoPapelConfig()

            ' Configure the DataGridView directly
            With dgvTipoPapel
                ' Basic setup
                .AutoGenerateColumns = False
                .AllowUserToAddRows = False
                .AllowUserToDeleteRows = False
                .MultiSelect = False
                .SelectionMode = DataGridViewSelectionMode.FullRowSelect

                ' Clear any existing columns
                .Columns.Clear()

                ' First column - Checkbox
                Dim chkColumn As New DataGridViewCheckBoxColumn()
                ' The checkbox must be column 0 and the paper-type text column 1. Every method
                ' below addresses the cells by these indexes, not by name.
                chkColumn.Name = "Selected"
                chkColumn.HeaderText = ""
                chkColumn.Width = 50
                chkColumn.ReadOnly = False  ' Allow interaction
                .Columns.Add(chkColumn)

                ' Second column - Text
                Dim txtColumn As New DataGridViewTextBoxColumn()
                txtColumn.Name = "TipoPapel"
                txtColumn.HeaderText = "Tipo Papel"
                txtColumn.ReadOnly = True
                txtColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .Columns.Add(txtColumn)

                ' Allow checkbox clicking without entering edit mode
                .EditMode = DataGridViewEditMode.EditOnEnter
            End With

            ' Re-attach event handlers
            RemoveHandler dgvTipoPapel.CellContentClick, AddressOf dgvTipoPapel_CellContentClick
            ' Removing before adding keeps a single subscription, even if this setup were run
            ' twice.
            AddHandler dgvTipoPapel.CellContentClick, AddressOf dgvTipoPapel_CellContentClick
            AddHandler dgvTipoPapel.CurrentCellDirtyStateChanged, AddressOf dgvTipoPapel_CurrentCellDirtyStateChanged
            RemoveHandler cboTipoPapel.SelectedIndexChanged, AddressOf cboTipoPapel_SelectedIndexChanged
            AddHandler cboTipoPapel.SelectedIndexChanged, AddressOf cboTipoPapel_SelectedIndexChanged

            ' Prepare lstDigiConfig
            lstDigiConfig.Items.Clear()
            For Each item In DEFAULT_ITEMS
                lstDigiConfig.Items.Add(item)
            Next

            ' Load data
            PopulateTipoPapelData()
            ' Rows must exist before their checked state can be restored, so population runs
            ' first. LoadCheckedState then refreshes the combo box from the result.
            LoadCheckedState()

            isInitialized = True
            Console.WriteLine("TipoPapel components initialized successfully")

        Catch ex As Exception
            MessageBox.Show("Error initializing components: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            LogError(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Only sets checkboxes, never clears them. Rows start unchecked from PopulateTipoPapelData,
    ''' except the default, so any saved name not present in the grid is simply ignored.
    ''' </summary>
    Private Sub LoadCheckedState()
        Try
            ' Load saved state
            Dim checkedItems As List(Of String) = tipoPapelConfig.LoadCheckedItems()
            Console.WriteLine($"Loading {checkedItems.Count} checked items")

            ' Find checkboxes to check and check them
            For Each row As DataGridViewRow In dgvTipoPapel.Rows
                Dim tipoPapel As String = row.Cells(1).Value.ToString()
                ' Matching uses exact string equality. For example, a saved "Ofício" checks only
                ' the row whose text is exactly "Ofício", and the DEFAULT_TIPO_PAPEL row is always
                ' checked.
                If checkedItems.Contains(tipoPapel) Or tipoPapel = DEFAULT_TIPO_PAPEL Then
                    row.Cells(0).Value = True
                    Console.WriteLine($"Restored checked state for: {tipoPapel}")
                End If
            Next

            ' Update ComboBox based on selections
            UpdateComboBox()
        Catch ex As Exception
            Console.WriteLine($"Error loading state: {ex.Message}")
            LogError(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Collects the text of every checked row, in grid order, and hands the whole list to
    ''' tipoPapelConfig. The stored state therefore reflects the grid after each click, not a single
    ''' change.
    ''' </summary>
    Private Sub SaveCheckedState()
        Try
            ' Build list of checked items
            Dim checkedItems As New List(Of String)()

            For Each row As DataGridViewRow In dgvTipoPapel.Rows
                ' Cells hold Boolean values here, because rows are added with True or False and
                ' edits commit Booleans; CBool reads them directly.
                Dim isChecked As Boolean = CBool(row.Cells(0).Value)

                If isChecked Then
                    checkedItems.Add(row.Cells(1).Value.ToString())
                    Console.WriteLine($"Saving checked item: {row.Cells(1).Value}")
                End If
            Next

            ' Save to file
            tipoPapelConfig.SaveCheckedItems(checkedItems)
            Console.WriteLine($"Saved {checkedItems.Count} checked items")
        Catch ex As Exception
            Console.WriteLine($"Error saving state: {ex.Message}")
            LogError(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the grid from tipoPapelManager's list. Rows are added in that list's order, and the
    ''' checkbox starts True only for the default paper type.
    ''' </summary>
    Private Sub PopulateTipoPapelData()
        Try
            ' Clear the DataGridView
            dgvTipoPapel.Rows.Clear()

            Console.WriteLine("Populating DataGridView")

            ' Add rows from the manager
            For Each item As String In tipoPapelManager.GetTipoPapelList()
                Dim isDefault As Boolean = (item = DEFAULT_TIPO_PAPEL)
                ' The two values fill the columns by position: the Boolean goes to the checkbox
                ' column and the name to the text column.
                dgvTipoPapel.Rows.Add(isDefault, item)
            Next

            Console.WriteLine($"Added {dgvTipoPapel.Rows.Count} rows to DataGridView")
        Catch ex As Exception
            Console.WriteLine($"Error populating data: {ex.Message}")
            LogError(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Committing at once writes the clicked checkbox's new value into the cell before
    ''' CellContentClick reads it, and the flag tells that handler the value is already updated.
    ''' </summary>
    Private Sub dgvTipoPapel_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs)
        If TypeOf dgvTipoPapel.CurrentCell Is DataGridViewCheckBoxCell Then
            dgvTipoPapel.CommitEdit(DataGridViewDataErrorContexts.Commit)
            checkBoxCommitted = True
        End If
    End Sub

    ''' <summary>
    ''' Handles clicks on the checkbox column only; RowIndex -1 is the header and is skipped. For
    ''' example, if a row is False and the click's edit is committed, the value becomes True, the
    ''' manual toggle is skipped, and the row is saved as checked.
    ''' </summary>
    Private Sub dgvTipoPapel_CellContentClick(sender As Object, e As DataGridViewCellEventArgs)
        Try
            ' Check if it's the checkbox column and a valid row
            If e.ColumnIndex = 0 AndAlso e.RowIndex >= 0 Then
                Console.WriteLine("Checkbox clicked")

                ' Make sure we get the current row value
                Dim dgv As DataGridView = CType(sender, DataGridView)
                Dim row As DataGridViewRow = dgv.Rows(e.RowIndex)

                ' Skip default Tipo de Papel (always keep it checked)
                If row.Cells(1).Value.ToString() = DEFAULT_TIPO_PAPEL Then
                    ' The default paper type cannot be unchecked; any click on it sets it back to
                    ' True and returns before the combo box is refreshed or the state is saved.
                    row.Cells(0).Value = True
                    Return
                End If

                ' Toggle the checkbox value, unless the click's edit was already committed
                If Not checkBoxCommitted Then row.Cells(0).Value = Not CBool(row.Cells(0).Value)
                ' The flag is cleared after each handled click, so the next click without a
                ' committed edit falls back to the manual toggle.
                checkBoxCommitted = False
                Console.WriteLine($"Checkbox value changed to: {row.Cells(0).Value}")

                ' Update ComboBox immediately
                UpdateComboBox()

                ' Save state
                SaveCheckedState()

                ' Force UI refresh
                dgv.InvalidateRow(e.RowIndex)
            End If
        Catch ex As Exception
            Console.WriteLine($"Error in cell click: {ex.Message}")
            LogError(ex.ToString())
        End Try
    End Sub

#End Region

End Class
