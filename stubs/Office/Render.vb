' Shared by the Word, Excel and PowerPoint stand-ins: reading Office Open XML packages (ZIP files of
' XML) and writing PDF pages with the iText stand-in's drawing code.
Imports System.IO.Compression
Imports System.Text.RegularExpressions
Imports System.Xml.Linq
Imports iText.Kernel.Font
Imports iText.Kernel.Geom
Imports iText.Kernel.Pdf
Imports iText.Layout.Element

''' <summary>Text and pictures laid down the pages of one PDF, a new page when one is full.</summary>
Friend Class PageFlow
    Implements IDisposable
    Private Shared regularFont, boldFont As PdfFont
    Private ReadOnly pdf As PdfDocument
    Private ReadOnly margin As Single
    Private size As PageSize
    Private page As PdfPage
    Private cursor As Single

    Friend Sub New(pdfPath As String, size As PageSize, margin As Single)
        pdf = New PdfDocument(New PdfWriter(pdfPath))
        Me.size = size
        Me.margin = margin
    End Sub

    Friend ReadOnly Property Width As Single
        Get
            Return size.GetWidth() - 2 * margin
        End Get
    End Property

    Friend ReadOnly Property Document As PdfDocument
        Get
            Return pdf
        End Get
    End Property

    Friend Sub NewPage(Optional pageSize As PageSize = Nothing)
        If pageSize IsNot Nothing Then size = pageSize
        page = pdf.NewPage(size)
        cursor = size.GetHeight() - margin
    End Sub

    Private Shared Function Styled(text As String, bold As Boolean, fontSize As Single, centred As Boolean) As Paragraph
        If regularFont Is Nothing Then
            regularFont = PdfFontFactory.CreateFont("Helvetica")
            boldFont = PdfFontFactory.CreateFont("Helvetica-Bold")
        End If
        Return New Paragraph(text).SetFont(If(bold, boldFont, regularFont)).SetFontSize(fontSize).
            SetTextAlignment(If(centred, iText.Layout.Properties.TextAlignment.CENTER, iText.Layout.Properties.TextAlignment.LEFT))
    End Function

    Private Sub Room(height As Single)
        If page Is Nothing OrElse cursor - height < margin Then NewPage()
    End Sub

    ''' <summary>A paragraph, wrapped to the page width.</summary>
    Friend Sub Text(content As String, Optional bold As Boolean = False, Optional fontSize As Single = 11, Optional centred As Boolean = False)
        For Each line In Styled(content, bold, fontSize, centred).Lines(Width)
            Room(fontSize * 1.2F)
            cursor -= Styled(line, bold, fontSize, centred).Draw(page, margin, cursor, Width)
        Next
    End Sub

    ''' <summary>Lines in a bordered box across the page; the first titleLines bold and centred.</summary>
    Friend Sub Box(lines As IEnumerable(Of String), titleLines As Integer, fontSize As Single)
        Dim paragraphs = lines.Select(Function(l, i) Styled(l, i < titleLines, fontSize, i < titleLines)).ToList()
        Dim height = paragraphs.Sum(Function(p) p.Height(Width - 8)) + 8
        Room(height)
        page.Builder.DrawRectangle(New UglyToad.PdfPig.Core.PdfPoint(margin, cursor - height), Width, height, 1.5, False)
        Dim top = cursor - 4
        For Each paragraph In paragraphs
            top -= paragraph.Draw(page, margin + 4, top, Width - 8)
        Next
        cursor -= height + 12
    End Sub

    ''' <summary>A picture at the given size in points, kept within the page.</summary>
    Friend Sub Picture(image As Byte(), pictureWidth As Single, pictureHeight As Single)
        Dim scale = Math.Min(1, Math.Min(Width / pictureWidth, (size.GetHeight() - 2 * margin) / pictureHeight))
        pictureWidth *= scale : pictureHeight *= scale
        Room(pictureHeight)
        Dim area As New UglyToad.PdfPig.Core.PdfRectangle(margin, cursor - pictureHeight, margin + pictureWidth, cursor)
        If image.Length > 2 AndAlso image(0) = &HFF AndAlso image(1) = &HD8 Then
            page.Builder.AddJpeg(image, area)
        Else
            page.Builder.AddPng(OfficeFiles.AsPng(image), area)
        End If
        cursor -= pictureHeight + 6
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If page Is Nothing Then NewPage()
        pdf.Close()
    End Sub
End Class

Friend Module OfficeFiles
    Friend ReadOnly WordML As XNamespace = "http://schemas.openxmlformats.org/wordprocessingml/2006/main"
    Friend ReadOnly DrawingML As XNamespace = "http://schemas.openxmlformats.org/drawingml/2006/main"
    Friend ReadOnly PresentationML As XNamespace = "http://schemas.openxmlformats.org/presentationml/2006/main"
    Friend ReadOnly RelationshipsML As XNamespace = "http://schemas.openxmlformats.org/officeDocument/2006/relationships"
    Friend ReadOnly PackageRelationships As XNamespace = "http://schemas.openxmlformats.org/package/2006/relationships"

    ''' <summary>An XML part of a package, or Nothing when it has none of that name.</summary>
    Friend Function XmlPart(package As ZipArchive, name As String) As XDocument
        Dim entry = package.GetEntry(name)
        If entry Is Nothing Then Return Nothing
        Using stream = entry.Open()
            Return XDocument.Load(stream)
        End Using
    End Function

    Friend Function Bytes(entry As ZipArchiveEntry) As Byte()
        Using stream = entry.Open(), copy As New MemoryStream()
            stream.CopyTo(copy)
            Return copy.ToArray()
        End Using
    End Function

    ''' <summary>The targets of a part's relationships by id, relative to the package root.</summary>
    Friend Function Relationships(package As ZipArchive, folder As String, relsName As String) As Dictionary(Of String, String)
        Dim rels = XmlPart(package, relsName)
        If rels Is Nothing Then Return New Dictionary(Of String, String)
        Return rels.Root.Elements(PackageRelationships + "Relationship").ToDictionary(
            Function(e) e.Attribute("Id").Value, Function(e) folder & e.Attribute("Target").Value.TrimStart("/"c))
    End Function

    Friend Function HtmlToText(html As String) As String
        Dim text = Regex.Replace(html, "<(script|style|head)[^>]*>.*?</\1>", "", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
        text = Regex.Replace(text, "<(br|/p|/div|/tr|/li|hr|/h\d)[^>]*>", vbLf, RegexOptions.IgnoreCase)
        text = Regex.Replace(text, "<[^>]+>", "")
        text = Web.HttpUtility.HtmlDecode(text).Replace(ChrW(160), " "c)
        Return String.Join(vbLf, text.Replace(vbCr, "").Split(ChrW(10)).Select(Function(l) l.Trim()).Where(Function(l) l <> ""))
    End Function

    Friend Function RtfToText(rtf As String) As String
        Dim text = Regex.Replace(rtf, "\{\\\*[^{}]*\}|\{\\(fonttbl|colortbl|stylesheet|info)[^{}]*(\{[^{}]*\}[^{}]*)*\}", "")
        text = Regex.Replace(text, "\\par[d]?\b ?", vbLf)
        ' Each \'hh escape becomes the character whose code point is hh. This matches the RTF
        ' document's ANSI code page only for Latin-1, so bytes 80 to 9F under Windows-1252 give
        ' other characters here than in Word.
        text = Regex.Replace(text, "\\'([0-9a-fA-F]{2})", Function(m) ChrW(Convert.ToInt32(m.Groups(1).Value, 16)).ToString())
        text = Regex.Replace(text, "\\[a-zA-Z]+-?\d* ?|[{}]", "")
        Return text.Trim()
    End Function

    Friend Function AsPng(image As Byte()) As Byte()
        If image.Length > 4 AndAlso image(0) = &H89 AndAlso image(1) = &H50 Then Return image
        Using source As New MemoryStream(image), picture = Drawing.Image.FromStream(source), png As New MemoryStream()
            picture.Save(png, Drawing.Imaging.ImageFormat.Png)
            Return png.ToArray()
        End Using
    End Function

    ''' <summary>A picture's size in points, from its pixels and resolution.</summary>
    Friend Function PictureSize(image As Byte()) As (Single, Single)
        Using source As New MemoryStream(image), picture = Drawing.Image.FromStream(source)
            Dim dpiX = If(picture.HorizontalResolution > 0, picture.HorizontalResolution, 96)
            Dim dpiY = If(picture.VerticalResolution > 0, picture.VerticalResolution, 96)
            Return (picture.Width * 72 / dpiX, picture.Height * 72 / dpiY)
        End Using
    End Function
End Module
