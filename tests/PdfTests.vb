Imports DrataRel
Imports UglyToad.PdfPig
Imports UglyToad.PdfPig.Outline

''' <summary>The PDF work of the export, through the project's classes and the iText stand-in.</summary>
Public Class PdfTests
    ''' <summary>
    ''' Each test instance writes into its own new temp folder, so file names such as "a.pdf" never
    ''' clash between tests.
    ''' </summary>
    Private ReadOnly folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "pdf_" & Guid.NewGuid().ToString("N"))).FullName

    Private Function Write(name As String, bytes As Byte()) As String
        Dim filePath = Path.Combine(folder, name)
        File.WriteAllBytes(filePath, bytes)
        Return filePath
    End Function

    ''' <summary>
    ''' The plain source is kept as "plain_" plus the name, and the encrypted copy takes the name
    ''' itself.
    ''' </summary>
    Private Function Encrypted(name As String) As String
        Dim plain = Write("plain_" & name, MakePdf("Confidencial"))
        Dim target = Path.Combine(folder, name)
        ' This needs qpdf on the PATH. The empty user password lets the file open without a
        ' prompt, while it still uses 256-bit encryption. The exit code is not checked.
        Using qpdf = Process.Start(New ProcessStartInfo("qpdf", $"--encrypt """" owner 256 -- ""{plain}"" ""{target}""") With {.UseShellExecute = False})
            qpdf.WaitForExit()
        End Using
        Return target
    End Function

    <Fact>
    Public Sub Merge_keeps_every_page_in_order_with_a_bookmark_per_file_and_skips_an_unreadable_one()
        ' There are three pages, then a file that is not a PDF, then two pages. The expected order
        ' and bookmarks follow from these counts.
        Dim first = Write("a.pdf", MakePdf("A1", "A2", "A3"))
        Dim broken = Write("b.pdf", Text.Encoding.ASCII.GetBytes("not a pdf"))
        Dim second = Write("c.pdf", MakePdf("C1", "C2"))
        Dim merged = Path.Combine(folder, "merged.pdf")
        ' The FileProcessor arguments are Nothing because merging needs neither of them.
        Call New FileProcessor(Nothing, Nothing).MergeWithIText7({first, broken, second}, merged)

        Assert.Equal({"A1", "A2", "A3", "C1", "C2"}, PageTexts(merged))
        Using document = PdfDocument.Open(merged)
            Dim bookmarks As Bookmarks = Nothing
            Assert.True(document.TryGetBookmarks(bookmarks))
            Dim nodes = bookmarks.GetNodes().Cast(Of DocumentBookmarkNode).ToList()
            ' Titles are the file names without extension, and the broken file gets no bookmark.
            Assert.Equal({"a", "c"}, nodes.Select(Function(n) n.Title))
            ' "c" starts on page 4 because the three pages of "a" come first and the skipped file
            ' adds none.
            Assert.Equal({1, 4}, nodes.Select(Function(n) n.PageNumber))
        End Using
    End Sub

    <Fact>
    Public Sub Protection_check_tells_plain_from_encrypted_and_damaged_files()
        Dim processor As New FileProcessor(Nothing, Nothing)
        Assert.False(processor.IsProtectedPDF(Write("plain.pdf", MakePdf("Texto"))))
        Assert.True(processor.IsProtectedPDF(Encrypted("locked.pdf")))
        ' A file cut to its first 200 bytes cannot be read. The check reports it as protected, so
        ' it is not handled as an ordinary PDF.
        Assert.True(processor.IsProtectedPDF(Write("damaged.pdf", MakePdf("Texto").Take(200).ToArray())))
    End Sub

    <Fact>
    Public Sub Despacho_merge_puts_the_despacho_pages_before_the_original()
        Dim manager As New TrnMagDocumentManager(folder, folder, New TrnMagLogger(folder))
        ' The despacho file is passed first and the original second, and the pages come out in
        ' that order.
        Dim merged = manager.MergePdfFiles(Write("despacho.pdf", MakePdf("Despacho")), Write("original.pdf", MakePdf("Original 1", "Original 2")))
        ' The result is named "Merged_" plus the despacho file name and is placed in the manager's
        ' folder.
        Assert.Equal(Path.Combine(folder, "Merged_despacho.pdf"), merged)
        Assert.Equal({"Despacho", "Original 1", "Original 2"}, PageTexts(merged))
    End Sub

    <Fact>
    Public Sub Text_is_extracted_from_every_page_and_a_non_pdf_raises_the_iText_error()
        ' The two texts are on separate pages, so both must appear to show that every page is
        ' read.
        Dim text = PDFProcessor.ExtractTextFromPDF(Write("auto.pdf", MakePdf("Auto de noticia", "NUIPC 1234/24.5PBLSB")))
        Assert.Contains("Auto de noticia", text)
        Assert.Contains("NUIPC 1234/24.5PBLSB", text)
        ' The call is expected to let iText's IOException escape rather than catch it.
        Assert.Throws(Of iText.IO.Exceptions.IOException)(Sub() PDFProcessor.ExtractTextFromPDF(Write("note.pdf", System.Text.Encoding.ASCII.GetBytes("hello"))))
    End Sub

    <Fact>
    Public Sub Digitalization_header_is_stamped_centred_at_the_top_of_page_one()
        ' The scan is built by hand rather than with MakePdf so that "Topo" can sit at y 825, near
        ' the top edge where the header goes.
        Dim builder As New UglyToad.PdfPig.Writer.PdfDocumentBuilder()
        Dim font = builder.AddStandard14Font(UglyToad.PdfPig.Fonts.Standard14Fonts.Standard14Font.Helvetica)
        builder.AddPage(Content.PageSize.A4).AddText("Topo", 12, New UglyToad.PdfPig.Core.PdfPoint(60, 825), font)
        builder.AddPage(Content.PageSize.A4).AddText("Pagina dois", 12, New UglyToad.PdfPig.Core.PdfPoint(60, 700), font)
        Dim scan = Write("scan.pdf", builder.Build())
        Dim stamped = Path.Combine(folder, "stamped.pdf")
        ' GetUninitializedObject skips the constructor, which takes a form elsewhere. Only the
        ' fields set below have values.
        Dim header = DirectCast(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(HeaderInfo)), HeaderInfo)
        header.UnidadeOrganica = "DIAP Loures"
        header.Magistrado = "Dra. Ana"
        ' The value is given in lower case. The expected line shows "1234/24.5PBLSB", so the
        ' header upper-cases it.
        header.ResultDetails1 = "1234/24.5pblsb"
        header.HeaderText = "123456789"
        header.DigiType = "Existe Suporte Fisico"
        ConverterEmail.AddHeaderToExistingPDF(scan, stamped, header)

        Using document = PdfDocument.Open(stamped)
            Assert.Equal(2, document.NumberOfPages)
            Dim page = document.GetPage(1)
            Dim expected = $"Data: {DateTime.Now:dd-MM-yyyy} - DIAP Loures - Magistrado: Dra. Ana - NUIPC: 1234/24.5PBLSB - Referência: 123456789"
            ' Words whose bottom lies in the top 50 points are grouped by rounded baseline. The
            ' highest line comes first.
            Dim lines = page.GetWords().Where(Function(w) w.BoundingBox.Bottom > page.Height - 50).
                GroupBy(Function(w) Math.Round(w.BoundingBox.Bottom)).OrderByDescending(Function(g) g.Key).ToList()
            Assert.Equal(2, lines.Count)
            Assert.Equal(expected, String.Join(" ", lines(0).Select(Function(w) w.Text)))
            Assert.Equal("Existe Suporte Fisico", String.Join(" ", lines(1).Select(Function(w) w.Text)))
            Dim left = lines(0).Min(Function(w) w.BoundingBox.Left)
            Dim right = lines(0).Max(Function(w) w.BoundingBox.Right)
            ' Left plus right equals the page width only when the margins on both sides match. So
            ' the line is centred, within 4 points.
            Assert.InRange(left + right, page.Width - 4, page.Width + 4)
            Assert.True(lines(0).All(Function(w) Math.Abs(w.Letters(0).PointSize - 8) < 0.1))
            ' "Topo" was drawn at y 825 and is now found near 775. Page one's own content is moved
            ' down 50 points to make room for the header.
            Assert.InRange(page.GetWords().Single(Function(w) w.Text = "Topo").BoundingBox.Bottom, 774, 776)
            ' Page two keeps only its own text, so the header is stamped on page one alone.
            Assert.Equal("Pagina dois", document.GetPage(2).Text)
        End Using
    End Sub

    <Fact>
    Public Sub Csv_becomes_a_landscape_table_with_the_header_repeated_on_each_page()
        ' The header uses ";" as the separator and has three columns.
        Dim lines As New List(Of String) From {"Nome;Descrição;Valor"}
        For i = 1 To 60
            ' Each row carries thirty repeats of a word in its middle cell, so cells wrap and
            ' sixty rows span several pages.
            lines.Add($"Linha {i};Notificação de {i} {String.Join(" ", Enumerable.Repeat("palavra", 30))};{i * 10}")
        Next
        Dim csv = Path.Combine(folder, "dados.csv")
        ' UTF8Encoding(True) writes a byte order mark. The header check below shows it does not
        ' end up in the first cell's text.
        File.WriteAllLines(csv, lines, New Text.UTF8Encoding(True))
        Dim pdf = Path.Combine(folder, "dados.pdf")
        ConverterCsv.ConvertCsvToPdf(csv, pdf)

        Using document = PdfDocument.Open(pdf)
            Assert.True(document.NumberOfPages > 1)
            For Each page In document.GetPages()
                Assert.True(page.Width > page.Height)
                Dim topEdge = page.GetWords().Max(Function(w) w.BoundingBox.Top)
                ' The header row is taken as every word within 3 points of the page's topmost
                ' word. It must be found on each page, not only the first.
                Dim header = page.GetWords().Where(Function(w) w.BoundingBox.Top > topEdge - 3).ToList()
                Assert.Equal({"Nome", "Descrição", "Valor"}, header.OrderBy(Function(w) w.BoundingBox.Left).Select(Function(w) w.Text))
                Assert.All(header, Sub(w) Assert.Contains("Bold", w.Letters(0).FontName))
                ' Every word ends at least 19 points inside the right edge, so no column runs off
                ' the landscape page.
                Assert.True(page.GetWords().All(Function(w) w.BoundingBox.Right <= page.Width - 19))
            Next
            Dim all = String.Join(" ", document.GetPages().Select(Function(p) p.Text))
            Assert.Contains("Notificação", all)
            ' Spaces are removed before the search because extraction may split or join "Linha 60"
            ' differently.
            Assert.Contains("Linha60", all.Replace(" ", ""))
        End Using

        File.WriteAllLines(csv, {"Nome;Valor"})
        ConverterCsv.ConvertCsvToPdf(csv, pdf)
        ' A file with only a header line still gives one page, holding just that header.
        Assert.Equal("NomeValor", PageTexts(pdf).Single().Replace(" ", ""))
        ' A missing input must throw. The test does not fix the exception type.
        Assert.ThrowsAny(Of Exception)(Sub() ConverterCsv.ConvertCsvToPdf(Path.Combine(folder, "falta.csv"), Path.Combine(folder, "falta.pdf")))
    End Sub
End Class
