Imports DrataRel
Imports MimeKit

''' <summary>.msg attachments and the Partilhar mail, through the project's code and the Outlook stand-in.</summary>
<Collection("ui")>
Public Class OutlookTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test starts from a fresh install.
    ''' </summary>
    Public Sub New()
        FreshInstall()
    End Sub

    <Fact>
    Public Sub A_msg_attachment_is_unpacked_and_its_references_found()
        ' The work folder sits under Home, so the fresh install of the next test starts without
        ' it.
        Dim work = Directory.CreateDirectory(Path.Combine(Home, "msgwork")).FullName
        Dim auto = Path.Combine(work, "auto.pdf")
        File.WriteAllBytes(auto, MakePdf("Auto NUIPC 777/25.3JAPRT"))
        Dim msg = Path.Combine(work, "participacao.msg")
        ' The .msg file is built with a subject reference, a body and the PDF attachment. Its
        ' reference and the PDF's reference are both expected among the results.
        Using email As New MsgKit.Email(New MsgKit.Sender("gnr@example.org", "GNR Sacavém"), "Participação 555/25.1TELRS")
            email.Recipients.AddTo("central@example.org", "Central")
            email.BodyText = "Segue a participação."
            email.Attachments.Add(auto)
            email.Save(msg)
        End Using
        Dim message As New MimeMessage()
        message.From.Add(New MailboxAddress("PSP", "psp@example.org"))
        message.To.Add(New MailboxAddress("Central", "central@example.org"))
        message.Subject = "Reencaminho"
        Dim body As New BodyBuilder With {.TextBody = "Ver anexo."}
        ' The .msg travels inside an ordinary .eml as an attachment with the Outlook content type.
        ' This is the case the export has to unpack.
        body.Attachments.Add("participacao.msg", File.ReadAllBytes(msg), New ContentType("application", "vnd.ms-outlook"))
        message.Body = body.ToMessageBody()
        Dim eml = Path.Combine(work, "reencaminho.eml")
        message.WriteTo(eml)
        RunUi(Sub()
                  Dim form = OpenForm()
                  MainForm.OpenEmail(form, eml)
                  ' Names are reduced to file names so the assertions can match the fixed
                  ' "9999-MSG_02-" prefix and the "-auto.pdf" suffix.
                  Dim files = Directory.GetFiles(form.txtStrHeaderExport.Text).Select(Function(f) Path.GetFileName(f)).ToList()
                  Assert.Contains("9999-MSG_02-participacao.mht", files)
                  Assert.Contains(files, Function(f) f.EndsWith("-auto.pdf"))
                  ' The mht is HTML-decoded first, because accented text such as "Sacavém" may be
                  ' stored as entities.
                  Dim mht = Net.WebUtility.HtmlDecode(File.ReadAllText(Path.Combine(form.txtStrHeaderExport.Text, "9999-MSG_02-participacao.mht")))
                  Assert.Contains("GNR Sacavém", mht)
                  Assert.Contains("Segue a participação.", mht)
                  ' lstResults must hold both references: one from the .msg subject and one from
                  ' the text of the PDF inside it.
                  Dim found = form.lstResults.Items.Cast(Of Object).Select(Function(i) i.ToString()).ToList()
                  Assert.Contains("555/25.1TELRS", found)
                  Assert.Contains("777/25.3JAPRT", found)
              End Sub)
    End Sub

    <Fact>
    Public Sub Partilhar_mails_the_pdf_to_the_group_address()
        RunUi(Sub()
                  ' MainForm is shown because completion is read from its selected tab turning
                  ' light green.
                  Dim main As New MainForm()
                  main.Show()
                  Dim form = OpenForm()
                  ' The output folder is created under Home before the run, and the PDF to send is
                  ' placed in the export folder.
                  form.txtStrHeaderOutput.Text = Directory.CreateDirectory(Path.Combine(Home, "HabilusMail")).FullName
                  File.WriteAllBytes(Path.Combine(form.txtStrHeaderExport.Text, "auto.pdf"), MakePdf("Expediente"))
                  form.txtnstrHeaderText.Text = "123456789"
                  form.txtstrGroupEmail.Text = "turno@example.org"
                  form.txtAreaProcessual.Text = "Crime"
                  form.txtApresentante.Text = "PSP Loures"
                  form.txtObservacoes.Text = "Urgente"
                  form.rdoEmail1.Checked = True
                  ' PerformClick starts the run through the same handler as a user click. WaitFor
                  ' then blocks until the tab colour marks completion.
                  form.btnExecute.PerformClick()
                  WaitFor(Function() main.TabControl.SelectedTab.BackColor = Color.LightGreen)
                  ' A message beginning "An error occurred" would mean the run caught an
                  ' exception, even though the tab turned green.
                  Assert.DoesNotContain(Messages, Function(m) m.StartsWith("An error occurred"))
              End Sub)
        ' The sent mail is read back as the single .eml in the Sent folder under OJPath.
        Dim sent = MimeMessage.Load(Directory.GetFiles(OJPath("Outlook", "Sent"), "*.eml").Single())
        Assert.Equal("turno@example.org", sent.To.Mailboxes.Single().Address)
        ' The subject is reference, area and presenter joined by " - ". The body is area,
        ' presenter and notes, and the PDF is renamed to the reference plus ".pdf".
        Assert.Equal("123456789 - Crime - PSP Loures", sent.Subject)
        Assert.Equal("Crime - PSP Loures - Urgente", sent.TextBody.Trim())
        Assert.Equal("123456789.pdf", sent.Attachments.OfType(Of MimePart).Single().FileName)
    End Sub
End Class
