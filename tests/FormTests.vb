Imports DrataRel
Imports MimeKit

''' <summary>
''' This class shares the xUnit collection "ui" with ExportTests, so their tests never run in
''' parallel with each other. Both drive forms, the clipboard and the same install folders.
''' </summary>
<Collection("ui")>
Public Class FormTests
    <Fact>
    Public Sub Start_opens_the_main_window_and_installs_folders_and_bundled_files()
        ' install:=False leaves the folders and bundled files to Program.Main, and the checks
        ' after RunUi look for them.
        FreshInstall(install:=False)
        RunUi(Sub()
                  Dim shown = False
                  ' The timer polls every 100 ms. Once the main window is visible it records that
                  ' and closes the window, so shown stays False only if the window never appeared.
                  Dim watcher As New Timer With {.Interval = 100}
                  AddHandler watcher.Tick, Sub()
                                               If MainForm.Instance IsNot Nothing AndAlso MainForm.Instance.Visible Then
                                                   shown = True
                                                   MainForm.Instance.Close()
                                               End If
                                           End Sub
                  watcher.Start()
                  DrataRel.Program.Main()
                  watcher.Stop()
                  Assert.True(shown)
              End Sub)
        ' sync sits inside qpdf, hence the combined path.
        For Each folder In {"qpdf", "config", "temp", Path.Combine("qpdf", "sync")}
            Assert.True(Directory.Exists(OJPath("ExportarEmails", folder)), folder)
        Next
        ' These bundled files must be in place after the first start: the two regex configs and
        ' the two executables.
        For Each installed In {"config/regex_nuipc.txt", "config/regex_ref.txt", "qpdf/qpdf.exe", "qpdf/sync/syncSCnuipc.exe"}
            Assert.True(File.Exists(OJPath("ExportarEmails", installed)), installed)
        Next
    End Sub

    <Fact>
    Public Sub An_email_lands_in_the_export_folder_with_its_attachment_and_references()
        FreshInstall()
        Dim eml = Path.Combine(Home, "in.eml")
        ' The subject carries one NUIPC, the body a Ref. number and the attachment a second NUIPC,
        ' so the search has to read all three places.
        Dim message As New MimeMessage()
        message.From.Add(New MailboxAddress("PSP Loures", "psp@example.org"))
        message.To.Add(New MailboxAddress("Secção Central", "central@example.org"))
        message.Subject = "Auto de notícia 1234/24.5PBLSB"
        Dim body As New BodyBuilder With {.TextBody = "Segue em anexo. Ref. 123456789"}
        body.Attachments.Add("auto.pdf", MakePdf("Participacao NUIPC 987/23.0GCLSB"))
        message.Body = body.ToMessageBody()
        message.WriteTo(eml)
        RunUi(Sub()
                  Dim form As New frmPesquisaN()
                  MainForm.OpenEmail(form, eml)
                  form.Show()
                  Dim export = form.txtStrHeaderExport.Text
                  ' The message itself is saved as 001-email.mht and the attachment is numbered
                  ' 02. The .eml is not copied.
                  Assert.True(File.Exists(Path.Combine(export, "001-email.mht")))
                  Assert.True(File.Exists(Path.Combine(export, "02-auto.pdf")))
                  Assert.False(File.Exists(Path.Combine(export, "in.eml")))
                  Dim found = form.lstResults.Items.Cast(Of Object).Select(Function(i) i.ToString()).ToList()
                  Assert.Contains("1234/24.5PBLSB", found)
                  Assert.Contains("987/23.0GCLSB", found)
                  ' Both NUIPCs are listed, but the subject's is the one shown in the details box.
                  Assert.Equal("1234/24.5PBLSB", form.txtResultDetails.Text)
                  Assert.Contains("123456789", form.lstResultsRef.Items.Cast(Of Object).Select(Function(i) i.ToString()))

                  ' This second pass has no subject and uses the same export folder. The message
                  ' is still saved and the attachment's NUIPC is still found.
                  message.Headers.Remove(HeaderId.Subject)
                  message.WriteTo(eml)
                  Dim again As New frmPesquisaN()
                  MainForm.OpenEmail(again, eml)
                  Assert.True(File.Exists(Path.Combine(export, "001-email.mht")))
                  Assert.Contains("987/23.0GCLSB", again.lstResults.Items.Cast(Of Object).Select(Function(i) i.ToString()))
              End Sub)
    End Sub

    <Fact>
    Public Sub A_message_inside_an_attached_message_is_unpacked_too()
        FreshInstall()
        ' Builds a message whose only attachment is the given entity. Nesting it twice puts the
        ' PDF two message levels deep.
        Dim mailWith = Function(subject As String, attachment As MimeEntity)
                           Dim message As New MimeMessage()
                           message.From.Add(New MailboxAddress("PSP", "psp@example.org"))
                           message.Subject = subject
                           Dim body As New BodyBuilder With {.TextBody = "Ver anexo."}
                           body.Attachments.Add(attachment)
                           message.Body = body.ToMessageBody()
                           Return message
                       End Function
        ' MimeKit's Attachments.Add returns the created entity, so the PDF can be passed on as the
        ' innermost attachment.
        Dim inner = mailWith("Interno", New BodyBuilder().Attachments.Add("interno.pdf", MakePdf("Auto NUIPC 321/25.7ABCDE")))
        Dim middle = mailWith("Meio", New MessagePart With {.Message = inner})
        Dim outer = mailWith("Fora", New MessagePart With {.Message = middle})
        Dim eml = Path.Combine(Home, "fora.eml")
        outer.WriteTo(eml)
        RunUi(Sub()
                  Dim form As New frmPesquisaN()
                  MainForm.OpenEmail(form, eml)
                  Dim files = Directory.GetFiles(form.txtStrHeaderExport.Text).Select(Function(f) Path.GetFileName(f)).ToList()
                  ' The check uses EndsWith because the saved name may carry a number in front. No
                  ' .eml may be written for the nested messages.
                  Assert.Contains(files, Function(f) f.EndsWith("interno.pdf"))
                  Assert.DoesNotContain(files, Function(f) f.EndsWith(".eml"))
                  Assert.Contains("321/25.7ABCDE", form.lstResults.Items.Cast(Of Object).Select(Function(i) i.ToString()))
              End Sub)
    End Sub

    <Fact>
    Public Sub A_long_file_name_already_taken_gets_a_numbered_name_within_the_path_limit()
        Dim folder = Directory.CreateDirectory(Path.Combine(Home, "longos")).FullName
        ' GetUniqueFilePath is non-public, so it is reached through reflection on an instance
        ' built with Nothing.
        Dim unique = GetType(EmailContentProcessor).GetMethod("GetUniqueFilePath", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Dim processor As New EmailContentProcessor(Nothing)
        ' The folder, a separator and 254 more characters already exceed 255, so the returned path
        ' has to be cut down.
        Dim requested = Path.Combine(folder, New String("a"c, 250) & ".pdf")
        Dim first = CStr(unique.Invoke(processor, {requested}))
        File.WriteAllText(first, "x")
        ' The call runs on a task with a 10 s limit, so a search that never finds a free name
        ' fails the test instead of hanging it. The answer must be the _1 name trimmed to exactly
        ' 255 characters.
        Dim search = Task.Run(Function() CStr(unique.Invoke(processor, {requested})))
        Assert.True(search.Wait(10000))
        Assert.EndsWith("_1.pdf", search.Result)
        Assert.Equal(255, search.Result.Length)
    End Sub

    <Fact>
    Public Sub Sair_closes_the_form()
        FreshInstall()
        RunUi(Sub()
                  Dim form = OpenForm()
                  Assert.True(form.Visible)
                  ' Button4 hides the form.
                  form.Button4.PerformClick()
                  Assert.False(form.Visible)
              End Sub)
    End Sub

    <Fact>
    Public Sub Configuration_saved_with_Gravar_is_loaded_on_the_next_open()
        FreshInstall()
        RunUi(Sub()
                  Dim form = OpenForm()
                  ' Comarca Lisboa Norte is the value a fresh install shows.
                  Assert.Equal("Comarca Lisboa Norte", form.txtStrHeaderUnidadeComarca.Text)
                  form.txtStrHeaderUnidadeComarca.Text = "Comarca de Lisboa"
                  form.txtStrHeaderOutput.Text = Path.Combine(Home, "HabilusMail")
                  form.txtstrGroupEmail.Text = "grupo@example.org"
                  form.chktxtObservacoes.Checked = True
                  form.chkDisplayUserName.Checked = False
                  ShowTab(form, form.TabPage3)
                  ' btnSave saves, reports success and closes the form.
                  form.btnSave.PerformClick()
                  Assert.False(form.Visible)
                  Assert.Contains(Messages, Function(m) m.Contains("guardado com sucesso"))

                  Dim again = OpenForm()
                  Assert.Equal("Comarca de Lisboa", again.txtStrHeaderUnidadeComarca.Text)
                  ' The output path comes back with a trailing backslash added.
                  Assert.Equal(Path.Combine(Home, "HabilusMail") & "\", again.txtStrHeaderOutput.Text)
                  Assert.Equal("grupo@example.org", again.txtstrGroupEmail.Text)
                  Assert.True(again.chktxtObservacoes.Checked)
                  Assert.False(again.chkDisplayUserName.Checked)
              End Sub)
    End Sub

    <Fact>
    Public Sub Reference_patterns_are_coloured_saved_and_loaded()
        FreshInstall()
        RunUi(Sub()
                  Dim form = OpenForm()
                  ' Colouring is checked by character. In Ref\s(\d+), index 4 is the s after a
                  ' backslash, expected green, and index 9 is the closing parenthesis, expected
                  ' blue.
                  form.rtbRef.Text = "Ref\s(\d+)"
                  form.rtbRef.Select(4, 1)
                  Assert.Equal(Color.Green, form.rtbRef.SelectionColor)
                  form.rtbRef.Select(9, 1)
                  Assert.Equal(Color.Blue, form.rtbRef.SelectionColor)
                  ShowTab(form, form.TabPage8)
                  ' btnSaveRef writes the pattern verbatim to regex_ref.txt, which the next form
                  ' loads.
                  form.btnSaveRef.PerformClick()
                  Assert.Equal("Ref\s(\d+)", File.ReadAllText(OJPath("ExportarEmails", "config", "regex_ref.txt")))
                  Dim again = OpenForm()
                  Assert.Equal("Ref\s(\d+)", again.rtbRef.Text)
              End Sub)
    End Sub

    <Fact>
    Public Sub A_NUIPC_click_strips_leading_zeros_and_a_selection_fills_the_box()
        FreshInstall()
        RunUi(Sub()
                  Dim form = OpenForm()
                  ' Selecting the item copies it raw into the box. The click then strips leading
                  ' zeros from both the item and the box, so 0012/24.5PBLSB becomes 12/24.5PBLSB.
                  form.lstResults.Items.Add("0012/24.5PBLSB")
                  form.lstResults.SelectedIndex = 0
                  Assert.Equal("0012/24.5PBLSB", form.txtResultDetails.Text)
                  Raise(form.lstResults, "OnClick", EventArgs.Empty)
                  Assert.Equal("12/24.5PBLSB", form.lstResults.Items(0))
                  Assert.Equal("12/24.5PBLSB", form.txtResultDetails.Text)
                  ' The reference list fills its own box, txtResultDetailsRef, on selection.
                  form.lstResultsRef.Items.Add("123456789")
                  form.lstResultsRef.SelectedIndex = 0
                  Assert.Equal("123456789", form.txtResultDetailsRef.Text)
              End Sub)
    End Sub

    <Fact>
    Public Sub Ticked_paper_types_are_saved_listed_and_remembered()
        FreshInstall()
        RunUi(Sub()
                  Dim form = OpenForm()
                  Dim rows = form.dgvTipoPapel.Rows.Cast(Of DataGridViewRow).ToList()
                  ' Cells(1) holds the type name and Cells(0) its tick box. E-Mail - Recibos
                  ' starts ticked.
                  Dim recibos = rows.First(Function(r) r.Cells(1).Value = "E-Mail - Recibos")
                  Dim queixa = rows.First(Function(r) r.Cells(1).Value = "Queixa")
                  Assert.True(CBool(recibos.Cells(0).Value))
                  Raise(form.dgvTipoPapel, "OnCellContentClick", New DataGridViewCellEventArgs(0, queixa.Index))
                  ' Clicking Recibos again leaves it ticked, while Queixa becomes ticked. The
                  ' saved file and the combo then list both, with Recibos first.
                  Raise(form.dgvTipoPapel, "OnCellContentClick", New DataGridViewCellEventArgs(0, recibos.Index))
                  Assert.True(CBool(recibos.Cells(0).Value))
                  Assert.Equal({"E-Mail - Recibos", "Queixa"}, File.ReadAllLines(OJPath("ExportarEmails", "config", "tipopapel_config.txt")))
                  Assert.Equal({"E-Mail - Recibos", "Queixa"}, form.cboTipoPapel.Items.Cast(Of String).ToArray())
                  ' The selected type is expected back on the next open.
                  form.cboTipoPapel.SelectedItem = "Queixa"

                  ' A click as .NET delivers it: the cell's edit is committed through the dirty-state event first.
                  Dim other = rows.First(Function(r) r.Cells(1).Value <> "E-Mail - Recibos" AndAlso r.Cells(1).Value <> "Queixa")
                  ' The cell is made current and its value set before the dirty-state event is
                  ' raised, and the tick must still hold after the click.
                  form.dgvTipoPapel.CurrentCell = other.Cells(0)
                  other.Cells(0).Value = True
                  Raise(form.dgvTipoPapel, "OnCurrentCellDirtyStateChanged", EventArgs.Empty)
                  Raise(form.dgvTipoPapel, "OnCellContentClick", New DataGridViewCellEventArgs(0, other.Index))
                  Assert.True(CBool(other.Cells(0).Value))

                  Dim again = OpenForm()
                  Assert.Equal("Queixa", again.cboTipoPapel.SelectedItem)
              End Sub)
    End Sub

    <Fact>
    Public Sub Digitalization_texts_are_added_removed_saved_and_offered()
        FreshInstall()
        RunUi(Sub()
                  Dim form = OpenForm()
                  ' lstDigiConfig and txtDigiInput are not public, so Member fetches them by name.
                  Dim list = Member(Of ListBox)(form, "lstDigiConfig")
                  ShowTab(form, form.TabPage7)
                  Member(Of TextBox)(form, "txtDigiInput").Text = "Cópia certificada"
                  ' Adding writes the text to digi_config.txt and offers it in cboDigiType at
                  ' once.
                  form.btnDigiAdd.PerformClick()
                  Assert.Contains("Cópia certificada", File.ReadAllLines(OJPath("ExportarEmails", "config", "digi_config.txt")))
                  Assert.Contains("Cópia certificada", form.cboDigiType.Items.Cast(Of String))
                  form.cboDigiType.SelectedItem = "Cópia certificada"

                  list.SelectedItem = "Existe Suporte Fisico"
                  ' Existe Suporte Fisico is protected: deleting it gives a message and keeps the
                  ' item.
                  form.btnDigiDelete.PerformClick()
                  Assert.Contains("Este item não pode ser eliminado.", Messages)
                  Assert.Contains("Existe Suporte Fisico", list.Items.Cast(Of String))

                  Dim again = OpenForm()
                  Assert.Contains("Cópia certificada", again.cboDigiType.Items.Cast(Of String))
                  ShowTab(again, again.TabPage7)
                  Dim againList = Member(Of ListBox)(again, "lstDigiConfig")
                  againList.SelectedItem = "Cópia certificada"
                  ' Deleting a user-added item removes it from the list, the combo and the file.
                  again.btnDigiDelete.PerformClick()
                  Assert.DoesNotContain("Cópia certificada", againList.Items.Cast(Of String))
                  Assert.DoesNotContain("Cópia certificada", again.cboDigiType.Items.Cast(Of String))
                  Assert.DoesNotContain("Cópia certificada", File.ReadAllLines(OJPath("ExportarEmails", "config", "digi_config.txt")))
              End Sub)
    End Sub
End Class
