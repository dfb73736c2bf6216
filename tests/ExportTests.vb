Imports DrataRel

''' <summary>The export form's own jobs, driven through its controls.</summary>
<Collection("ui")>
Public Class ExportTests
    ''' <summary>
    ''' Output folder that the tests point txtStrHeaderOutput at. The Registar test expects the
    ''' merged file here as 123456789.pdf, named after the reference that Prepared types.
    ''' </summary>
    Private ReadOnly output As String = Path.Combine(Home, "HabilusMail")

    ''' <summary>
    ''' xUnit builds a new instance for each fact, so every test starts after FreshInstall with this
    ''' folder gone. The no-option test relies on that when it asserts the folder was never created.
    ''' </summary>
    Public Sub New()
        FreshInstall()
        If Directory.Exists(output) Then Directory.Delete(output, True)
    End Sub

    ''' <summary>
    ''' Opens the form and aims its output at the field. It then writes one fixture PDF per name
    ''' into the folder the form shows as its export folder, and sets the reference 123456789.
    ''' Called with no names, the export folder gets no PDFs, which is the empty-folder case.
    ''' </summary>
    Private Function Prepared(ParamArray pdfNames As String()) As frmPesquisaN
        Dim form = OpenForm()
        form.txtStrHeaderOutput.Text = output
        For Each name In pdfNames
            File.WriteAllBytes(Path.Combine(form.txtStrHeaderExport.Text, name), MakePdf(name))
        Next
        form.txtnstrHeaderText.Text = "123456789"
        Return form
    End Function

    ''' <summary>
    ''' Reads the export counter from stats.txt. A missing file counts as 0, so after one export on
    ''' a fresh install it reads 1; text that is not a number makes CInt throw.
    ''' </summary>
    Private Shared Function Stats() As Integer
        Dim statsPath = OJPath("ExportarEmails", "config", "stats.txt")
        Return If(File.Exists(statsPath), CInt(File.ReadAllText(statsPath)), 0)
    End Function

    ''' <summary>The form's closing thread marks the main window's tab done with Ctrl+Shift+9.</summary>
    Private Shared Sub MarkedDone(main As MainForm)
        WaitFor(Function() main.TabControl.SelectedTab.BackColor = Color.LightGreen)
    End Sub

    <Fact>
    Public Sub Registar_merges_into_the_HabilusMail_folder_and_marks_the_tab()
        RunUi(Sub()
                  Dim main As New MainForm()
                  main.Show()
                  ' The files are written as 03, 02, 001, yet the merged pages come out sorted by
                  ' file name, not in the order the files were created.
                  Dim form = Prepared("03-oficio.pdf", "02-auto.pdf", "001-email.pdf")
                  ' The .odt cannot be converted. The test expects an error message for it while
                  ' the rest of the export still goes on.
                  File.WriteAllText(Path.Combine(form.txtStrHeaderExport.Text, "04-folha.odt"), "not supported")
                  ' This text file has the same stem as 02-auto.pdf. Its page lands after that
                  ' PDF's page, since 02-auto.pdf sorts before 02-auto.txt ('p' before 't').
                  File.WriteAllText(Path.Combine(form.txtStrHeaderExport.Text, "02-auto.txt"), "Auto em texto")
                  form.rdoPrint.Checked = True
                  ' Checking rdoDontPrint after rdoPrint leaves DontPrint as the chosen option,
                  ' and that is what SelectedOption.txt must hold afterwards.
                  form.rdoDontPrint.Checked = True
                  form.btnExecute.PerformClick()
                  Assert.False(form.Visible)
                  ' Each fixture PDF's page text is its own file name, so the list reads as the
                  ' merge order. 001 comes before 02 because '0' sorts before '2' in the second
                  ' character; then comes the text file's page, then 03.
                  Assert.Equal({"001-email.pdf", "02-auto.pdf", "Auto em texto", "03-oficio.pdf"}, PageTexts(Path.Combine(output, "123456789.pdf")))
                  Assert.Contains(Messages, Function(m) m.StartsWith("Error converting 04-folha.odt to PDF"))
                  ' Only the output file name, not its full path, ends up on the clipboard.
                  Assert.Equal("123456789.pdf", Clipboard.GetText())
                  Assert.Equal("DontPrint", File.ReadAllText(OJPath("ExportarEmails", "config", "SelectedOption.txt")))
                  Assert.Equal(1, Stats())
                  MarkedDone(main)
              End Sub)
    End Sub

    <Fact>
    Public Sub The_chosen_option_is_selected_on_the_next_open()
        RunUi(Sub()
                  Dim main As New MainForm()
                  main.Show()
                  Dim form = Prepared("a.pdf")
                  form.rdoDigitalizacao.Checked = True
                  form.btnExecute.PerformClick()
                  MarkedDone(main)
                  ' A fresh form reads the saved option, so the radio button chosen in the last
                  ' export comes back checked.
                  Assert.True(OpenForm().rdoDigitalizacao.Checked)
              End Sub)
    End Sub

    <Fact>
    Public Sub Nao_unir_copies_each_pdf_under_the_reference_name()
        RunUi(Sub()
                  Dim main As New MainForm()
                  main.Show()
                  Dim form = Prepared("c.pdf", "b.pdf", "a.pdf")
                  form.chkSkipMergePDF.Checked = True
                  form.btnExecute.PerformClick()
                  ' The files were written as c, b, a, but copies are named in sorted order: a.pdf
                  ' takes the plain name, b.pdf gets _1 and c.pdf gets _2. Single() fails if any
                  ' copy has more than one page.
                  Dim copies = {"123456789.pdf", "123456789_1.pdf", "123456789_2.pdf"}.Select(Function(name) PageTexts(Path.Combine(output, name)).Single())
                  Assert.Equal({"a.pdf", "b.pdf", "c.pdf"}, copies)
                  MarkedDone(main)
              End Sub)
    End Sub

    <Fact>
    Public Sub Without_an_option_the_form_says_so_and_stays_open()
        RunUi(Sub()
                  Dim form = Prepared("a.pdf")
                  ' With rdoDontPrint unchecked, no option is left selected, so btnExecute must
                  ' stop before creating the output folder.
                  form.rdoDontPrint.Checked = False
                  form.btnExecute.PerformClick()
                  Assert.Contains("Por favor, marque uma opção.", Messages)
                  Assert.True(form.Visible)
                  Assert.False(Directory.Exists(output))
              End Sub)
    End Sub

    <Fact>
    Public Sub An_empty_export_folder_ends_in_the_error_message()
        RunUi(Sub()
                  Dim main As New MainForm()
                  main.Show()
                  ' There are no PDFs in the export folder, so the run ends in the merge error and
                  ' the output folder exists but holds nothing.
                  Dim form = Prepared()
                  form.btnExecute.PerformClick()
                  Assert.Contains("An error occurred: Failed to save and merge emails.", Messages)
                  Assert.Empty(Directory.GetFiles(output))
                  Pump(1500)
              End Sub)
    End Sub

    <Fact>
    Public Sub Sharing_options_need_a_group_address()
        RunUi(Sub()
                  Dim form = OpenForm()
                  Assert.False(form.rdoEmail.Enabled)
                  Assert.False(form.rdoEmail1.Enabled)
                  ' Any non-blank group address enables both sharing options. A blank-only one
                  ' disables them again and moves the selection from rdoEmail1 back to
                  ' rdoDontPrint.
                  form.txtstrGroupEmail.Text = "grupo@example.org"
                  Assert.True(form.rdoEmail.Enabled)
                  Assert.True(form.rdoEmail1.Enabled)
                  form.rdoEmail1.Checked = True
                  form.txtstrGroupEmail.Text = " "
                  Assert.False(form.rdoEmail1.Enabled)
                  Assert.True(form.rdoDontPrint.Checked)
              End Sub)
    End Sub

    <Fact>
    Public Sub The_HabilusMail_tree_lists_the_folder_and_Limpar_empties_it_after_yes()
        Directory.CreateDirectory(output)
        File.WriteAllText(Path.Combine(output, "111.pdf"), "x")
        File.WriteAllText(Path.Combine(output, "222.pdf"), "x")
        RunUi(Sub()
                  Dim first = OpenForm()
                  first.txtStrHeaderOutput.Text = output
                  ShowTab(first, first.TabPage3)
                  ' btnSave on TabPage3 stores the output path, so the next form's tree is rooted
                  ' at the folder holding 111.pdf and 222.pdf.
                  first.btnSave.PerformClick()
                  Dim form = OpenForm()
                  Dim root = form.FolderTreeView.Nodes(0)
                  Assert.Equal({"111.pdf", "222.pdf"}, root.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).OrderBy(Function(t) t))
                  ' With Yes, Button3 empties both the folder and the tree and leaves the form
                  ' open.
                  Answer = DialogResult.Yes
                  form.Button3.PerformClick()
                  Assert.Empty(Directory.GetFiles(output))
                  Assert.Equal(0, form.FolderTreeView.Nodes(0).Nodes.Count)
                  Assert.True(form.Visible)

                  File.WriteAllText(Path.Combine(output, "333.pdf"), "x")
                  ' With No, the file stays and the form is hidden instead.
                  Answer = DialogResult.No
                  form.Button3.PerformClick()
                  Assert.True(File.Exists(Path.Combine(output, "333.pdf")))
                  Assert.False(form.Visible)

                  Dim missing = OpenForm()
                  ' A folder that does not exist still gives a root node, with no children, rather
                  ' than an error.
                  missing.txtStrHeaderOutput.Text = Path.Combine(Home, "SemPasta")
                  Answer = DialogResult.Yes
                  missing.Button3.PerformClick()
                  Assert.Equal(0, missing.FolderTreeView.Nodes(0).Nodes.Count)
              End Sub)
    End Sub

    <Fact>
    Public Sub Copiar_and_Colar_move_text_between_the_boxes_and_the_clipboard()
        RunUi(Sub()
                  Dim form = OpenForm()
                  form.txtResultDetails.Text = "1234/24.5PBLSB"
                  form.btnCopyResultDetails1.PerformClick()
                  Assert.Equal("1234/24.5PBLSB", Clipboard.GetText())
                  ' With the reference box empty, Button1 leaves the clipboard as it was. Once the
                  ' box holds a value, that value is copied.
                  form.txtResultDetailsRef.Text = ""
                  form.Button1.PerformClick()
                  Assert.Equal("1234/24.5PBLSB", Clipboard.GetText())
                  form.txtResultDetailsRef.Text = "123456789"
                  form.Button1.PerformClick()
                  Assert.Equal("123456789", Clipboard.GetText())
                  ' btnPasteFromClipboard fills the reference box txtnstrHeaderText, while
                  ' btnPasteFromClipboard1 fills the NUIPC box txtResultDetails.
                  form.btnPasteFromClipboard.PerformClick()
                  Assert.Equal("123456789", form.txtnstrHeaderText.Text)
                  Clipboard.SetText("987/23.0GCLSB")
                  form.btnPasteFromClipboard1.PerformClick()
                  Assert.Equal("987/23.0GCLSB", form.txtResultDetails.Text)
              End Sub)
    End Sub

    <Fact>
    Public Sub Abrir_Pasta_Local_stamps_the_chosen_pdf_and_shows_it()
        Dim scans = Path.Combine(Home, "Digitalizacoes")
        Directory.CreateDirectory(scans)
        Dim scan = Path.Combine(scans, "scan.pdf")
        ' The scan has two pages. The first holds both a NUIPC and a Ref. number, which the form
        ' must pick out of the scan's text.
        File.WriteAllBytes(scan, MakePdf("Oficio NUIPC 1234/24.5PBLSB Ref. 123456789", "Anexo"))
        RunUi(Sub()
                  OpenForm().Dispose()
                  Dim form = OpenForm()
                  form.txtMagistrado.Text = "Dra. Ana"
                  form.cboDigiType.SelectedItem = "Existe Suporte Fisico"
                  Dim export = form.txtStrHeaderExport.Text
                  ' This is a stale file in the export folder. The listing below expects only
                  ' 001-email.mht and scan.pdf, so the folder is emptied before the scan is copied
                  ' in.
                  File.WriteAllText(Path.Combine(export, "antigo.txt"), "x")
                  FileToOpen = scan
                  form.btnLocalFolder.PerformClick()
                  WaitFor(Function() form.TabControl1.SelectedTab Is form.TabPage6)
                  Assert.True(form.rdoDigitalizacao.Checked)
                  Assert.Equal("1234/24.5PBLSB", form.txtResultDetails.Text)
                  Assert.Equal("123456789", form.txtResultDetailsRef.Text)
                  Assert.Equal({"001-email.mht", "scan.pdf"}, Directory.GetFiles(export).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f))
                  Dim pages = PageTexts(Path.Combine(export, "scan.pdf"))
                  Assert.Contains("Magistrado: Dra. Ana", pages(0))
                  Assert.Contains("Existe Suporte Fisico", pages(0))
                  ' The stamp goes onto the existing first page, so the page count stays two.
                  Assert.Equal(2, pages.Count)
                  ' The scan's folder is remembered as LastOpenedFolder.
                  Assert.Equal(scans, DrataRel.My.MySettings.Default.LastOpenedFolder)
                  Dim viewer = form.WebView2_1.CoreWebView2
                  ' The viewer is pointed at pdfviewer.html in the temp folder. The wait below
                  ' expects that file and display_copy.pdf to be deleted afterwards.
                  Assert.Equal(New Uri(Path.Combine(Path.GetTempPath(), "pdfviewer.html")).AbsoluteUri, viewer.Source)
                  WaitFor(Function() Not File.Exists(Path.Combine(Path.GetTempPath(), "pdfviewer.html")) AndAlso
                                     Not File.Exists(Path.Combine(Path.GetTempPath(), "display_copy.pdf")))
              End Sub)
    End Sub
End Class
