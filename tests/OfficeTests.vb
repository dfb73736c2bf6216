Imports DrataRel
Imports MimeKit

''' <summary>Every document the export meets becomes a PDF, through the project's converters and the Office stand-ins.</summary>
<Collection("ui")>
Public Class OfficeTests
    ''' <summary>
    ''' Each test gets a new instance, so each test gets its own folder under the temp directory,
    ''' and converted files from different tests never meet.
    ''' </summary>
    Private ReadOnly folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "office_" & Guid.NewGuid().ToString("N"))).FullName

    ''' <summary>
    ''' Every input and output path in this class goes through here, so that all files land in the
    ''' instance's folder.
    ''' </summary>
    Private Function InFolder(name As String) As String
        Return Path.Combine(folder, name)
    End Function

    ''' <summary>The stand-ins are no COM objects, so the converters' Marshal.ReleaseComObject throws once the PDF is written.</summary>
    Private Shared Sub Converting(conversion As Action)
        ' Only an ArgumentException whose message contains "Com object" is swallowed, and it is
        ' raised after the PDF exists. Any other exception still fails the test, and so does a PDF
        ' that was never written.
        Try
            conversion()
        Catch ex As ArgumentException When ex.Message.Contains("Com object")
        End Try
    End Sub

    ''' <summary>
    ''' The same mail is converted twice, once with the header box and once with chkEnableHeader
    ''' cleared. This shows the box comes from the header setting and not from the mail.
    ''' </summary>
    <Fact>
    Public Sub The_email_pdf_starts_with_the_header_box_then_the_mail_and_shrinks_big_pictures()
        ' The setup starts from a fresh install because OpenEmail reads and writes the program's
        ' own folders.
        FreshInstall()
        Dim message As New MimeMessage()
        message.From.Add(New MailboxAddress("PSP Loures", "psp@example.org"))
        message.To.Add(New MailboxAddress("Central", "central@example.org"))
        message.Subject = "Expediente 1234/24.5PBLSB"
        Dim body As New BodyBuilder With {.HtmlBody = "<p>Bom dia,</p><p>Segue o expediente.</p><img src=""cid:logo"">"}
        ' The image is 1600 by 400 pixels with a 4:1 ratio, linked by content id "logo" from the
        ' HTML body. It is the large picture the PDF is expected to shrink.
        Dim picture = body.LinkedResources.Add("logo.png", MakePicture(1600, 400, Imaging.ImageFormat.Png))
        picture.ContentId = "logo"
        message.Body = body.ToMessageBody()
        Dim eml = InFolder("mail.eml")
        message.WriteTo(eml)
        RunUi(Sub()
                  Dim form = OpenForm()
                  ' OpenEmail fills the form from the .eml and writes the export folder that the
                  ' mht path below points into.
                  MainForm.OpenEmail(form, eml)
                  form.txtnstrHeaderText.Text = "123456789"
                  form.txtMagistrado.Text = "Dra. Ana"
                  ' The header's NUIPC line is built from txtResultDetails1, so it is copied from
                  ' the field OpenEmail filled. Line five then expects the reference that was in
                  ' the subject.
                  form.txtResultDetails1.Text = form.txtResultDetails.Text
                  ' OpenEmail is expected to have written the mail as "001-email.mht" in the
                  ' folder named by txtStrHeaderExport.
                  Dim mht = Path.Combine(form.txtStrHeaderExport.Text, "001-email.mht")
                  Converting(Sub() ConverterEmail.ConvertEmailToPDF(mht, InFolder("with.pdf"), New HeaderInfo(form)))
                  form.chkEnableHeader.Checked = False
                  Converting(Sub() ConverterEmail.ConvertEmailToPDF(mht, InFolder("without.pdf"), New HeaderInfo(form)))
              End Sub)
        ' The page text is split on both LF and CR with empty entries dropped, so a CRLF pair
        ' never yields a blank line that would shift the indexes below.
        Dim lines = UglyToad.PdfPig.DocumentLayoutAnalysis.TextExtractor.ContentOrderTextExtractor.GetText(UglyToad.PdfPig.PdfDocument.Open(InFolder("with.pdf")).GetPage(1)).Split({vbLf, vbCr}, StringSplitOptions.RemoveEmptyEntries)
        Assert.Equal("Registo de Entrada", lines(0))
        Assert.Equal("Comarca Lisboa Norte - Nucleo Loures - Unidade Central(MP)", lines(1))
        ' The expected line is built from the running user name in upper case and today's date in
        ' dd-MM-yyyy form.
        Assert.Equal($"{Environment.UserName.ToUpper()} - Data Registo: {DateTime.Now:dd-MM-yyyy}", lines(2))
        Assert.Equal("Magistrado: Dra. Ana", lines(3))
        Assert.Equal("NUIPC: 1234/24.5PBLSB - Referência: 123456789", lines(4))
        Assert.StartsWith("De:", lines(5))
        Assert.Contains("Assunto: Expediente 1234/24.5PBLSB", lines)
        Assert.Contains("Segue o expediente.", lines)
        Using document = UglyToad.PdfPig.PdfDocument.Open(InFolder("with.pdf"))
            ' Single() fails if the picture is missing or repeated, so exactly one image must
            ' appear in the whole document.
            Dim image = document.GetPages().SelectMany(Function(p) p.GetImages()).Single()
            ' Both ranges keep the 4:1 ratio, about 400 by 100, so the 1600 by 400 picture is
            ' shrunk to a quarter and not stretched.
            Assert.InRange(image.Bounds.Width, 400, 402)
            Assert.InRange(image.Bounds.Height, 99, 102)
        End Using
        ' Without the header, the very first text on page one is the mail's From line.
        Assert.StartsWith("De:", PageTexts(InFolder("without.pdf"))(0))
    End Sub

    <Fact>
    Public Sub Word_documents_of_each_kind_become_pdfs_and_an_unknown_format_gives_none()
        ' The inputs cover a docx, plain text, HTML with an entity, XML, RTF and a forwarded .eml.
        ' They all go through the single ConvertWordToPDF entry point.
        MakeDocx(InFolder("carta.docx"), "Carta precatória", "Segundo parágrafo")
        File.WriteAllText(InFolder("nota.txt"), "Nota de serviço")
        File.WriteAllText(InFolder("aviso.html"), "<html><body><p>Aviso &amp; informação</p></body></html>")
        File.WriteAllText(InFolder("dados.xml"), "<dados>Registo XML</dados>")
        File.WriteAllText(InFolder("texto.rtf"), "{\rtf1\ansi{\fonttbl{\f0 Arial;}}\f0 Texto RTF\par Segunda linha}")
        Dim message As New MimeMessage()
        message.From.Add(New MailboxAddress("GNR", "gnr@example.org"))
        message.Subject = "Reencaminhado"
        message.Body = New TextPart("plain") With {.Text = "Mensagem anexa"}
        message.WriteTo(InFolder("anexa.eml"))
        ' The .odt holds plain text only and its extension is the one the converter is expected to
        ' refuse.
        File.WriteAllText(InFolder("folha.odt"), "not supported")
        For Each name In {"carta.docx", "nota.txt", "aviso.html", "dados.xml", "texto.rtf", "anexa.eml", "folha.odt"}
            ' The output name is the input name plus ".pdf", so each result can be found by its
            ' source.
            Converting(Sub() ConverterWord.ConvertWordToPDF(InFolder(name), InFolder(name & ".pdf")))
        Next
        Assert.Contains("Segundo parágrafo", PageTexts(InFolder("carta.docx.pdf"))(0))
        Assert.Contains("Nota de serviço", PageTexts(InFolder("nota.txt.pdf"))(0))
        ' The HTML source has "&amp;", so finding a plain "&" shows the markup was rendered and
        ' not copied as text.
        Assert.Contains("Aviso & informação", PageTexts(InFolder("aviso.html.pdf"))(0))
        Assert.Contains("Registo XML", PageTexts(InFolder("dados.xml.pdf"))(0))
        Assert.Contains("Texto RTF", PageTexts(InFolder("texto.rtf.pdf"))(0))
        ' An .eml given to the Word converter is expected to come out with a subject line and its
        ' plain body.
        Assert.Contains("Assunto: Reencaminhado", PageTexts(InFolder("anexa.eml.pdf"))(0))
        Assert.Contains("Mensagem anexa", PageTexts(InFolder("anexa.eml.pdf"))(0))
        ' The unsupported format leaves no PDF, and Converting lets no other exception through, so
        ' the call must also not throw.
        Assert.False(File.Exists(InFolder("folha.odt.pdf")))
    End Sub

    <Fact>
    Public Sub Pictures_become_a_page_each()
        ' Each of the four formats is written, converted and checked in turn. Files are named by
        ' the format's lower-case name, such as "foto.png".
        For Each pictureFormat In {Imaging.ImageFormat.Png, Imaging.ImageFormat.Jpeg, Imaging.ImageFormat.Bmp, Imaging.ImageFormat.Gif}
            Dim picture = InFolder("foto." & pictureFormat.ToString().ToLower())
            File.WriteAllBytes(picture, MakePicture(300, 200, pictureFormat))
            Converting(Sub() ConverterImage.ConvertImageToPDF(picture, picture & ".pdf"))
            Using document = UglyToad.PdfPig.PdfDocument.Open(picture & ".pdf")
                Assert.Equal(1, document.NumberOfPages)
                Dim image = document.GetPage(1).GetImages().Single()
                ' The range brackets 225, which is 300 × 72 / 96. The 300-pixel picture therefore
                ' keeps its width when placed on the single page.
                Assert.InRange(image.Bounds.Width, 224, 226)
            End Using
        Next
    End Sub

    <Fact>
    Public Sub A_presentation_gives_a_page_per_slide_with_its_text()
        ' There are two slides: the first has two texts and the second has one, which gives the
        ' page count and per-page texts asserted below.
        MakePptx(InFolder("slides.pptx"), {"Auto de apreensão", "Objetos: 3"}, {"Fotografias"})
        Converting(Sub() ConverterPowerPoint.ConvertPowerPointToPDF(InFolder("slides.pptx"), InFolder("slides.pdf")))
        Dim pages = PageTexts(InFolder("slides.pdf"))
        Assert.Equal(2, pages.Count)
        Assert.Contains("Auto de apreensão", pages(0))
        Assert.Contains("Objetos: 3", pages(0))
        Assert.Contains("Fotografias", pages(1))
    End Sub

    <Fact>
    Public Sub A_workbook_prints_its_used_range_one_page_wide_landscape_when_wide()
        ' The workbook is fifteen columns wide, too wide for portrait. Its third row holds only a
        ' single empty cell, so the used range includes a blank row.
        Dim wide = Enumerable.Range(1, 15).Select(Function(c) $"Coluna {c}").ToArray()
        MakeXlsx(InFolder("largo.xlsx"), {wide, wide.Select(Function(c) "valor").ToArray(), New String() {Nothing}})
        ' The tall workbook has thirty rows of two columns: narrow, but long enough to span pages.
        MakeXlsx(InFolder("alto.xlsx"), Enumerable.Range(1, 30).Select(Function(r) New String() {$"Linha {r}", "x"}).ToArray())
        Converting(Sub() ConverterExcel.ConvertExcelToPDF(InFolder("largo.xlsx"), InFolder("largo.pdf"), True))
        Converting(Sub() ConverterExcel.ConvertExcelToPDF(InFolder("alto.xlsx"), InFolder("alto.pdf"), True))
        Using document = UglyToad.PdfPig.PdfDocument.Open(InFolder("largo.pdf"))
            Dim page = document.GetPage(1)
            Assert.Equal(1, document.NumberOfPages)
            Assert.True(page.Width > page.Height)
            ' A space is put before each "Coluna" and doubled spaces are collapsed, because the
            ' extracted text may run adjacent cells together.
            Assert.Contains("Coluna 15", page.Text.Replace("Coluna", " Coluna").Replace("  ", " "))
            ' No word may pass the right edge, so all fifteen columns fit one page across.
            Assert.True(page.GetWords().All(Function(w) w.BoundingBox.Right <= page.Width))
        End Using
        Using document = UglyToad.PdfPig.PdfDocument.Open(InFolder("alto.pdf"))
            Assert.True(document.GetPage(1).Height > document.GetPage(1).Width)
            ' The text of every page is joined before the search, because "Linha 30" may sit on a
            ' later page.
            Assert.Contains("Linha 30", String.Join(" ", document.GetPages().Select(Function(p) p.Text)).Replace("Linha", " Linha"))
        End Using
        Converting(Sub() ConverterExcel.ConvertExcelToPDF(InFolder("alto.xlsx"), InFolder("cabecalhos.pdf"), False))
        Using document = UglyToad.PdfPig.PdfDocument.Open(InFolder("cabecalhos.pdf"))
            Dim page = document.GetPage(1)
            ' Every word must lie at least 72 points from the top and bottom edges when the last
            ' argument is False.
            Assert.True(page.GetWords().All(Function(w) w.BoundingBox.Top <= page.Height - 72 AndAlso w.BoundingBox.Bottom >= 72))
        End Using
    End Sub

    <Fact>
    Public Sub A_despacho_is_made_from_the_template_signed_exported_and_cleaned_up()
        ' The template holds the title and two paragraphs of placeholders, which the manager is
        ' expected to replace.
        MakeDocx(InFolder("template.docx"), "DESPACHO", "{TEXT}", "{SIGNATURE}{DATE}")
        Dim manager As New TrnMagDocumentManager(folder, folder, New TrnMagLogger(folder))
        ' InitializeNewDocument must succeed before GetWorkingFilePath gives a file that exists.
        Assert.True(manager.InitializeNewDocument())
        Dim working = manager.GetWorkingFilePath()
        Assert.True(File.Exists(working))
        manager.AddTextToDocument("Registe e distribua.")
        ' These writes go to HKEY_LOCAL_MACHINE, so the test needs rights to create keys there.
        ' They set the last logged-on user, the SID and a profile path for that SID.
        Dim logonUI = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Authentication\LogonUI")
        logonUI.SetValue("LastLoggedOnUser", "MJ\ana.lopes")
        logonUI.SetValue("LastLoggedOnUserSID", "S-1-5-21-7-1001")
        Microsoft.Win32.Registry.LocalMachine.CreateSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion\ProfileList\S-1-5-21-7-1001").SetValue("ProfileImagePath", "C:\Users\Ana Lopes")
        ' The keys are removed in Finally so that a failed assertion does not leave them in the
        ' registry for later tests.
        Try
            Assert.True(manager.AddSignatureBlock())
        Finally
            Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\Microsoft\Windows\CurrentVersion\Authentication\LogonUI")
            Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\Microsoft\Windows NT\CurrentVersion\ProfileList\S-1-5-21-7-1001")
        End Try
        ' Conversion runs after the signature block is added, so the PDF must carry both the added
        ' text and the signature.
        Assert.True(manager.ConvertToPdf(InFolder("despacho.pdf")))
        Dim text = PageTexts(InFolder("despacho.pdf"))(0)
        Assert.Contains("DESPACHO", text)
        ' The "{TEXT}" placeholder must be gone once text has been added.
        Assert.DoesNotContain("{TEXT}", text)
        Assert.Contains("Registe e distribua.", text)
        Assert.Contains("Procurador(a) da República", text)
        ' The expected name is the last folder of the ProfileImagePath written above.
        Assert.Contains("Ana Lopes", text)
        Assert.Contains(Environment.UserName, text)
        ' The working .docx is opened as a zip to check that the added text was saved into
        ' word/document.xml and not only into the PDF.
        Using package = System.IO.Compression.ZipFile.OpenRead(working)
            Using reader As New StreamReader(package.GetEntry("word/document.xml").Open())
                Assert.Contains("Registe e distribua.", reader.ReadToEnd())
            End Using
        End Using
        ' CleanupWordObjects is expected to delete the working file as well.
        manager.CleanupWordObjects()
        Assert.False(File.Exists(working))
    End Sub
End Class
