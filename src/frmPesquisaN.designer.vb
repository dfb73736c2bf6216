Partial Class frmPesquisaN
    Inherits System.Windows.Forms.Form

    'NOTA:  o procedimento a seguir é exigido pelo Windows Form Designer
    'Pode ser modificado usando o Windows Form Designer.  
    'Não o modifique usando o editor de códigos.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPesquisaN))
        Label1 = New Label()
        rdoDontPrint = New RadioButton()
        rdoPrint = New RadioButton()
        rdoDigitalizacao = New RadioButton()
        Label2 = New Label()
        txtnstrHeaderText = New TextBox()
        txtResultDetails = New TextBox()
        btnPasteFromClipboard = New Button()
        btnPasteFromClipboard1 = New Button()
        lstResults = New ListBox()
        Button4 = New Button()
        btnExecute = New Button()
        TabControl1 = New TabControl()
        TabPage1 = New TabPage()
        GroupBox4 = New GroupBox()
        btnExecutefull = New Button()
        GroupBox3 = New GroupBox()
        txtF7 = New TextBox()
        Label26 = New Label()
        txtResultDetails1 = New TextBox()
        Label25 = New Label()
        Label24 = New Label()
        Label23 = New Label()
        Label22 = New Label()
        Label21 = New Label()
        Label20 = New Label()
        chktxtObservacoes = New CheckBox()
        chktxtApresentante = New CheckBox()
        chktxtAreaProcessual = New CheckBox()
        chktxtUnidadeOrganica = New CheckBox()
        chktxtMagistrado = New CheckBox()
        txtObservacoes = New TextBox()
        txtApresentante = New TextBox()
        txtAreaProcessual = New TextBox()
        txtUnidadeOrganica = New TextBox()
        txtMagistrado = New TextBox()
        btnsync = New Button()
        GroupBox2 = New GroupBox()
        btnLocalFolder = New Button()
        rdoEmail = New RadioButton()
        cboDigiType = New ComboBox()
        rdoEmail1 = New RadioButton()
        cboTipoPapel = New ComboBox()
        GroupBox1 = New GroupBox()
        Label6 = New Label()
        btnCopyResultDetailsf4 = New Button()
        Label17 = New Label()
        Label13 = New Label()
        Label16 = New Label()
        Button3 = New Button()
        btnCopyResultDetails = New Button()
        FolderTreeView = New TreeView()
        Button1 = New Button()
        lstResultsRef = New ListBox()
        btnCopyResultDetails1 = New Button()
        txtResultDetailsRef = New TextBox()
        Button2 = New Button()
        TabPage2 = New TabPage()
        Tab2 = New TabControl()
        TabPage3 = New TabPage()
        Label19 = New Label()
        txtstrGroupEmail = New TextBox()
        btnSave = New Button()
        chkDisplayReferencia = New CheckBox()
        chkDisplayNuipcText = New CheckBox()
        chkDisplayDataRegisto = New CheckBox()
        chkDisplayUserName = New CheckBox()
        chkDisplayUnidadeseccao = New CheckBox()
        chkDisplayUnidadeNucleo = New CheckBox()
        chkDisplayUnidadeComarca = New CheckBox()
        chkSkipMergePDF = New CheckBox()
        chkEnableHeader = New CheckBox()
        txtStrHeaderUnidadeComarca = New TextBox()
        lblStrHeaderUnidadeComarca = New Label()
        lblStrHeaderUnidadeNucleo = New Label()
        lblStrHeaderUnidadeseccao = New Label()
        txtStrHeaderUnidadeseccao = New TextBox()
        txtStrHeaderUnidadeNucleo = New TextBox()
        TabPage4 = New TabPage()
        txtStrHeaderOutput = New TextBox()
        Label10 = New Label()
        txtStrHeaderExport = New TextBox()
        txtStrHeaderQpdf = New TextBox()
        Label5 = New Label()
        Label8 = New Label()
        Label7 = New Label()
        txtStrHeaderLog = New TextBox()
        TabPage8 = New TabPage()
        Label18 = New Label()
        btnSaveRef = New Button()
        rtbRef = New RichTextBox()
        TabPage7 = New TabPage()
        Label9 = New Label()
        Label3 = New Label()
        btnDigiDelete = New Button()
        dgvTipoPapel = New DataGridView()
        Selected = New DataGridViewCheckBoxColumn()
        TipoPapel = New DataGridViewTextBoxColumn()
        lstDigiConfig = New ListBox()
        btnDigiAdd = New Button()
        txtDigiInput = New TextBox()
        creditos = New Label()
        Label4 = New Label()
        TabPage6 = New TabPage()
        WebView2_1 = New Microsoft.Web.WebView2.WinForms.WebView2()
        TabControl1.SuspendLayout()
        TabPage1.SuspendLayout()
        GroupBox4.SuspendLayout()
        GroupBox3.SuspendLayout()
        GroupBox2.SuspendLayout()
        GroupBox1.SuspendLayout()
        TabPage2.SuspendLayout()
        Tab2.SuspendLayout()
        TabPage3.SuspendLayout()
        TabPage4.SuspendLayout()
        TabPage8.SuspendLayout()
        TabPage7.SuspendLayout()
        CType(dgvTipoPapel, ComponentModel.ISupportInitialize).BeginInit()
        TabPage6.SuspendLayout()
        CType(WebView2_1, ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        ' 
        ' Label1
        ' 
        Label1.AutoSize = True
        Label1.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        Label1.ForeColor = SystemColors.MenuHighlight
        Label1.Location = New Point(14, 10)
        Label1.Margin = New Padding(4, 0, 4, 0)
        Label1.Name = "Label1"
        Label1.Size = New Size(157, 17)
        Label1.TabIndex = 0
        Label1.Text = "Escolha uma das opções"
        ' 
        ' rdoDontPrint
        ' 
        rdoDontPrint.BackColor = Color.Transparent
        rdoDontPrint.Checked = True
        rdoDontPrint.Cursor = Cursors.Hand
        rdoDontPrint.FlatAppearance.CheckedBackColor = Color.FromArgb(CByte(192), CByte(255), CByte(192))
        rdoDontPrint.FlatAppearance.MouseOverBackColor = Color.Yellow
        rdoDontPrint.FlatStyle = FlatStyle.Popup
        rdoDontPrint.Font = New Font("Segoe UI", 9F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        rdoDontPrint.ForeColor = Color.MediumBlue
        rdoDontPrint.Location = New Point(9, 23)
        rdoDontPrint.Margin = New Padding(4, 3, 4, 3)
        rdoDontPrint.Name = "rdoDontPrint"
        rdoDontPrint.Size = New Size(309, 25)
        rdoDontPrint.TabIndex = 1
        rdoDontPrint.TabStop = True
        rdoDontPrint.Text = "Registar"
        rdoDontPrint.UseVisualStyleBackColor = False
        ' 
        ' rdoPrint
        ' 
        rdoPrint.BackColor = Color.Transparent
        rdoPrint.Cursor = Cursors.Hand
        rdoPrint.FlatAppearance.CheckedBackColor = Color.FromArgb(CByte(192), CByte(255), CByte(192))
        rdoPrint.FlatAppearance.MouseOverBackColor = Color.Yellow
        rdoPrint.FlatStyle = FlatStyle.Popup
        rdoPrint.Font = New Font("Segoe UI", 9F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        rdoPrint.ForeColor = Color.MediumBlue
        rdoPrint.Location = New Point(9, 85)
        rdoPrint.Margin = New Padding(4, 3, 4, 3)
        rdoPrint.Name = "rdoPrint"
        rdoPrint.Size = New Size(309, 25)
        rdoPrint.TabIndex = 2
        rdoPrint.Text = "Registar / Imprimir"
        rdoPrint.UseVisualStyleBackColor = False
        ' 
        ' rdoDigitalizacao
        ' 
        rdoDigitalizacao.Font = New Font("Segoe UI", 9F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        rdoDigitalizacao.ForeColor = Color.MediumBlue
        rdoDigitalizacao.Location = New Point(9, 142)
        rdoDigitalizacao.Name = "rdoDigitalizacao"
        rdoDigitalizacao.Size = New Size(192, 25)
        rdoDigitalizacao.TabIndex = 39
        rdoDigitalizacao.Text = "Registar/Digitalização"
        rdoDigitalizacao.UseVisualStyleBackColor = True
        ' 
        ' Label2
        ' 
        Label2.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        Label2.ForeColor = Color.MidnightBlue
        Label2.Location = New Point(9, 19)
        Label2.Margin = New Padding(4, 0, 4, 0)
        Label2.Name = "Label2"
        Label2.Size = New Size(302, 23)
        Label2.TabIndex = 3
        Label2.Text = "Exportar NUIPC "
        Label2.TextAlign = ContentAlignment.TopCenter
        ' 
        ' txtnstrHeaderText
        ' 
        txtnstrHeaderText.BackColor = Color.AliceBlue
        txtnstrHeaderText.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        txtnstrHeaderText.Location = New Point(160, 79)
        txtnstrHeaderText.Margin = New Padding(4, 3, 4, 3)
        txtnstrHeaderText.Name = "txtnstrHeaderText"
        txtnstrHeaderText.Size = New Size(158, 25)
        txtnstrHeaderText.TabIndex = 5
        ' 
        ' txtResultDetails
        ' 
        txtResultDetails.BackColor = Color.AliceBlue
        txtResultDetails.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        txtResultDetails.Location = New Point(9, 122)
        txtResultDetails.Margin = New Padding(4, 3, 4, 3)
        txtResultDetails.Name = "txtResultDetails"
        txtResultDetails.Size = New Size(302, 25)
        txtResultDetails.TabIndex = 6
        ' 
        ' btnPasteFromClipboard
        ' 
        btnPasteFromClipboard.BackColor = SystemColors.ControlLight
        btnPasteFromClipboard.Cursor = Cursors.Hand
        btnPasteFromClipboard.FlatAppearance.MouseOverBackColor = Color.Yellow
        btnPasteFromClipboard.FlatStyle = FlatStyle.Popup
        btnPasteFromClipboard.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        btnPasteFromClipboard.ForeColor = Color.Indigo
        btnPasteFromClipboard.Location = New Point(13, 22)
        btnPasteFromClipboard.Margin = New Padding(4, 3, 4, 3)
        btnPasteFromClipboard.Name = "btnPasteFromClipboard"
        btnPasteFromClipboard.Size = New Size(99, 29)
        btnPasteFromClipboard.TabIndex = 7
        btnPasteFromClipboard.Text = "Colar"
        btnPasteFromClipboard.UseVisualStyleBackColor = False
        ' 
        ' btnPasteFromClipboard1
        ' 
        btnPasteFromClipboard1.BackColor = SystemColors.ControlLight
        btnPasteFromClipboard1.Cursor = Cursors.Hand
        btnPasteFromClipboard1.FlatAppearance.MouseOverBackColor = Color.Yellow
        btnPasteFromClipboard1.FlatStyle = FlatStyle.Popup
        btnPasteFromClipboard1.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        btnPasteFromClipboard1.ForeColor = Color.Indigo
        btnPasteFromClipboard1.Location = New Point(8, 80)
        btnPasteFromClipboard1.Margin = New Padding(4, 3, 4, 3)
        btnPasteFromClipboard1.Name = "btnPasteFromClipboard1"
        btnPasteFromClipboard1.Size = New Size(99, 29)
        btnPasteFromClipboard1.TabIndex = 9
        btnPasteFromClipboard1.Text = "Colar"
        btnPasteFromClipboard1.UseVisualStyleBackColor = False
        ' 
        ' lstResults
        ' 
        lstResults.BackColor = SystemColors.ButtonFace
        lstResults.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        lstResults.FormattingEnabled = True
        lstResults.ItemHeight = 17
        lstResults.Location = New Point(9, 154)
        lstResults.Margin = New Padding(4, 3, 4, 3)
        lstResults.Name = "lstResults"
        lstResults.Size = New Size(302, 72)
        lstResults.TabIndex = 10
        ' 
        ' Button4
        ' 
        Button4.BackColor = Color.Black
        Button4.Cursor = Cursors.Hand
        Button4.FlatAppearance.MouseOverBackColor = Color.Yellow
        Button4.FlatStyle = FlatStyle.Popup
        Button4.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        Button4.ForeColor = Color.OrangeRed
        Button4.Location = New Point(5, 74)
        Button4.Margin = New Padding(4, 3, 4, 3)
        Button4.Name = "Button4"
        Button4.Size = New Size(318, 34)
        Button4.TabIndex = 11
        Button4.Text = "Sair"
        Button4.UseVisualStyleBackColor = False
        ' 
        ' btnExecute
        ' 
        btnExecute.BackColor = Color.Black
        btnExecute.Cursor = Cursors.Hand
        btnExecute.FlatAppearance.MouseOverBackColor = Color.Yellow
        btnExecute.FlatStyle = FlatStyle.Popup
        btnExecute.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        btnExecute.ForeColor = Color.MediumTurquoise
        btnExecute.Location = New Point(5, 25)
        btnExecute.Margin = New Padding(4, 3, 4, 3)
        btnExecute.Name = "btnExecute"
        btnExecute.Size = New Size(148, 33)
        btnExecute.TabIndex = 12
        btnExecute.Text = "Avulsos / Turno"
        btnExecute.UseVisualStyleBackColor = False
        ' 
        ' TabControl1
        ' 
        TabControl1.Controls.Add(TabPage1)
        TabControl1.Controls.Add(TabPage2)
        TabControl1.Controls.Add(TabPage6)
        TabControl1.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        TabControl1.Location = New Point(6, 10)
        TabControl1.Margin = New Padding(4, 3, 4, 3)
        TabControl1.Name = "TabControl1"
        TabControl1.SelectedIndex = 0
        TabControl1.Size = New Size(719, 770)
        TabControl1.TabIndex = 13
        ' 
        ' TabPage1
        ' 
        TabPage1.BackColor = Color.SeaShell
        TabPage1.Controls.Add(GroupBox4)
        TabPage1.Controls.Add(GroupBox3)
        TabPage1.Controls.Add(GroupBox2)
        TabPage1.Controls.Add(GroupBox1)
        TabPage1.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        TabPage1.ForeColor = Color.Indigo
        TabPage1.Location = New Point(4, 26)
        TabPage1.Margin = New Padding(4, 3, 4, 3)
        TabPage1.Name = "TabPage1"
        TabPage1.Padding = New Padding(4, 3, 4, 3)
        TabPage1.Size = New Size(711, 740)
        TabPage1.TabIndex = 0
        TabPage1.Text = "Exportar Email"
        ' 
        ' GroupBox4
        ' 
        GroupBox4.AutoSizeMode = AutoSizeMode.GrowAndShrink
        GroupBox4.BackColor = Color.PapayaWhip
        GroupBox4.Controls.Add(btnExecutefull)
        GroupBox4.Controls.Add(btnExecute)
        GroupBox4.Controls.Add(Button4)
        GroupBox4.FlatStyle = FlatStyle.Popup
        GroupBox4.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        GroupBox4.ForeColor = Color.Purple
        GroupBox4.Location = New Point(364, 563)
        GroupBox4.Name = "GroupBox4"
        GroupBox4.Size = New Size(330, 119)
        GroupBox4.TabIndex = 42
        GroupBox4.TabStop = False
        GroupBox4.Text = "4-Exportar Email/Anexos para PDF"
        ' 
        ' btnExecutefull
        ' 
        btnExecutefull.BackColor = Color.Black
        btnExecutefull.Cursor = Cursors.Hand
        btnExecutefull.FlatAppearance.MouseOverBackColor = Color.Yellow
        btnExecutefull.FlatStyle = FlatStyle.Popup
        btnExecutefull.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        btnExecutefull.ForeColor = Color.MediumSpringGreen
        btnExecutefull.Location = New Point(175, 24)
        btnExecutefull.Margin = New Padding(4, 3, 4, 3)
        btnExecutefull.Name = "btnExecutefull"
        btnExecutefull.Size = New Size(148, 34)
        btnExecutefull.TabIndex = 39
        btnExecutefull.Text = "Exportar e Anexar"
        btnExecutefull.UseVisualStyleBackColor = False
        ' 
        ' GroupBox3
        ' 
        GroupBox3.AutoSizeMode = AutoSizeMode.GrowAndShrink
        GroupBox3.BackColor = Color.PapayaWhip
        GroupBox3.Controls.Add(txtF7)
        GroupBox3.Controls.Add(Label26)
        GroupBox3.Controls.Add(txtResultDetails1)
        GroupBox3.Controls.Add(Label25)
        GroupBox3.Controls.Add(Label24)
        GroupBox3.Controls.Add(Label23)
        GroupBox3.Controls.Add(Label22)
        GroupBox3.Controls.Add(Label21)
        GroupBox3.Controls.Add(Label20)
        GroupBox3.Controls.Add(chktxtObservacoes)
        GroupBox3.Controls.Add(chktxtApresentante)
        GroupBox3.Controls.Add(chktxtAreaProcessual)
        GroupBox3.Controls.Add(chktxtUnidadeOrganica)
        GroupBox3.Controls.Add(chktxtMagistrado)
        GroupBox3.Controls.Add(txtObservacoes)
        GroupBox3.Controls.Add(txtApresentante)
        GroupBox3.Controls.Add(txtAreaProcessual)
        GroupBox3.Controls.Add(txtUnidadeOrganica)
        GroupBox3.Controls.Add(txtMagistrado)
        GroupBox3.Controls.Add(btnsync)
        GroupBox3.Controls.Add(txtnstrHeaderText)
        GroupBox3.Controls.Add(btnPasteFromClipboard)
        GroupBox3.FlatStyle = FlatStyle.Popup
        GroupBox3.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        GroupBox3.ForeColor = Color.Crimson
        GroupBox3.Location = New Point(364, 245)
        GroupBox3.Name = "GroupBox3"
        GroupBox3.Size = New Size(330, 312)
        GroupBox3.TabIndex = 41
        GroupBox3.TabStop = False
        GroupBox3.Text = "3-Importar Dados Secção Central"
        ' 
        ' txtF7
        ' 
        txtF7.BackColor = Color.PapayaWhip
        txtF7.BorderStyle = BorderStyle.None
        txtF7.Font = New Font("Segoe UI", 6.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        txtF7.ForeColor = Color.Crimson
        txtF7.Location = New Point(13, 255)
        txtF7.Margin = New Padding(4, 3, 4, 3)
        txtF7.Multiline = True
        txtF7.Name = "txtF7"
        txtF7.ReadOnly = True
        txtF7.ScrollBars = ScrollBars.Vertical
        txtF7.Size = New Size(305, 51)
        txtF7.TabIndex = 41
        txtF7.TabStop = False
        ' 
        ' Label26
        ' 
        Label26.AutoSize = True
        Label26.Font = New Font("Segoe UI", 8.25F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        Label26.ForeColor = Color.DarkMagenta
        Label26.Location = New Point(6, 59)
        Label26.Name = "Label26"
        Label26.Size = New Size(41, 13)
        Label26.TabIndex = 40
        Label26.Text = "NUIPC"
        ' 
        ' txtResultDetails1
        ' 
        txtResultDetails1.BackColor = Color.AliceBlue
        txtResultDetails1.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        txtResultDetails1.Location = New Point(7, 79)
        txtResultDetails1.Margin = New Padding(4, 3, 4, 3)
        txtResultDetails1.Name = "txtResultDetails1"
        txtResultDetails1.Size = New Size(145, 25)
        txtResultDetails1.TabIndex = 39
        ' 
        ' Label25
        ' 
        Label25.BackColor = Color.PapayaWhip
        Label25.Font = New Font("Segoe UI", 8.25F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        Label25.ForeColor = Color.DarkCyan
        Label25.Location = New Point(14, 227)
        Label25.Name = "Label25"
        Label25.Size = New Size(98, 20)
        Label25.TabIndex = 38
        Label25.Text = "Observações"
        ' 
        ' Label24
        ' 
        Label24.AutoSize = True
        Label24.Font = New Font("Segoe UI", 8.25F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        Label24.ForeColor = Color.DarkMagenta
        Label24.Location = New Point(157, 59)
        Label24.Name = "Label24"
        Label24.Size = New Size(63, 13)
        Label24.TabIndex = 37
        Label24.Text = "Nº Registo"
        ' 
        ' Label23
        ' 
        Label23.BackColor = Color.PapayaWhip
        Label23.Font = New Font("Segoe UI", 8.25F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        Label23.ForeColor = Color.DarkCyan
        Label23.Location = New Point(14, 198)
        Label23.Name = "Label23"
        Label23.Size = New Size(98, 20)
        Label23.TabIndex = 36
        Label23.Text = "Apresentante"
        ' 
        ' Label22
        ' 
        Label22.BackColor = Color.PapayaWhip
        Label22.Font = New Font("Segoe UI", 8.25F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        Label22.ForeColor = Color.DarkCyan
        Label22.Location = New Point(14, 169)
        Label22.Name = "Label22"
        Label22.Size = New Size(98, 20)
        Label22.TabIndex = 35
        Label22.Text = "Area Processual"
        ' 
        ' Label21
        ' 
        Label21.BackColor = Color.PapayaWhip
        Label21.Font = New Font("Segoe UI", 8.25F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        Label21.ForeColor = Color.DarkCyan
        Label21.Location = New Point(14, 140)
        Label21.Name = "Label21"
        Label21.Size = New Size(98, 20)
        Label21.TabIndex = 34
        Label21.Text = "Secção"
        ' 
        ' Label20
        ' 
        Label20.BackColor = Color.PapayaWhip
        Label20.Font = New Font("Segoe UI", 8.25F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        Label20.ForeColor = Color.DarkCyan
        Label20.Location = New Point(14, 112)
        Label20.Name = "Label20"
        Label20.Size = New Size(98, 19)
        Label20.TabIndex = 33
        Label20.Text = "Magistrado"
        ' 
        ' chktxtObservacoes
        ' 
        chktxtObservacoes.CheckAlign = ContentAlignment.MiddleCenter
        chktxtObservacoes.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        chktxtObservacoes.Location = New Point(125, 226)
        chktxtObservacoes.Name = "chktxtObservacoes"
        chktxtObservacoes.Size = New Size(30, 23)
        chktxtObservacoes.TabIndex = 32
        chktxtObservacoes.UseVisualStyleBackColor = True
        ' 
        ' chktxtApresentante
        ' 
        chktxtApresentante.CheckAlign = ContentAlignment.MiddleCenter
        chktxtApresentante.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        chktxtApresentante.Location = New Point(125, 197)
        chktxtApresentante.Name = "chktxtApresentante"
        chktxtApresentante.Size = New Size(30, 23)
        chktxtApresentante.TabIndex = 31
        chktxtApresentante.UseVisualStyleBackColor = True
        ' 
        ' chktxtAreaProcessual
        ' 
        chktxtAreaProcessual.CheckAlign = ContentAlignment.MiddleCenter
        chktxtAreaProcessual.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        chktxtAreaProcessual.Location = New Point(125, 168)
        chktxtAreaProcessual.Name = "chktxtAreaProcessual"
        chktxtAreaProcessual.Size = New Size(30, 23)
        chktxtAreaProcessual.TabIndex = 30
        chktxtAreaProcessual.UseVisualStyleBackColor = True
        ' 
        ' chktxtUnidadeOrganica
        ' 
        chktxtUnidadeOrganica.CheckAlign = ContentAlignment.MiddleCenter
        chktxtUnidadeOrganica.Checked = True
        chktxtUnidadeOrganica.CheckState = CheckState.Checked
        chktxtUnidadeOrganica.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        chktxtUnidadeOrganica.Location = New Point(125, 139)
        chktxtUnidadeOrganica.Name = "chktxtUnidadeOrganica"
        chktxtUnidadeOrganica.Size = New Size(30, 23)
        chktxtUnidadeOrganica.TabIndex = 29
        chktxtUnidadeOrganica.UseVisualStyleBackColor = True
        ' 
        ' chktxtMagistrado
        ' 
        chktxtMagistrado.CheckAlign = ContentAlignment.MiddleCenter
        chktxtMagistrado.Checked = True
        chktxtMagistrado.CheckState = CheckState.Checked
        chktxtMagistrado.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        chktxtMagistrado.Location = New Point(125, 110)
        chktxtMagistrado.Name = "chktxtMagistrado"
        chktxtMagistrado.Size = New Size(30, 23)
        chktxtMagistrado.TabIndex = 28
        chktxtMagistrado.UseVisualStyleBackColor = True
        ' 
        ' txtObservacoes
        ' 
        txtObservacoes.BackColor = Color.AliceBlue
        txtObservacoes.Enabled = False
        txtObservacoes.Font = New Font("Segoe UI", 8.25F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        txtObservacoes.Location = New Point(160, 224)
        txtObservacoes.Margin = New Padding(4, 3, 4, 3)
        txtObservacoes.Name = "txtObservacoes"
        txtObservacoes.ReadOnly = True
        txtObservacoes.Size = New Size(158, 22)
        txtObservacoes.TabIndex = 27
        txtObservacoes.TabStop = False
        ' 
        ' txtApresentante
        ' 
        txtApresentante.BackColor = Color.AliceBlue
        txtApresentante.Enabled = False
        txtApresentante.Font = New Font("Segoe UI", 8.25F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        txtApresentante.Location = New Point(160, 195)
        txtApresentante.Margin = New Padding(4, 3, 4, 3)
        txtApresentante.Name = "txtApresentante"
        txtApresentante.ReadOnly = True
        txtApresentante.Size = New Size(158, 22)
        txtApresentante.TabIndex = 26
        txtApresentante.TabStop = False
        ' 
        ' txtAreaProcessual
        ' 
        txtAreaProcessual.BackColor = Color.AliceBlue
        txtAreaProcessual.Enabled = False
        txtAreaProcessual.Font = New Font("Segoe UI", 8.25F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        txtAreaProcessual.Location = New Point(160, 166)
        txtAreaProcessual.Margin = New Padding(4, 3, 4, 3)
        txtAreaProcessual.Name = "txtAreaProcessual"
        txtAreaProcessual.ReadOnly = True
        txtAreaProcessual.Size = New Size(158, 22)
        txtAreaProcessual.TabIndex = 25
        txtAreaProcessual.TabStop = False
        ' 
        ' txtUnidadeOrganica
        ' 
        txtUnidadeOrganica.BackColor = Color.AliceBlue
        txtUnidadeOrganica.Enabled = False
        txtUnidadeOrganica.Font = New Font("Segoe UI", 8.25F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        txtUnidadeOrganica.Location = New Point(160, 137)
        txtUnidadeOrganica.Margin = New Padding(4, 3, 4, 3)
        txtUnidadeOrganica.Name = "txtUnidadeOrganica"
        txtUnidadeOrganica.ReadOnly = True
        txtUnidadeOrganica.Size = New Size(158, 22)
        txtUnidadeOrganica.TabIndex = 24
        txtUnidadeOrganica.TabStop = False
        ' 
        ' txtMagistrado
        ' 
        txtMagistrado.BackColor = Color.AliceBlue
        txtMagistrado.Enabled = False
        txtMagistrado.Font = New Font("Segoe UI", 8.25F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        txtMagistrado.Location = New Point(160, 108)
        txtMagistrado.Margin = New Padding(4, 3, 4, 3)
        txtMagistrado.Name = "txtMagistrado"
        txtMagistrado.ReadOnly = True
        txtMagistrado.Size = New Size(158, 22)
        txtMagistrado.TabIndex = 23
        txtMagistrado.TabStop = False
        ' 
        ' btnsync
        ' 
        btnsync.BackColor = Color.Black
        btnsync.Cursor = Cursors.Hand
        btnsync.FlatAppearance.MouseOverBackColor = Color.Yellow
        btnsync.FlatStyle = FlatStyle.Popup
        btnsync.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        btnsync.ForeColor = Color.LightSeaGreen
        btnsync.Location = New Point(121, 22)
        btnsync.Margin = New Padding(4, 3, 4, 3)
        btnsync.Name = "btnsync"
        btnsync.Size = New Size(194, 29)
        btnsync.TabIndex = 22
        btnsync.Text = "Sincronizar"
        btnsync.UseVisualStyleBackColor = False
        ' 
        ' GroupBox2
        ' 
        GroupBox2.AutoSizeMode = AutoSizeMode.GrowAndShrink
        GroupBox2.BackColor = Color.PapayaWhip
        GroupBox2.Controls.Add(btnLocalFolder)
        GroupBox2.Controls.Add(rdoDigitalizacao)
        GroupBox2.Controls.Add(rdoEmail)
        GroupBox2.Controls.Add(rdoDontPrint)
        GroupBox2.Controls.Add(cboDigiType)
        GroupBox2.Controls.Add(rdoEmail1)
        GroupBox2.Controls.Add(rdoPrint)
        GroupBox2.Controls.Add(cboTipoPapel)
        GroupBox2.FlatStyle = FlatStyle.Popup
        GroupBox2.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        GroupBox2.ForeColor = Color.MediumVioletRed
        GroupBox2.Location = New Point(364, 9)
        GroupBox2.Name = "GroupBox2"
        GroupBox2.Size = New Size(330, 230)
        GroupBox2.TabIndex = 40
        GroupBox2.TabStop = False
        GroupBox2.Text = "2-Selecionar o Tipo de Registo"
        ' 
        ' btnLocalFolder
        ' 
        btnLocalFolder.Anchor = AnchorStyles.Top
        btnLocalFolder.BackColor = SystemColors.ActiveCaptionText
        btnLocalFolder.BackgroundImageLayout = ImageLayout.None
        btnLocalFolder.Cursor = Cursors.Hand
        btnLocalFolder.FlatAppearance.MouseOverBackColor = Color.Yellow
        btnLocalFolder.FlatStyle = FlatStyle.Popup
        btnLocalFolder.Font = New Font("Segoe UI", 9F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        btnLocalFolder.ForeColor = Color.LightSeaGreen
        btnLocalFolder.Location = New Point(208, 143)
        btnLocalFolder.Margin = New Padding(4, 3, 4, 3)
        btnLocalFolder.Name = "btnLocalFolder"
        btnLocalFolder.Size = New Size(110, 25)
        btnLocalFolder.TabIndex = 40
        btnLocalFolder.Text = "Abrir Pasta Local"
        btnLocalFolder.TextAlign = ContentAlignment.TopCenter
        btnLocalFolder.TextImageRelation = TextImageRelation.TextAboveImage
        btnLocalFolder.UseVisualStyleBackColor = False
        ' 
        ' rdoEmail
        ' 
        rdoEmail.BackColor = Color.Transparent
        rdoEmail.Cursor = Cursors.Hand
        rdoEmail.FlatAppearance.CheckedBackColor = Color.FromArgb(CByte(192), CByte(255), CByte(192))
        rdoEmail.FlatAppearance.MouseOverBackColor = Color.Yellow
        rdoEmail.FlatStyle = FlatStyle.Popup
        rdoEmail.Font = New Font("Segoe UI", 9F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        rdoEmail.ForeColor = Color.MediumBlue
        rdoEmail.Location = New Point(9, 112)
        rdoEmail.Margin = New Padding(4, 3, 4, 3)
        rdoEmail.Name = "rdoEmail"
        rdoEmail.Size = New Size(309, 25)
        rdoEmail.TabIndex = 33
        rdoEmail.Text = "Registar / Imprimir / Partilhar"
        rdoEmail.UseVisualStyleBackColor = False
        ' 
        ' cboDigiType
        ' 
        cboDigiType.BackColor = Color.PeachPuff
        cboDigiType.FlatStyle = FlatStyle.Flat
        cboDigiType.ForeColor = Color.Indigo
        cboDigiType.FormattingEnabled = True
        cboDigiType.Location = New Point(9, 199)
        cboDigiType.Name = "cboDigiType"
        cboDigiType.Size = New Size(309, 25)
        cboDigiType.TabIndex = 40
        ' 
        ' rdoEmail1
        ' 
        rdoEmail1.BackColor = Color.Transparent
        rdoEmail1.Cursor = Cursors.Hand
        rdoEmail1.FlatAppearance.CheckedBackColor = Color.FromArgb(CByte(192), CByte(255), CByte(192))
        rdoEmail1.FlatAppearance.MouseOverBackColor = Color.Yellow
        rdoEmail1.FlatStyle = FlatStyle.Popup
        rdoEmail1.Font = New Font("Segoe UI", 9F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        rdoEmail1.ForeColor = Color.MediumBlue
        rdoEmail1.Location = New Point(9, 54)
        rdoEmail1.Margin = New Padding(4, 3, 4, 3)
        rdoEmail1.Name = "rdoEmail1"
        rdoEmail1.Size = New Size(309, 25)
        rdoEmail1.TabIndex = 38
        rdoEmail1.Text = "Registar / Partilhar"
        rdoEmail1.UseVisualStyleBackColor = False
        ' 
        ' cboTipoPapel
        ' 
        cboTipoPapel.BackColor = Color.PeachPuff
        cboTipoPapel.FlatStyle = FlatStyle.Popup
        cboTipoPapel.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold)
        cboTipoPapel.Location = New Point(9, 169)
        cboTipoPapel.MaxDropDownItems = 12
        cboTipoPapel.Name = "cboTipoPapel"
        cboTipoPapel.Size = New Size(309, 25)
        cboTipoPapel.TabIndex = 52
        ' 
        ' GroupBox1
        ' 
        GroupBox1.AutoSizeMode = AutoSizeMode.GrowAndShrink
        GroupBox1.BackColor = Color.PapayaWhip
        GroupBox1.Controls.Add(Label6)
        GroupBox1.Controls.Add(btnCopyResultDetailsf4)
        GroupBox1.Controls.Add(Label2)
        GroupBox1.Controls.Add(Label17)
        GroupBox1.Controls.Add(Label13)
        GroupBox1.Controls.Add(Label16)
        GroupBox1.Controls.Add(Button3)
        GroupBox1.Controls.Add(btnCopyResultDetails)
        GroupBox1.Controls.Add(FolderTreeView)
        GroupBox1.Controls.Add(Button1)
        GroupBox1.Controls.Add(btnPasteFromClipboard1)
        GroupBox1.Controls.Add(lstResults)
        GroupBox1.Controls.Add(txtResultDetails)
        GroupBox1.Controls.Add(lstResultsRef)
        GroupBox1.Controls.Add(btnCopyResultDetails1)
        GroupBox1.Controls.Add(txtResultDetailsRef)
        GroupBox1.Controls.Add(Button2)
        GroupBox1.FlatStyle = FlatStyle.Popup
        GroupBox1.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        GroupBox1.ForeColor = Color.Indigo
        GroupBox1.Location = New Point(13, 9)
        GroupBox1.Name = "GroupBox1"
        GroupBox1.Size = New Size(324, 673)
        GroupBox1.TabIndex = 34
        GroupBox1.TabStop = False
        GroupBox1.Text = "1-Exportar para Secção Central"
        ' 
        ' Label6
        ' 
        Label6.Font = New Font("Segoe UI", 8.25F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        Label6.ForeColor = Color.Indigo
        Label6.Location = New Point(5, 642)
        Label6.Name = "Label6"
        Label6.Size = New Size(171, 28)
        Label6.TabIndex = 51
        Label6.Text = "©AlreVo 2024" & vbCrLf & "©Marta Sousa - ZZ10001" & vbCrLf
        Label6.TextAlign = ContentAlignment.TopCenter
        ' 
        ' btnCopyResultDetailsf4
        ' 
        btnCopyResultDetailsf4.BackColor = Color.Black
        btnCopyResultDetailsf4.Cursor = Cursors.Hand
        btnCopyResultDetailsf4.FlatAppearance.MouseOverBackColor = Color.Yellow
        btnCopyResultDetailsf4.FlatStyle = FlatStyle.Popup
        btnCopyResultDetailsf4.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        btnCopyResultDetailsf4.ForeColor = Color.LightSeaGreen
        btnCopyResultDetailsf4.Location = New Point(116, 80)
        btnCopyResultDetailsf4.Margin = New Padding(4, 3, 4, 3)
        btnCopyResultDetailsf4.Name = "btnCopyResultDetailsf4"
        btnCopyResultDetailsf4.Size = New Size(195, 29)
        btnCopyResultDetailsf4.TabIndex = 32
        btnCopyResultDetailsf4.Text = "Sincronizar F4"
        btnCopyResultDetailsf4.UseVisualStyleBackColor = False
        ' 
        ' Label17
        ' 
        Label17.Font = New Font("Segoe UI", 8.25F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        Label17.Location = New Point(182, 642)
        Label17.Name = "Label17"
        Label17.Size = New Size(130, 18)
        Label17.TabIndex = 37
        Label17.Text = "Versão"
        Label17.TextAlign = ContentAlignment.TopCenter
        ' 
        ' Label13
        ' 
        Label13.BackColor = Color.MidnightBlue
        Label13.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        Label13.ForeColor = Color.AliceBlue
        Label13.Location = New Point(8, 422)
        Label13.Margin = New Padding(4, 0, 4, 0)
        Label13.Name = "Label13"
        Label13.Size = New Size(303, 23)
        Label13.TabIndex = 33
        Label13.Text = "Pasta HabilusMail"
        Label13.TextAlign = ContentAlignment.TopCenter
        ' 
        ' Label16
        ' 
        Label16.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        Label16.ForeColor = Color.MidnightBlue
        Label16.Location = New Point(9, 247)
        Label16.Margin = New Padding(4, 0, 4, 0)
        Label16.Name = "Label16"
        Label16.Size = New Size(302, 21)
        Label16.TabIndex = 25
        Label16.Text = "Exportar Referência Saida"
        Label16.TextAlign = ContentAlignment.TopCenter
        ' 
        ' Button3
        ' 
        Button3.BackColor = Color.Black
        Button3.Cursor = Cursors.Hand
        Button3.FlatAppearance.MouseOverBackColor = Color.Yellow
        Button3.FlatStyle = FlatStyle.Popup
        Button3.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        Button3.ForeColor = Color.LightSeaGreen
        Button3.Location = New Point(8, 598)
        Button3.Margin = New Padding(4, 3, 4, 3)
        Button3.Name = "Button3"
        Button3.Size = New Size(303, 31)
        Button3.TabIndex = 31
        Button3.Text = "Limpar Pasta HabilusMail"
        Button3.UseVisualStyleBackColor = False
        ' 
        ' btnCopyResultDetails
        ' 
        btnCopyResultDetails.BackColor = Color.Black
        btnCopyResultDetails.Cursor = Cursors.Hand
        btnCopyResultDetails.FlatAppearance.MouseOverBackColor = Color.Yellow
        btnCopyResultDetails.FlatStyle = FlatStyle.Popup
        btnCopyResultDetails.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        btnCopyResultDetails.ForeColor = Color.LightSeaGreen
        btnCopyResultDetails.Location = New Point(116, 45)
        btnCopyResultDetails.Margin = New Padding(4, 3, 4, 3)
        btnCopyResultDetails.Name = "btnCopyResultDetails"
        btnCopyResultDetails.Size = New Size(195, 29)
        btnCopyResultDetails.TabIndex = 23
        btnCopyResultDetails.Text = "Sincronizar F12"
        btnCopyResultDetails.UseVisualStyleBackColor = False
        ' 
        ' FolderTreeView
        ' 
        FolderTreeView.BackColor = Color.PapayaWhip
        FolderTreeView.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        FolderTreeView.Location = New Point(8, 447)
        FolderTreeView.Margin = New Padding(4, 3, 4, 3)
        FolderTreeView.Name = "FolderTreeView"
        FolderTreeView.Size = New Size(303, 146)
        FolderTreeView.TabIndex = 32
        ' 
        ' Button1
        ' 
        Button1.BackColor = SystemColors.ControlLight
        Button1.Cursor = Cursors.Hand
        Button1.FlatAppearance.MouseOverBackColor = Color.Yellow
        Button1.FlatStyle = FlatStyle.Popup
        Button1.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        Button1.ForeColor = Color.Indigo
        Button1.Location = New Point(9, 271)
        Button1.Margin = New Padding(4, 3, 4, 3)
        Button1.Name = "Button1"
        Button1.Size = New Size(99, 31)
        Button1.TabIndex = 30
        Button1.Text = "Copiar"
        Button1.UseVisualStyleBackColor = False
        ' 
        ' lstResultsRef
        ' 
        lstResultsRef.BackColor = SystemColors.ButtonFace
        lstResultsRef.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        lstResultsRef.FormattingEnabled = True
        lstResultsRef.ItemHeight = 17
        lstResultsRef.Location = New Point(9, 339)
        lstResultsRef.Margin = New Padding(4, 3, 4, 3)
        lstResultsRef.Name = "lstResultsRef"
        lstResultsRef.Size = New Size(302, 72)
        lstResultsRef.TabIndex = 28
        ' 
        ' btnCopyResultDetails1
        ' 
        btnCopyResultDetails1.BackColor = SystemColors.ControlLight
        btnCopyResultDetails1.Cursor = Cursors.Hand
        btnCopyResultDetails1.FlatAppearance.MouseOverBackColor = Color.Yellow
        btnCopyResultDetails1.FlatStyle = FlatStyle.Popup
        btnCopyResultDetails1.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        btnCopyResultDetails1.ForeColor = Color.Indigo
        btnCopyResultDetails1.Location = New Point(9, 45)
        btnCopyResultDetails1.Margin = New Padding(4, 3, 4, 3)
        btnCopyResultDetails1.Name = "btnCopyResultDetails1"
        btnCopyResultDetails1.Size = New Size(98, 29)
        btnCopyResultDetails1.TabIndex = 24
        btnCopyResultDetails1.Text = "Copiar"
        btnCopyResultDetails1.UseVisualStyleBackColor = False
        ' 
        ' txtResultDetailsRef
        ' 
        txtResultDetailsRef.BackColor = Color.AliceBlue
        txtResultDetailsRef.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        txtResultDetailsRef.Location = New Point(9, 308)
        txtResultDetailsRef.Margin = New Padding(4, 3, 4, 3)
        txtResultDetailsRef.Name = "txtResultDetailsRef"
        txtResultDetailsRef.Size = New Size(302, 25)
        txtResultDetailsRef.TabIndex = 26
        ' 
        ' Button2
        ' 
        Button2.BackColor = Color.Black
        Button2.Cursor = Cursors.Hand
        Button2.FlatAppearance.MouseOverBackColor = Color.Yellow
        Button2.FlatStyle = FlatStyle.Popup
        Button2.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        Button2.ForeColor = Color.LightSeaGreen
        Button2.Location = New Point(117, 271)
        Button2.Margin = New Padding(4, 3, 4, 3)
        Button2.Name = "Button2"
        Button2.Size = New Size(194, 31)
        Button2.TabIndex = 29
        Button2.Text = "Sincronizar"
        Button2.UseVisualStyleBackColor = False
        ' 
        ' TabPage2
        ' 
        TabPage2.BackColor = Color.SeaShell
        TabPage2.Controls.Add(Tab2)
        TabPage2.Controls.Add(creditos)
        TabPage2.Controls.Add(Label4)
        TabPage2.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        TabPage2.Location = New Point(4, 26)
        TabPage2.Margin = New Padding(4, 3, 4, 3)
        TabPage2.Name = "TabPage2"
        TabPage2.Padding = New Padding(4, 3, 4, 3)
        TabPage2.Size = New Size(711, 740)
        TabPage2.TabIndex = 1
        TabPage2.Text = "Configuração"
        ' 
        ' Tab2
        ' 
        Tab2.Controls.Add(TabPage3)
        Tab2.Controls.Add(TabPage4)
        Tab2.Controls.Add(TabPage8)
        Tab2.Controls.Add(TabPage7)
        Tab2.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        Tab2.Location = New Point(14, 31)
        Tab2.Margin = New Padding(4, 3, 4, 3)
        Tab2.Name = "Tab2"
        Tab2.SelectedIndex = 0
        Tab2.Size = New Size(689, 640)
        Tab2.TabIndex = 28
        ' 
        ' TabPage3
        ' 
        TabPage3.BackColor = Color.PapayaWhip
        TabPage3.Controls.Add(Label19)
        TabPage3.Controls.Add(txtstrGroupEmail)
        TabPage3.Controls.Add(btnSave)
        TabPage3.Controls.Add(chkDisplayReferencia)
        TabPage3.Controls.Add(chkDisplayNuipcText)
        TabPage3.Controls.Add(chkDisplayDataRegisto)
        TabPage3.Controls.Add(chkDisplayUserName)
        TabPage3.Controls.Add(chkDisplayUnidadeseccao)
        TabPage3.Controls.Add(chkDisplayUnidadeNucleo)
        TabPage3.Controls.Add(chkDisplayUnidadeComarca)
        TabPage3.Controls.Add(chkSkipMergePDF)
        TabPage3.Controls.Add(chkEnableHeader)
        TabPage3.Controls.Add(txtStrHeaderUnidadeComarca)
        TabPage3.Controls.Add(lblStrHeaderUnidadeComarca)
        TabPage3.Controls.Add(lblStrHeaderUnidadeNucleo)
        TabPage3.Controls.Add(lblStrHeaderUnidadeseccao)
        TabPage3.Controls.Add(txtStrHeaderUnidadeseccao)
        TabPage3.Controls.Add(txtStrHeaderUnidadeNucleo)
        TabPage3.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        TabPage3.Location = New Point(4, 26)
        TabPage3.Margin = New Padding(4, 3, 4, 3)
        TabPage3.Name = "TabPage3"
        TabPage3.Padding = New Padding(4, 3, 4, 3)
        TabPage3.Size = New Size(681, 610)
        TabPage3.TabIndex = 0
        TabPage3.Text = "Comarca"
        ' 
        ' Label19
        ' 
        Label19.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        Label19.Location = New Point(33, 387)
        Label19.Name = "Label19"
        Label19.Size = New Size(112, 26)
        Label19.TabIndex = 42
        Label19.Text = "Email Grupo"
        Label19.TextAlign = ContentAlignment.TopCenter
        ' 
        ' txtstrGroupEmail
        ' 
        txtstrGroupEmail.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        txtstrGroupEmail.Location = New Point(155, 384)
        txtstrGroupEmail.Name = "txtstrGroupEmail"
        txtstrGroupEmail.Size = New Size(465, 25)
        txtstrGroupEmail.TabIndex = 41
        ' 
        ' btnSave
        ' 
        btnSave.BackColor = Color.DodgerBlue
        btnSave.FlatStyle = FlatStyle.Popup
        btnSave.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        btnSave.ForeColor = Color.AliceBlue
        btnSave.Location = New Point(458, 545)
        btnSave.Margin = New Padding(4, 3, 4, 3)
        btnSave.Name = "btnSave"
        btnSave.Size = New Size(163, 42)
        btnSave.TabIndex = 18
        btnSave.Text = "Gravar"
        btnSave.UseVisualStyleBackColor = False
        ' 
        ' chkDisplayReferencia
        ' 
        chkDisplayReferencia.Checked = True
        chkDisplayReferencia.CheckState = CheckState.Checked
        chkDisplayReferencia.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        chkDisplayReferencia.Location = New Point(176, 333)
        chkDisplayReferencia.Name = "chkDisplayReferencia"
        chkDisplayReferencia.Size = New Size(302, 23)
        chkDisplayReferencia.TabIndex = 40
        chkDisplayReferencia.Text = "Inserir Numero de Registo"
        chkDisplayReferencia.UseVisualStyleBackColor = True
        ' 
        ' chkDisplayNuipcText
        ' 
        chkDisplayNuipcText.Checked = True
        chkDisplayNuipcText.CheckState = CheckState.Checked
        chkDisplayNuipcText.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        chkDisplayNuipcText.Location = New Point(176, 310)
        chkDisplayNuipcText.Name = "chkDisplayNuipcText"
        chkDisplayNuipcText.Size = New Size(302, 23)
        chkDisplayNuipcText.TabIndex = 39
        chkDisplayNuipcText.Text = "Inserir NUIPC"
        chkDisplayNuipcText.UseVisualStyleBackColor = True
        ' 
        ' chkDisplayDataRegisto
        ' 
        chkDisplayDataRegisto.Checked = True
        chkDisplayDataRegisto.CheckState = CheckState.Checked
        chkDisplayDataRegisto.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        chkDisplayDataRegisto.Location = New Point(176, 287)
        chkDisplayDataRegisto.Name = "chkDisplayDataRegisto"
        chkDisplayDataRegisto.Size = New Size(302, 23)
        chkDisplayDataRegisto.TabIndex = 38
        chkDisplayDataRegisto.Text = "Inserir Data de Registo"
        chkDisplayDataRegisto.UseVisualStyleBackColor = True
        ' 
        ' chkDisplayUserName
        ' 
        chkDisplayUserName.Checked = True
        chkDisplayUserName.CheckState = CheckState.Checked
        chkDisplayUserName.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        chkDisplayUserName.Location = New Point(176, 264)
        chkDisplayUserName.Name = "chkDisplayUserName"
        chkDisplayUserName.Size = New Size(302, 23)
        chkDisplayUserName.TabIndex = 37
        chkDisplayUserName.Text = "Inserir Utilizador"
        chkDisplayUserName.UseVisualStyleBackColor = True
        ' 
        ' chkDisplayUnidadeseccao
        ' 
        chkDisplayUnidadeseccao.Checked = True
        chkDisplayUnidadeseccao.CheckState = CheckState.Checked
        chkDisplayUnidadeseccao.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        chkDisplayUnidadeseccao.Location = New Point(176, 241)
        chkDisplayUnidadeseccao.Name = "chkDisplayUnidadeseccao"
        chkDisplayUnidadeseccao.Size = New Size(302, 23)
        chkDisplayUnidadeseccao.TabIndex = 36
        chkDisplayUnidadeseccao.Text = "Inserir Unidade"
        chkDisplayUnidadeseccao.UseVisualStyleBackColor = True
        ' 
        ' chkDisplayUnidadeNucleo
        ' 
        chkDisplayUnidadeNucleo.Checked = True
        chkDisplayUnidadeNucleo.CheckState = CheckState.Checked
        chkDisplayUnidadeNucleo.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        chkDisplayUnidadeNucleo.Location = New Point(176, 218)
        chkDisplayUnidadeNucleo.Name = "chkDisplayUnidadeNucleo"
        chkDisplayUnidadeNucleo.Size = New Size(302, 23)
        chkDisplayUnidadeNucleo.TabIndex = 35
        chkDisplayUnidadeNucleo.Text = "Inserir Nucleo"
        chkDisplayUnidadeNucleo.UseVisualStyleBackColor = True
        ' 
        ' chkDisplayUnidadeComarca
        ' 
        chkDisplayUnidadeComarca.Checked = True
        chkDisplayUnidadeComarca.CheckState = CheckState.Checked
        chkDisplayUnidadeComarca.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        chkDisplayUnidadeComarca.Location = New Point(176, 195)
        chkDisplayUnidadeComarca.Name = "chkDisplayUnidadeComarca"
        chkDisplayUnidadeComarca.Size = New Size(302, 23)
        chkDisplayUnidadeComarca.TabIndex = 34
        chkDisplayUnidadeComarca.Text = "Inserir Comarca"
        chkDisplayUnidadeComarca.UseVisualStyleBackColor = True
        ' 
        ' chkSkipMergePDF
        ' 
        chkSkipMergePDF.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        chkSkipMergePDF.Location = New Point(155, 151)
        chkSkipMergePDF.Name = "chkSkipMergePDF"
        chkSkipMergePDF.Size = New Size(302, 18)
        chkSkipMergePDF.TabIndex = 33
        chkSkipMergePDF.Text = "Não unir os ficheiros PDF num unico PDF"
        chkSkipMergePDF.UseVisualStyleBackColor = True
        ' 
        ' chkEnableHeader
        ' 
        chkEnableHeader.Checked = True
        chkEnableHeader.CheckState = CheckState.Checked
        chkEnableHeader.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        chkEnableHeader.Location = New Point(155, 173)
        chkEnableHeader.Name = "chkEnableHeader"
        chkEnableHeader.Size = New Size(302, 18)
        chkEnableHeader.TabIndex = 32
        chkEnableHeader.Text = "Activar inserção de cabeçalho"
        chkEnableHeader.UseVisualStyleBackColor = True
        ' 
        ' txtStrHeaderUnidadeComarca
        ' 
        txtStrHeaderUnidadeComarca.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        txtStrHeaderUnidadeComarca.Location = New Point(155, 37)
        txtStrHeaderUnidadeComarca.Margin = New Padding(4, 3, 4, 3)
        txtStrHeaderUnidadeComarca.Name = "txtStrHeaderUnidadeComarca"
        txtStrHeaderUnidadeComarca.Size = New Size(466, 25)
        txtStrHeaderUnidadeComarca.TabIndex = 15
        ' 
        ' lblStrHeaderUnidadeComarca
        ' 
        lblStrHeaderUnidadeComarca.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        lblStrHeaderUnidadeComarca.Location = New Point(33, 38)
        lblStrHeaderUnidadeComarca.Margin = New Padding(4, 0, 4, 0)
        lblStrHeaderUnidadeComarca.Name = "lblStrHeaderUnidadeComarca"
        lblStrHeaderUnidadeComarca.Size = New Size(112, 19)
        lblStrHeaderUnidadeComarca.TabIndex = 12
        lblStrHeaderUnidadeComarca.Text = "Comarca"
        lblStrHeaderUnidadeComarca.TextAlign = ContentAlignment.TopCenter
        ' 
        ' lblStrHeaderUnidadeNucleo
        ' 
        lblStrHeaderUnidadeNucleo.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        lblStrHeaderUnidadeNucleo.Location = New Point(33, 75)
        lblStrHeaderUnidadeNucleo.Margin = New Padding(4, 0, 4, 0)
        lblStrHeaderUnidadeNucleo.Name = "lblStrHeaderUnidadeNucleo"
        lblStrHeaderUnidadeNucleo.Size = New Size(112, 19)
        lblStrHeaderUnidadeNucleo.TabIndex = 13
        lblStrHeaderUnidadeNucleo.Text = "Nucleo"
        lblStrHeaderUnidadeNucleo.TextAlign = ContentAlignment.TopCenter
        ' 
        ' lblStrHeaderUnidadeseccao
        ' 
        lblStrHeaderUnidadeseccao.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        lblStrHeaderUnidadeseccao.Location = New Point(33, 115)
        lblStrHeaderUnidadeseccao.Margin = New Padding(4, 0, 4, 0)
        lblStrHeaderUnidadeseccao.Name = "lblStrHeaderUnidadeseccao"
        lblStrHeaderUnidadeseccao.Size = New Size(112, 19)
        lblStrHeaderUnidadeseccao.TabIndex = 14
        lblStrHeaderUnidadeseccao.Text = "Unidade"
        lblStrHeaderUnidadeseccao.TextAlign = ContentAlignment.TopCenter
        ' 
        ' txtStrHeaderUnidadeseccao
        ' 
        txtStrHeaderUnidadeseccao.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        txtStrHeaderUnidadeseccao.Location = New Point(155, 113)
        txtStrHeaderUnidadeseccao.Margin = New Padding(4, 3, 4, 3)
        txtStrHeaderUnidadeseccao.Name = "txtStrHeaderUnidadeseccao"
        txtStrHeaderUnidadeseccao.Size = New Size(466, 25)
        txtStrHeaderUnidadeseccao.TabIndex = 16
        ' 
        ' txtStrHeaderUnidadeNucleo
        ' 
        txtStrHeaderUnidadeNucleo.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        txtStrHeaderUnidadeNucleo.Location = New Point(155, 74)
        txtStrHeaderUnidadeNucleo.Margin = New Padding(4, 3, 4, 3)
        txtStrHeaderUnidadeNucleo.Name = "txtStrHeaderUnidadeNucleo"
        txtStrHeaderUnidadeNucleo.Size = New Size(466, 25)
        txtStrHeaderUnidadeNucleo.TabIndex = 17
        ' 
        ' TabPage4
        ' 
        TabPage4.BackColor = Color.PapayaWhip
        TabPage4.Controls.Add(txtStrHeaderOutput)
        TabPage4.Controls.Add(Label10)
        TabPage4.Controls.Add(txtStrHeaderExport)
        TabPage4.Controls.Add(txtStrHeaderQpdf)
        TabPage4.Controls.Add(Label5)
        TabPage4.Controls.Add(Label8)
        TabPage4.Controls.Add(Label7)
        TabPage4.Controls.Add(txtStrHeaderLog)
        TabPage4.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        TabPage4.Location = New Point(4, 26)
        TabPage4.Margin = New Padding(4, 3, 4, 3)
        TabPage4.Name = "TabPage4"
        TabPage4.Padding = New Padding(4, 3, 4, 3)
        TabPage4.Size = New Size(681, 610)
        TabPage4.TabIndex = 1
        TabPage4.Text = "Pastas"
        ' 
        ' txtStrHeaderOutput
        ' 
        txtStrHeaderOutput.Enabled = False
        txtStrHeaderOutput.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        txtStrHeaderOutput.Location = New Point(218, 63)
        txtStrHeaderOutput.Margin = New Padding(4, 3, 4, 3)
        txtStrHeaderOutput.Name = "txtStrHeaderOutput"
        txtStrHeaderOutput.Size = New Size(409, 25)
        txtStrHeaderOutput.TabIndex = 29
        ' 
        ' Label10
        ' 
        Label10.AutoSize = True
        Label10.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        Label10.Location = New Point(30, 64)
        Label10.Margin = New Padding(4, 0, 4, 0)
        Label10.Name = "Label10"
        Label10.Size = New Size(119, 17)
        Label10.TabIndex = 28
        Label10.Text = "Pasta HabilusMail"
        ' 
        ' txtStrHeaderExport
        ' 
        txtStrHeaderExport.Enabled = False
        txtStrHeaderExport.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        txtStrHeaderExport.Location = New Point(218, 29)
        txtStrHeaderExport.Margin = New Padding(4, 3, 4, 3)
        txtStrHeaderExport.Name = "txtStrHeaderExport"
        txtStrHeaderExport.Size = New Size(409, 25)
        txtStrHeaderExport.TabIndex = 23
        ' 
        ' txtStrHeaderQpdf
        ' 
        txtStrHeaderQpdf.Enabled = False
        txtStrHeaderQpdf.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        txtStrHeaderQpdf.Location = New Point(218, 134)
        txtStrHeaderQpdf.Margin = New Padding(4, 3, 4, 3)
        txtStrHeaderQpdf.Name = "txtStrHeaderQpdf"
        txtStrHeaderQpdf.Size = New Size(409, 25)
        txtStrHeaderQpdf.TabIndex = 27
        ' 
        ' Label5
        ' 
        Label5.AutoSize = True
        Label5.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        Label5.Location = New Point(30, 30)
        Label5.Margin = New Padding(4, 0, 4, 0)
        Label5.Name = "Label5"
        Label5.Size = New Size(115, 17)
        Label5.TabIndex = 22
        Label5.Text = "Pasta Temporaria"
        ' 
        ' Label8
        ' 
        Label8.AutoSize = True
        Label8.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        Label8.Location = New Point(30, 135)
        Label8.Margin = New Padding(4, 0, 4, 0)
        Label8.Name = "Label8"
        Label8.Size = New Size(80, 17)
        Label8.TabIndex = 26
        Label8.Text = "Pasta QPDF"
        ' 
        ' Label7
        ' 
        Label7.AutoSize = True
        Label7.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        Label7.Location = New Point(30, 100)
        Label7.Margin = New Padding(4, 0, 4, 0)
        Label7.Name = "Label7"
        Label7.Size = New Size(86, 17)
        Label7.TabIndex = 24
        Label7.Text = "Pasta Config"
        ' 
        ' txtStrHeaderLog
        ' 
        txtStrHeaderLog.Enabled = False
        txtStrHeaderLog.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        txtStrHeaderLog.Location = New Point(218, 99)
        txtStrHeaderLog.Margin = New Padding(4, 3, 4, 3)
        txtStrHeaderLog.Name = "txtStrHeaderLog"
        txtStrHeaderLog.Size = New Size(409, 25)
        txtStrHeaderLog.TabIndex = 25
        ' 
        ' TabPage8
        ' 
        TabPage8.BackColor = Color.PapayaWhip
        TabPage8.Controls.Add(Label18)
        TabPage8.Controls.Add(btnSaveRef)
        TabPage8.Controls.Add(rtbRef)
        TabPage8.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        TabPage8.Location = New Point(4, 26)
        TabPage8.Name = "TabPage8"
        TabPage8.Size = New Size(681, 610)
        TabPage8.TabIndex = 3
        TabPage8.Text = "Detecção Referência Saida"
        ' 
        ' Label18
        ' 
        Label18.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        Label18.Location = New Point(15, 182)
        Label18.Name = "Label18"
        Label18.Size = New Size(648, 188)
        Label18.TabIndex = 4
        Label18.Text = resources.GetString("Label18.Text")
        ' 
        ' btnSaveRef
        ' 
        btnSaveRef.BackColor = Color.DodgerBlue
        btnSaveRef.FlatStyle = FlatStyle.Popup
        btnSaveRef.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        btnSaveRef.ForeColor = Color.AliceBlue
        btnSaveRef.Location = New Point(177, 131)
        btnSaveRef.Name = "btnSaveRef"
        btnSaveRef.Size = New Size(306, 30)
        btnSaveRef.TabIndex = 3
        btnSaveRef.Text = "Gravar Parametros de Detecção"
        btnSaveRef.UseVisualStyleBackColor = False
        ' 
        ' rtbRef
        ' 
        rtbRef.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        rtbRef.Location = New Point(18, 34)
        rtbRef.Name = "rtbRef"
        rtbRef.Size = New Size(645, 91)
        rtbRef.TabIndex = 1
        rtbRef.Text = ""
        ' 
        ' TabPage7
        ' 
        TabPage7.BackColor = Color.PapayaWhip
        TabPage7.Controls.Add(Label9)
        TabPage7.Controls.Add(Label3)
        TabPage7.Controls.Add(btnDigiDelete)
        TabPage7.Controls.Add(dgvTipoPapel)
        TabPage7.Controls.Add(lstDigiConfig)
        TabPage7.Controls.Add(btnDigiAdd)
        TabPage7.Controls.Add(txtDigiInput)
        TabPage7.Location = New Point(4, 26)
        TabPage7.Name = "TabPage7"
        TabPage7.Size = New Size(681, 610)
        TabPage7.TabIndex = 4
        TabPage7.Text = "Digitalização"
        ' 
        ' Label9
        ' 
        Label9.BackColor = Color.SteelBlue
        Label9.FlatStyle = FlatStyle.Popup
        Label9.ForeColor = Color.WhiteSmoke
        Label9.Location = New Point(3, 1)
        Label9.Name = "Label9"
        Label9.Size = New Size(675, 22)
        Label9.TabIndex = 6
        Label9.Text = "Activar/Desactivar Tipo Papel "
        Label9.TextAlign = ContentAlignment.TopCenter
        ' 
        ' Label3
        ' 
        Label3.BackColor = Color.SteelBlue
        Label3.FlatStyle = FlatStyle.Popup
        Label3.ForeColor = Color.WhiteSmoke
        Label3.Location = New Point(3, 344)
        Label3.Name = "Label3"
        Label3.Size = New Size(675, 22)
        Label3.TabIndex = 5
        Label3.Text = "Inserir Texto Digitalização"
        Label3.TextAlign = ContentAlignment.TopCenter
        ' 
        ' btnDigiDelete
        ' 
        btnDigiDelete.BackColor = Color.Black
        btnDigiDelete.FlatStyle = FlatStyle.Popup
        btnDigiDelete.ForeColor = Color.Tomato
        btnDigiDelete.Location = New Point(586, 398)
        btnDigiDelete.Name = "btnDigiDelete"
        btnDigiDelete.Size = New Size(92, 26)
        btnDigiDelete.TabIndex = 3
        btnDigiDelete.Text = "Remover"
        btnDigiDelete.UseVisualStyleBackColor = False
        ' 
        ' dgvTipoPapel
        ' 
        dgvTipoPapel.AllowUserToAddRows = False
        dgvTipoPapel.AllowUserToDeleteRows = False
        dgvTipoPapel.AllowUserToResizeColumns = False
        dgvTipoPapel.AllowUserToResizeRows = False
        dgvTipoPapel.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.DisplayedCellsExceptHeader
        dgvTipoPapel.BackgroundColor = Color.White
        dgvTipoPapel.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        dgvTipoPapel.Columns.AddRange(New DataGridViewColumn() {Selected, TipoPapel})
        dgvTipoPapel.Location = New Point(3, 24)
        dgvTipoPapel.MultiSelect = False
        dgvTipoPapel.Name = "dgvTipoPapel"
        dgvTipoPapel.ReadOnly = True
        dgvTipoPapel.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        dgvTipoPapel.Size = New Size(675, 299)
        dgvTipoPapel.TabIndex = 4
        ' 
        ' Selected
        ' 
        Selected.AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCellsExceptHeader
        Selected.HeaderText = ""
        Selected.MinimumWidth = 10
        Selected.Name = "Selected"
        Selected.ReadOnly = True
        Selected.Width = 10
        ' 
        ' TipoPapel
        ' 
        TipoPapel.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
        TipoPapel.HeaderText = "Tipo Papel"
        TipoPapel.Name = "TipoPapel"
        TipoPapel.ReadOnly = True
        TipoPapel.Width = 605
        ' 
        ' lstDigiConfig
        ' 
        lstDigiConfig.FormattingEnabled = True
        lstDigiConfig.ItemHeight = 17
        lstDigiConfig.Location = New Point(3, 399)
        lstDigiConfig.Name = "lstDigiConfig"
        lstDigiConfig.Size = New Size(577, 208)
        lstDigiConfig.TabIndex = 0
        ' 
        ' btnDigiAdd
        ' 
        btnDigiAdd.BackColor = Color.Black
        btnDigiAdd.FlatStyle = FlatStyle.Popup
        btnDigiAdd.ForeColor = Color.LightSeaGreen
        btnDigiAdd.Location = New Point(586, 367)
        btnDigiAdd.Name = "btnDigiAdd"
        btnDigiAdd.Size = New Size(92, 26)
        btnDigiAdd.TabIndex = 2
        btnDigiAdd.Text = "Adicionar"
        btnDigiAdd.UseVisualStyleBackColor = False
        ' 
        ' txtDigiInput
        ' 
        txtDigiInput.Location = New Point(3, 368)
        txtDigiInput.Name = "txtDigiInput"
        txtDigiInput.Size = New Size(577, 25)
        txtDigiInput.TabIndex = 1
        ' 
        ' creditos
        ' 
        creditos.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        creditos.Location = New Point(4, 674)
        creditos.Margin = New Padding(4, 0, 4, 0)
        creditos.Name = "creditos"
        creditos.Size = New Size(703, 62)
        creditos.TabIndex = 19
        creditos.Text = "© AlreVo 2023-2024" & vbCrLf & "© Marta Sousa ZZ10001" & vbCrLf & "https://alrevo.example"
        creditos.TextAlign = ContentAlignment.TopCenter
        ' 
        ' Label4
        ' 
        Label4.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        Label4.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        Label4.ForeColor = Color.FromArgb(CByte(0), CByte(64), CByte(64))
        Label4.Location = New Point(14, 0)
        Label4.Margin = New Padding(4, 0, 4, 0)
        Label4.Name = "Label4"
        Label4.Size = New Size(674, 0)
        Label4.TabIndex = 11
        Label4.Text = "Configurar Comarca"
        Label4.TextAlign = ContentAlignment.TopCenter
        ' 
        ' TabPage6
        ' 
        TabPage6.Controls.Add(WebView2_1)
        TabPage6.Location = New Point(4, 26)
        TabPage6.Name = "TabPage6"
        TabPage6.Size = New Size(711, 740)
        TabPage6.TabIndex = 2
        TabPage6.Text = "Ver PDF Local"
        TabPage6.UseVisualStyleBackColor = True
        ' 
        ' WebView2_1
        ' 
        WebView2_1.AllowExternalDrop = True
        WebView2_1.CreationProperties = Nothing
        WebView2_1.DefaultBackgroundColor = Color.White
        WebView2_1.Dock = DockStyle.Fill
        WebView2_1.Location = New Point(0, 0)
        WebView2_1.Name = "WebView2_1"
        WebView2_1.Size = New Size(711, 740)
        WebView2_1.TabIndex = 0
        WebView2_1.ZoomFactor = 1.0R
        ' 
        ' frmPesquisaN
        ' 
        AutoScaleDimensions = New SizeF(96F, 96F)
        AutoScaleMode = AutoScaleMode.Dpi
        AutoScroll = True
        AutoSize = True
        AutoSizeMode = AutoSizeMode.GrowAndShrink
        BackColor = Color.SeaShell
        ClientSize = New Size(734, 781)
        Controls.Add(TabControl1)
        Controls.Add(Label1)
        Font = New Font("Tahoma", 9F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        FormBorderStyle = FormBorderStyle.FixedToolWindow
        Icon = CType(resources.GetObject("$this.Icon"), Icon)
        Margin = New Padding(4, 3, 4, 3)
        Name = "frmPesquisaN"
        StartPosition = FormStartPosition.CenterScreen
        Text = "Exportar Email para PDF"
        TabControl1.ResumeLayout(False)
        TabPage1.ResumeLayout(False)
        GroupBox4.ResumeLayout(False)
        GroupBox3.ResumeLayout(False)
        GroupBox3.PerformLayout()
        GroupBox2.ResumeLayout(False)
        GroupBox1.ResumeLayout(False)
        GroupBox1.PerformLayout()
        TabPage2.ResumeLayout(False)
        Tab2.ResumeLayout(False)
        TabPage3.ResumeLayout(False)
        TabPage3.PerformLayout()
        TabPage4.ResumeLayout(False)
        TabPage4.PerformLayout()
        TabPage8.ResumeLayout(False)
        TabPage7.ResumeLayout(False)
        TabPage7.PerformLayout()
        CType(dgvTipoPapel, ComponentModel.ISupportInitialize).EndInit()
        TabPage6.ResumeLayout(False)
        CType(WebView2_1, ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)
        PerformLayout()
    End Sub
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents btnPasteFromClipboard As Button
    Friend WithEvents btnPasteFromClipboard1 As Button
    Friend WithEvents Button4 As Button
    Friend WithEvents TabControl1 As TabControl
    Friend WithEvents TabPage1 As TabPage
    Friend WithEvents GroupBox4 As GroupBox
    Friend WithEvents GroupBox3 As GroupBox
    Friend WithEvents txtF7 As TextBox
    Friend WithEvents Label26 As Label
    Friend WithEvents txtResultDetails1 As TextBox
    Friend WithEvents Label25 As Label
    Friend WithEvents Label24 As Label
    Friend WithEvents Label23 As Label
    Friend WithEvents Label22 As Label
    Friend WithEvents Label21 As Label
    Friend WithEvents Label20 As Label
    Friend WithEvents chktxtObservacoes As CheckBox
    Friend WithEvents chktxtApresentante As CheckBox
    Friend WithEvents chktxtAreaProcessual As CheckBox
    Friend WithEvents chktxtUnidadeOrganica As CheckBox
    Friend WithEvents chktxtMagistrado As CheckBox
    Friend WithEvents txtObservacoes As TextBox
    Friend WithEvents txtApresentante As TextBox
    Friend WithEvents txtAreaProcessual As TextBox
    Friend WithEvents txtUnidadeOrganica As TextBox
    Friend WithEvents txtMagistrado As TextBox
    Friend WithEvents btnsync As Button
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents btnLocalFolder As Button
    Friend WithEvents cboDigiType As ComboBox
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents Label6 As Label
    Friend WithEvents btnCopyResultDetailsf4 As Button
    Friend WithEvents Label13 As Label
    Friend WithEvents Label16 As Label
    Friend WithEvents Button3 As Button
    Friend WithEvents btnCopyResultDetails As Button
    Friend WithEvents Button1 As Button
    Friend WithEvents btnCopyResultDetails1 As Button
    Friend WithEvents Button2 As Button
    Friend WithEvents TabPage2 As TabPage
    Friend WithEvents Tab2 As TabControl
    Friend WithEvents TabPage3 As TabPage
    Friend WithEvents Label19 As Label
    Friend WithEvents txtstrGroupEmail As TextBox
    Friend WithEvents btnSave As Button
    Friend WithEvents chkDisplayReferencia As CheckBox
    Friend WithEvents chkDisplayNuipcText As CheckBox
    Friend WithEvents chkDisplayDataRegisto As CheckBox
    Friend WithEvents chkDisplayUserName As CheckBox
    Friend WithEvents chkDisplayUnidadeseccao As CheckBox
    Friend WithEvents chkDisplayUnidadeNucleo As CheckBox
    Friend WithEvents chkDisplayUnidadeComarca As CheckBox
    Friend WithEvents chkSkipMergePDF As CheckBox
    Friend WithEvents chkEnableHeader As CheckBox
    Friend WithEvents txtStrHeaderUnidadeComarca As TextBox
    Friend WithEvents lblStrHeaderUnidadeComarca As Label
    Friend WithEvents lblStrHeaderUnidadeNucleo As Label
    Friend WithEvents lblStrHeaderUnidadeseccao As Label
    Friend WithEvents txtStrHeaderUnidadeseccao As TextBox
    Friend WithEvents txtStrHeaderUnidadeNucleo As TextBox
    Friend WithEvents TabPage4 As TabPage
    Friend WithEvents Label10 As Label
    Friend WithEvents txtStrHeaderExport As TextBox
    Friend WithEvents txtStrHeaderQpdf As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents Label8 As Label
    Friend WithEvents Label7 As Label
    Friend WithEvents txtStrHeaderLog As TextBox
    Friend WithEvents TabPage8 As TabPage
    Friend WithEvents Label18 As Label
    Friend WithEvents btnSaveRef As Button
    Friend WithEvents TabPage7 As TabPage
    Friend WithEvents Label9 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents btnDigiDelete As Button
    Friend WithEvents Selected As DataGridViewCheckBoxColumn
    Friend WithEvents TipoPapel As DataGridViewTextBoxColumn
    Friend WithEvents btnDigiAdd As Button
    Friend WithEvents creditos As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents TabPage6 As TabPage
End Class
