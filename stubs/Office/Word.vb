' Stand-in for Microsoft.Office.Interop.Word: no Word runs here. A document is its body text, the
' text of its first-page header and its pictures; the members DrataRel calls work on that.
Imports System.IO.Compression
Imports System.Runtime.InteropServices
Imports System.Xml.Linq
Imports Microsoft.Office.Core

Namespace Microsoft.Office.Interop.Word
    ''' <summary>
    ''' Models a Word document as plain text, header text and picture bytes. Documents.Open builds
    ''' it from a file, Find edits the text of a range, and ExportAsFixedFormat or SaveAs2 write it
    ''' out. Fonts, borders, paddings and fit settings are stored but never applied, unlike Word,
    ''' which applies them.
    ''' </summary>
    Public Enum WdExportFormat
        wdExportFormatPDF = 17
    End Enum
    Public Enum WdSaveFormat
        wdFormatDocumentDefault = 16
        wdFormatPDF = 17
    End Enum
    Public Enum WdSaveOptions
        wdDoNotSaveChanges = 0
    End Enum
    Public Enum WdInlineShapeType
        wdInlineShapeLinkedPicture = 4
        wdInlineShapePicture = 3
    End Enum
    Public Enum WdHeaderFooterIndex
        wdHeaderFooterPrimary = 1
        wdHeaderFooterFirstPage = 2
    End Enum
    Public Enum WdLineStyle
        wdLineStyleSingle = 1
    End Enum
    Public Enum WdLineWidth
        wdLineWidth150pt = 12
    End Enum
    Public Enum WdRulerStyle
        wdAdjustNone = 0
    End Enum
    Public Enum WdAutoFitBehavior
        wdAutoFitFixed = 0
    End Enum
    Public Enum WdParagraphAlignment
        wdAlignParagraphLeft = 0
        wdAlignParagraphCenter = 1
    End Enum
    Public Enum WdColor
        wdColorBlack = 0
    End Enum
    Public Enum WdLineSpacing
        wdLineSpaceSingle = 0
    End Enum
    Public Enum WdFindWrap
        wdFindContinue = 1
    End Enum
    Public Enum WdReplace
        wdReplaceAll = 2
    End Enum

    Public Class Application
        Public Property Visible As Boolean
        Public ReadOnly Property Documents As New Documents()
        Public ReadOnly Property Hwnd As Integer = 0

        Public ReadOnly Property Application As Application
            Get
                Return Me
            End Get
        End Property

        ''' <summary>
        ''' Does nothing, unlike Word, which ends its own process.
        ''' </summary>
        Public Sub Quit()
        End Sub
    End Class

    Public Class Documents
        Public Function Open(FileName As String) As Document
            Return Document.Load(FileName)
        End Function

        Public Function Add() As Document
            Return New Document(Nothing)
        End Function
    End Class

    Public Class Document
        Friend ReadOnly FilePath As String
        Public ReadOnly Property Content As New Range()
        Public ReadOnly Property PageSetup As New PageSetup()
        Public ReadOnly Property InlineShapes As New InlineShapes()
        Public ReadOnly Property Shapes As Shapes
        Private ReadOnly sectionList As New List(Of Section) From {New Section()}

        Friend Sub New(filePath As String)
            Me.FilePath = filePath
            Shapes = New Shapes(InlineShapes)
        End Sub

        ''' <summary>
        ''' Only one section ever exists, so any index other than 1 throws, whereas a real document
        ''' may have several sections.
        ''' </summary>
        Public ReadOnly Property Sections(index As Integer) As Section
            Get
                Return sectionList(index - 1)
            End Get
        End Property

        Friend Shared Function Load(fileName As String) As Document
            If Not File.Exists(fileName) Then Throw New FileNotFoundException($"Word could not find the file {fileName}", fileName)
            Dim document As New Document(fileName)
            Select Case Path.GetExtension(fileName).ToLowerInvariant()
                ' Text comes only from w:t and w:tab elements, so breaks, fields and symbols are
                ' dropped. Paragraphs are joined with vbCr and, unlike Word, no final paragraph
                ' mark ends the text.
                Case ".docx", ".docm", ".dotx", ".dotm"
                    Using package = ZipFile.OpenRead(fileName)
                        Dim body = OfficeFiles.XmlPart(package, "word/document.xml")
                        document.Content.Text = String.Join(vbCr, body.Descendants(OfficeFiles.WordML + "p").
                            Select(Function(p) String.Concat(p.Descendants().Where(Function(e) e.Name = OfficeFiles.WordML + "t" OrElse e.Name = OfficeFiles.WordML + "tab").
                                Select(Function(e) If(e.Name = OfficeFiles.WordML + "tab", vbTab, e.Value)))))
                        For Each mediaEntry In package.Entries.Where(Function(e) e.FullName.StartsWith("word/media/"))
                            document.InlineShapes.Add(OfficeFiles.Bytes(mediaEntry))
                        Next
                    End Using
                Case ".html", ".htm"
                    document.Content.Text = OfficeFiles.HtmlToText(File.ReadAllText(fileName))
                Case ".txt", ".xml"
                    document.Content.Text = File.ReadAllText(fileName)
                Case ".rtf"
                    document.Content.Text = OfficeFiles.RtfToText(File.ReadAllText(fileName))
                Case ".eml", ".mht", ".mhtml"
                    document.LoadMime(fileName, Path.GetExtension(fileName).ToLowerInvariant() = ".eml")
                ' Word opens other formats such as .doc or .odt. Here they throw unless one of the
                ' first 20 lines starts with a MIME-Version header.
                Case Else
                    ' A file of MIME headers (a saved mail under another name) opens as mail too.
                    Dim start = File.ReadLines(fileName).Take(20).ToList()
                    If Not start.Any(Function(l) l.StartsWith("MIME-Version:", StringComparison.OrdinalIgnoreCase)) Then
                        Throw New COMException($"Word cannot open {fileName}: the file format is not supported by this stand-in.")
                    End If
                    document.LoadMime(fileName, False)
            End Select
            Return document
        End Function

        ''' <summary>The mail's text (HTML made plain) and its pictures; a raw .eml also shows its headers.</summary>
        Private Sub LoadMime(fileName As String, withHeaders As Boolean)
            Dim message = MimeKit.MimeMessage.Load(fileName)
            Dim text = If(message.HtmlBody IsNot Nothing, OfficeFiles.HtmlToText(message.HtmlBody), If(message.TextBody, ""))
            If withHeaders Then
                text = $"De: {message.From}{vbCr}Para: {message.To}{vbCr}Assunto: {message.Subject}{vbCr}Data: {message.Date:yyyy-MM-dd HH:mm:ss}{vbCr}{text}"
            End If
            Content.Text = text
            For Each image In message.BodyParts.OfType(Of MimeKit.MimePart).Where(Function(part) part.ContentType.MediaType = "image")
                Using data As New MemoryStream()
                    image.Content.DecodeTo(data)
                    InlineShapes.Add(data.ToArray())
                End Using
            Next
        End Sub

        ''' <summary>
        ''' The first-page header (its table as a bordered box, the first two lines as titles), the
        ''' body text and the pictures, on pages of the document's size and margins.
        ''' </summary>
        Public Sub ExportAsFixedFormat(OutputFileName As String, ExportFormat As WdExportFormat)
            Using flow As New PageFlow(OutputFileName, New iText.Kernel.Geom.PageSize(PageSetup.PageWidth, PageSetup.PageHeight), PageSetup.LeftMargin)
                Dim header = sectionList(0).FirstPageHeader()
                If header IsNot Nothing Then
                    For Each table In header.Range.Tables.Items
                        flow.Box(New Paragraphs(table.Text()).Items.Select(Function(p) p.Range.Text), 2, 10)
                    Next
                    If header.Range.Text <> "" Then flow.Text(header.Range.Text)
                End If
                For Each paragraph In New Paragraphs(Content.Text).Items
                    flow.Text(paragraph.Range.Text)
                Next
                For Each picture In InlineShapes.Items
                    flow.Picture(picture.Image, picture.Width, picture.Height)
                Next
            End Using
        End Sub

        ''' <summary>
        ''' Any FileFormat other than wdFormatPDF, including none, writes a .docx package whatever
        ''' the file name says.
        ''' </summary>
        Public Sub SaveAs2(FileName As String, Optional FileFormat As Object = Nothing)
            If FileFormat IsNot Nothing AndAlso CInt(FileFormat) = WdSaveFormat.wdFormatPDF Then
                ExportAsFixedFormat(FileName, WdExportFormat.wdExportFormatPDF)
            Else
                WriteDocx(FileName)
            End If
        End Sub

        Public Sub Save()
            If FilePath Is Nothing Then Throw New COMException("The document has never been saved: use SaveAs2.")
            WriteDocx(FilePath)
        End Sub

        ''' <summary>Writes the body text as the package's document part, one paragraph a line.</summary>
        Private Sub WriteDocx(target As String)
            Dim body As New XElement(OfficeFiles.WordML + "body",
                New Paragraphs(Content.Text).Items.Select(Function(p) New XElement(OfficeFiles.WordML + "p",
                    New XElement(OfficeFiles.WordML + "r", New XElement(OfficeFiles.WordML + "t", New XAttribute(XNamespace.Xml + "space", "preserve"), p.Range.Text)))))
            Dim xml As New XDocument(New XElement(OfficeFiles.WordML + "document", New XAttribute(XNamespace.Xmlns + "w", OfficeFiles.WordML.NamespaceName), body))
            Dim parts As New Dictionary(Of String, Byte())
            If FilePath IsNot Nothing AndAlso File.Exists(FilePath) Then
                Using package = ZipFile.OpenRead(FilePath)
                    For Each entry In package.Entries
                        parts(entry.FullName) = OfficeFiles.Bytes(entry)
                    Next
                End Using
            Else
                parts("[Content_Types].xml") = Text.Encoding.UTF8.GetBytes("<?xml version=""1.0"" encoding=""UTF-8""?><Types xmlns=""http://schemas.openxmlformats.org/package/2006/content-types""><Default Extension=""rels"" ContentType=""application/vnd.openxmlformats-package.relationships+xml""/><Default Extension=""xml"" ContentType=""application/xml""/><Override PartName=""/word/document.xml"" ContentType=""application/vnd.openxmlformats-officedocument.wordprocessingml.document.main+xml""/></Types>")
                parts("_rels/.rels") = Text.Encoding.UTF8.GetBytes("<?xml version=""1.0"" encoding=""UTF-8""?><Relationships xmlns=""http://schemas.openxmlformats.org/package/2006/relationships""><Relationship Id=""rId1"" Type=""http://schemas.openxmlformats.org/officeDocument/2006/relationships/officeDocument"" Target=""word/document.xml""/></Relationships>")
            End If
            parts("word/document.xml") = Text.Encoding.UTF8.GetBytes(xml.ToString())
            Using output = File.Create(target), package As New ZipArchive(output, ZipArchiveMode.Create)
                For Each item In parts
                    Using stream = package.CreateEntry(item.Key).Open()
                        stream.Write(item.Value, 0, item.Value.Length)
                    End Using
                Next
            End Using
        End Sub

        ''' <summary>
        ''' Does nothing and ignores SaveChanges, unlike Word, which closes the document and saves
        ''' it when asked.
        ''' </summary>
        Public Sub Close(Optional SaveChanges As Object = Nothing)
        End Sub
    End Class

    Public Class PageSetup
        Public Property PageWidth As Single = 595.3F
        Public Property PageHeight As Single = 841.9F
        Public Property TopMargin As Single = 72
        Public Property BottomMargin As Single = 72
        Public Property LeftMargin As Single = 72
        Public Property RightMargin As Single = 72
        Public Property Gutter As Single = 0
        Public Property DifferentFirstPageHeaderFooter As Boolean
    End Class

    Public Class Section
        Public ReadOnly Property PageSetup As New PageSetup()
        Private ReadOnly headerFooters As New Dictionary(Of WdHeaderFooterIndex, HeaderFooter)

        Public ReadOnly Property Headers(index As WdHeaderFooterIndex) As HeaderFooter
            Get
                If Not headerFooters.ContainsKey(index) Then headerFooters(index) = New HeaderFooter()
                Return headerFooters(index)
            End Get
        End Property

        Friend Function FirstPageHeader() As HeaderFooter
            Dim header As HeaderFooter = Nothing
            headerFooters.TryGetValue(WdHeaderFooterIndex.wdHeaderFooterFirstPage, header)
            Return header
        End Function
    End Class

    Public Class HeaderFooter
        Public ReadOnly Property Range As New Range()
    End Class

    ''' <summary>A stretch of text. Formatting set on it is kept but not drawn.</summary>
    Public Class Range
        Public Property Text As String = ""
        Public ReadOnly Property Tables As Tables
        Public ReadOnly Property Font As New Font()
        Public ReadOnly Property ParagraphFormat As New ParagraphFormat()
        Public ReadOnly Property Find As Find

        Public Sub New()
            Tables = New Tables(Me)
            Find = New Find(Me)
        End Sub

        Public Sub Delete()
            Text = ""
            Tables.Items.Clear()
        End Sub

        Public ReadOnly Property Paragraphs As Paragraphs
            Get
                Return New Paragraphs(Text)
            End Get
        End Property
    End Class

    Public Class Font
        Public Property Name As String
        Public Property Size As Single
        Public Property Bold As Integer
        Public Property Italic As Integer
        Public Property Color As WdColor
    End Class

    Public Class ParagraphFormat
        Public Property SpaceAfter As Single
        Public Property LineSpacingRule As WdLineSpacing
    End Class

    Public Class Paragraphs
        Friend ReadOnly Items As List(Of Paragraph)

        ''' <summary>
        ''' Each paragraph is a copy cut from the text when the call is made, so changing it leaves
        ''' its source unchanged. Unlike Word, no paragraph's text ends with vbCr.
        ''' </summary>
        Friend Sub New(text As String)
            items = text.Replace(vbCrLf, vbCr).Replace(vbLf, vbCr).TrimEnd(ChrW(13)).Split(ChrW(13)).
                Select(Function(t) New Paragraph(t)).ToList()
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As Paragraph
            Get
                Return items(index - 1)
            End Get
        End Property
    End Class

    Public Class Paragraph
        Public ReadOnly Property Range As New Range()
        Public Property Alignment As WdParagraphAlignment
        Public Property SpaceAfter As Single
        Public Property SpaceBefore As Single

        Friend Sub New(text As String)
            Range.Text = text
        End Sub
    End Class

    Public Class Find
        Private ReadOnly owner As Range
        Public Property Text As String
        Public ReadOnly Property Replacement As New Replacement()
        Public Property Forward As Boolean
        Public Property Wrap As WdFindWrap
        Public Property Format As Boolean
        Public Property MatchCase As Boolean
        Public Property MatchWholeWord As Boolean
        Public Property MatchWildcards As Boolean
        Public Property MatchSoundsLike As Boolean
        Public Property MatchAllWordForms As Boolean

        Friend Sub New(owner As Range)
            Me.owner = owner
        End Sub

        ''' <summary>Literal search; with wdReplaceAll every occurrence in the range is replaced.</summary>
        Public Function Execute(Optional Replace As WdReplace = 0) As Boolean
            Dim comparison = If(MatchCase, StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase)
            Dim found = owner.Text.IndexOf(Text, comparison) >= 0
            If found AndAlso Replace = WdReplace.wdReplaceAll Then
                Dim result As New Text.StringBuilder()
                Dim start = 0
                Dim index = owner.Text.IndexOf(Text, comparison)
                While index >= 0
                    result.Append(owner.Text, start, index - start).Append(Replacement.Text)
                    start = index + Text.Length
                    index = owner.Text.IndexOf(Text, start, comparison)
                End While
                owner.Text = result.Append(owner.Text.Substring(start)).ToString()
            End If
            Return found
        End Function
    End Class

    Public Class Replacement
        Public Property Text As String = ""
    End Class

    Public Class Tables
        Private ReadOnly owner As Range
        Friend ReadOnly Items As New List(Of Table)

        Friend Sub New(owner As Range)
            Me.owner = owner
        End Sub

        Public Function Add(Range As Range, NumRows As Integer, NumColumns As Integer) As Table
            Dim table As New Table(NumRows, NumColumns)
            Range.Tables.Items.Add(table)
            Return table
        End Function
    End Class

    Public Class Table
        Private ReadOnly cells As Cell(,)
        Public ReadOnly Property Borders As New Borders()
        Public ReadOnly Property Rows As New Rows()
        Public Property PreferredWidth As Single
        Public Property AllowAutoFit As Boolean

        Friend Sub New(rowCount As Integer, columnCount As Integer)
            ReDim cells(rowCount - 1, columnCount - 1)
            For r = 0 To rowCount - 1
                For c = 0 To columnCount - 1
                    cells(r, c) = New Cell()
                Next
            Next
        End Sub

        Public Function Cell(Row As Integer, Column As Integer) As Cell
            Return cells(Row - 1, Column - 1)
        End Function

        ''' <summary>
        ''' Does nothing, whereas Word resizes the table.
        ''' </summary>
        Public Sub AutoFitBehavior(Behavior As WdAutoFitBehavior)
        End Sub

        Friend Function Text() As String
            Return String.Join(vbCr, cells.Cast(Of Cell).Select(Function(c) c.Range.Text))
        End Function
    End Class

    Public Class Borders
        Public Property Enable As Boolean
        Public Property OutsideLineStyle As WdLineStyle
        Public Property OutsideLineWidth As WdLineWidth
    End Class

    Public Class Rows
        ''' <summary>
        ''' Does nothing, whereas Word indents the rows.
        ''' </summary>
        Public Sub SetLeftIndent(LeftIndent As Single, RulerStyle As WdRulerStyle)
        End Sub
    End Class

    Public Class Cell
        Public ReadOnly Property Range As New Range()
        Public Property TopPadding As Single
        Public Property BottomPadding As Single
        Public Property LeftPadding As Single
        Public Property RightPadding As Single
    End Class

    Public Class InlineShapes
        Friend ReadOnly Items As New List(Of InlineShape)

        ''' <summary>A picture at its own size, from its pixels and resolution.</summary>
        Friend Function Add(image As Byte()) As InlineShape
            Dim size = OfficeFiles.PictureSize(image)
            Dim picture As New InlineShape(image, size.Item1, size.Item2)
            Items.Add(picture)
            Return picture
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As InlineShape
            Get
                Return Items(index - 1)
            End Get
        End Property
    End Class

    ''' <summary>A picture; Width and Height are in points. With LockAspectRatio on, setting one scales the other.</summary>
    Public Class InlineShape
        Friend ReadOnly Image As Byte()
        Private _width, _height As Single
        Public ReadOnly Property Type As WdInlineShapeType = WdInlineShapeType.wdInlineShapePicture
        Public Property LockAspectRatio As MsoTriState

        Friend Sub New(image As Byte(), width As Single, height As Single)
            Me.Image = image
            _width = width
            _height = height
        End Sub

        Public Property Width As Single
            Get
                Return _width
            End Get
            Set(value As Single)
                If LockAspectRatio = MsoTriState.msoTrue AndAlso _width > 0 Then _height *= value / _width
                _width = value
            End Set
        End Property

        Public Property Height As Single
            Get
                Return _height
            End Get
            Set(value As Single)
                If LockAspectRatio = MsoTriState.msoTrue AndAlso _height > 0 Then _width *= value / _height
                _height = value
            End Set
        End Property
    End Class

    Public Class Shapes
        Private ReadOnly pictures As InlineShapes

        Friend Sub New(pictures As InlineShapes)
            Me.pictures = pictures
        End Sub

        ''' <summary>
        ''' Adds an inline picture and returns it, whereas Word's Shapes.AddPicture adds a floating
        ''' Shape.
        ''' </summary>
        Public Function AddPicture(FileName As String) As InlineShape
            Return pictures.Add(File.ReadAllBytes(FileName))
        End Function
    End Class
End Namespace
