' Stand-in for the iText 7 kernel (iText.Kernel.*, iText.IO.Exceptions), which no registry serves here.
' Only the members DrataRel calls; the PDF work is handed on to the served package PdfPig.
Imports UglyToad.PdfPig.Core
Imports UglyToad.PdfPig.Graphics.Operations.SpecialGraphicsState
Imports UglyToad.PdfPig.Outline
Imports UglyToad.PdfPig.Outline.Destinations
Imports UglyToad.PdfPig.Writer
Imports Pig = UglyToad.PdfPig

Namespace iText.IO.Exceptions
    Public Class IOException
        Inherits Exception
        Public Sub New(message As String, Optional inner As Exception = Nothing)
            MyBase.New(message, inner)
        End Sub
    End Class
End Namespace

Namespace iText.Kernel.Exceptions
    Public Class BadPasswordException
        Inherits Exception
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class
End Namespace

Namespace iText.Kernel.Geom
    Public Class Rectangle
        Protected ReadOnly x, y, width, height As Single
        Public Sub New(x As Single, y As Single, width As Single, height As Single)
            Me.x = x : Me.y = y : Me.width = width : Me.height = height
        End Sub
        Public Function GetX() As Single
            Return x
        End Function
        Public Function GetY() As Single
            Return y
        End Function
        Public Function GetWidth() As Single
            Return width
        End Function
        Public Function GetHeight() As Single
            Return height
        End Function
    End Class

    Public Class PageSize
        Inherits Rectangle
        Public Shared ReadOnly A4 As New PageSize(595, 842)
        Public Sub New(width As Single, height As Single)
            MyBase.New(0, 0, width, height)
        End Sub
        Public Function Rotate() As PageSize
            Return New PageSize(height, width)
        End Function
    End Class
End Namespace

Namespace iText.Kernel.Colors
    Public Class Color
        Friend ReadOnly R, G, B As Byte
        Friend Sub New(r As Byte, g As Byte, b As Byte)
            Me.R = r : Me.G = g : Me.B = b
        End Sub
    End Class

    Public Class ColorConstants
        Public Shared ReadOnly LIGHT_GRAY As New Color(192, 192, 192)
    End Class
End Namespace

Namespace iText.Kernel.Font
    Public Class PdfFontFactory
        ' The standard fonts are drawn with the Liberation fonts (Debian's fonts-liberation), whose
        ' widths match Helvetica's, so accented text can be written.
        Private Shared ReadOnly FontFiles As New Dictionary(Of String, String) From {
            {"Helvetica", "LiberationSans-Regular.ttf"},
            {"Helvetica-Bold", "LiberationSans-Bold.ttf"}
        }

        Public Shared Function CreateFont(fontProgram As String) As PdfFont
            Dim fileName As String = Nothing
            ' Only these two of the fourteen standard font names are accepted, and each is read
            ' from a TrueType file at a fixed path that must exist; iText has all fourteen
            ' standard fonts built in and needs no file for them.
            If Not FontFiles.TryGetValue(fontProgram, fileName) Then
                Throw New iText.IO.Exceptions.IOException($"Font {fontProgram} is not recognized")
            End If
            Dim fontPath = Path.Combine("/usr/share/fonts/truetype/liberation", fileName)
            If Not File.Exists(fontPath) Then
                Throw New iText.IO.Exceptions.IOException($"Font file not found: {fontPath}")
            End If
            Return New PdfFont(File.ReadAllBytes(fontPath))
        End Function
    End Class

    Public Class PdfFont
        Friend ReadOnly Program As Byte()
        Private measurePage As PdfPageBuilder
        Private measureFont As PdfDocumentBuilder.AddedFont

        Friend Sub New(program As Byte())
            Me.Program = program
        End Sub

        Public Function GetWidth(text As String, fontSize As Single) As Single
            If String.IsNullOrEmpty(text) Then Return 0
            If measurePage Is Nothing Then
                Dim builder As New PdfDocumentBuilder()
                measureFont = builder.AddTrueTypeFont(Program)
                measurePage = builder.AddPage(1000, 1000)
            End If
            Dim letters = measurePage.MeasureText(Drawable(text), fontSize, New PdfPoint(0, 0), measureFont)
            If letters.Count = 0 Then Return 0
            Return CSng(letters.Last().EndBaseLine.X - letters.First().StartBaseLine.X)
        End Function

        ''' <summary>Text without the control characters a page cannot show.</summary>
        Friend Shared Function Drawable(text As String) As String
            Return New String(text.Select(Function(c) If(Char.IsControl(c), " "c, c)).ToArray())
        End Function
    End Class
End Namespace

Namespace iText.Kernel.Pdf
    Public Class PdfReader
        Implements IDisposable
        Friend ReadOnly Bytes As Byte()

        Public Sub New(filename As String)
            Try
                Bytes = File.ReadAllBytes(filename)
            Catch ex As Exception
                Throw New iText.IO.Exceptions.IOException($"Cannot open {filename}: {ex.Message}", ex)
            End Try
        End Sub

        ''' <summary>
        ''' Dispose does nothing here, because the whole file was already read into memory by the
        ''' constructor; iText's reader releases its open file when closed.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class PdfWriter
        Implements IDisposable
        Private ReadOnly fileName As String
        Private ReadOnly output As Stream

        ''' <summary>
        ''' This stub creates the file only when the document is closed, so a bad path fails there;
        ''' iText's writer opens the file in this constructor and fails at once.
        ''' </summary>
        Public Sub New(filename As String)
            Me.fileName = filename
        End Sub

        Public Sub New(os As Stream)
            output = os
        End Sub

        Friend Sub Write(bytes As Byte())
            If output IsNot Nothing Then
                output.Write(bytes, 0, bytes.Length)
            Else
                File.WriteAllBytes(fileName, bytes)
            End If
        End Sub

        ''' <summary>
        ''' This Dispose leaves a given stream open; iText's writer closes its output stream when
        ''' the document closes, unless told otherwise.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ''' <summary>
    ''' Read mode (a reader), write mode (a writer) or stamping mode (both). What is written goes to
    ''' the writer when the document is closed.
    ''' </summary>
    Public Class PdfDocument
        Implements IDisposable
        Friend ReadOnly Source As Pig.PdfDocument
        Private ReadOnly builder As PdfDocumentBuilder
        Private ReadOnly writer As PdfWriter
        Private ReadOnly pages As New List(Of PdfPage)
        Private ReadOnly fonts As New Dictionary(Of iText.Kernel.Font.PdfFont, PdfDocumentBuilder.AddedFont)
        Private outlines As PdfOutline
        Private closed As Boolean

        Public Sub New(reader As PdfReader)
            Source = Open(reader)
            For i = 1 To Source.NumberOfPages
                pages.Add(New PdfPage(Me, Source.GetPage(i)))
            Next
        End Sub

        Public Sub New(writer As PdfWriter)
            Me.writer = writer
            builder = New PdfDocumentBuilder()
        End Sub

        Public Sub New(reader As PdfReader, writer As PdfWriter)
            Me.New(writer)
            Source = Open(reader)
            For i = 1 To Source.NumberOfPages
                pages.Add(ImportPage(Source, i))
            Next
        End Sub

        Private Shared Function Open(reader As PdfReader) As Pig.PdfDocument
            Try
                Return Pig.PdfDocument.Open(reader.Bytes)
            Catch ex As Pig.Exceptions.PdfDocumentEncryptedException
                Throw New iText.Kernel.Exceptions.BadPasswordException(ex.Message)
            Catch ex As Exception
                Throw New iText.IO.Exceptions.IOException($"PDF header not found or damaged file: {ex.Message}", ex)
            End Try
        End Function

        ''' <summary>Copying from an encrypted document needs its owner password, which is never given.</summary>
        Friend Function ImportPage(from As Pig.PdfDocument, pageNumber As Integer) As PdfPage
            If from.IsEncrypted Then
                Throw New iText.Kernel.Exceptions.BadPasswordException("PdfReader is not opened with owner password")
            End If
            Return New PdfPage(Me, builder.AddPage(from, pageNumber), from.GetPage(pageNumber))
        End Function

        Friend Function NewPage(size As iText.Kernel.Geom.PageSize) As PdfPage
            Return AddPage(New PdfPage(Me, builder.AddPage(size.GetWidth(), size.GetHeight())))
        End Function

        Friend Function FontFor(font As iText.Kernel.Font.PdfFont) As PdfDocumentBuilder.AddedFont
            If Not fonts.ContainsKey(font) Then fonts(font) = builder.AddTrueTypeFont(font.Program)
            Return fonts(font)
        End Function

        Public Function GetNumberOfPages() As Integer
            Return pages.Count
        End Function

        Public Function GetPage(pageNum As Integer) As PdfPage
            Return pages(pageNum - 1)
        End Function

        Public Function GetFirstPage() As PdfPage
            Return pages(0)
        End Function

        Public Function AddPage(page As PdfPage) As PdfPage
            If Not pages.Contains(page) Then pages.Add(page)
            Return page
        End Function

        Public Function CopyPagesTo(pageFrom As Integer, pageTo As Integer, toDocument As PdfDocument) As List(Of PdfPage)
            Dim copied As New List(Of PdfPage)
            For i = pageFrom To pageTo
                copied.Add(toDocument.AddPage(GetPage(i).CopyTo(toDocument)))
            Next
            Return copied
        End Function

        ''' <summary>
        ''' This stub ignores updateOutlines and always starts with an empty tree, so bookmarks
        ''' already in a source document are not read; iText loads them.
        ''' </summary>
        Public Function GetOutlines(updateOutlines As Boolean) As PdfOutline
            If outlines Is Nothing Then outlines = New PdfOutline("")
            Return outlines
        End Function

        Public Sub Close()
            If closed Then Return
            closed = True
            If builder IsNot Nothing Then
                If outlines IsNot Nothing AndAlso outlines.Children.Count > 0 Then
                    builder.Bookmarks = New Bookmarks(outlines.Children.Select(Function(o) o.ToNode(0)).ToList())
                End If
                writer.Write(builder.Build())
            End If
            Source?.Dispose()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub
    End Class

    Public Class PdfPage
        Friend ReadOnly Document As PdfDocument
        Friend ReadOnly Source As Pig.Content.Page
        Friend ReadOnly Builder As PdfPageBuilder

        Friend Sub New(document As PdfDocument, source As Pig.Content.Page)
            Me.Document = document
            Me.Source = source
        End Sub

        Friend Sub New(document As PdfDocument, builder As PdfPageBuilder, Optional source As Pig.Content.Page = Nothing)
            Me.Document = document
            Me.Builder = builder
            Me.Source = source
        End Sub

        Friend ReadOnly Property Number As Integer
            Get
                Return If(Builder IsNot Nothing, Builder.PageNumber, Source.Number)
            End Get
        End Property

        Public Function CopyTo(toDocument As PdfDocument) As PdfPage
            Return toDocument.ImportPage(Document.Source, Number)
        End Function

        Public Function GetPageSize() As iText.Kernel.Geom.Rectangle
            If Source Is Nothing Then
                Return New iText.Kernel.Geom.Rectangle(0, 0, CSng(Builder.PageSize.Width), CSng(Builder.PageSize.Height))
            End If
            Return New iText.Kernel.Geom.Rectangle(0, 0, CSng(Source.Width), CSng(Source.Height))
        End Function

        ''' <summary>Draws one line of text with its baseline at (x, y).</summary>
        Friend Sub DrawText(text As String, font As iText.Kernel.Font.PdfFont, fontSize As Single, x As Single, y As Single)
            Dim added = Document.FontFor(font)
            Dim line = iText.Kernel.Font.PdfFont.Drawable(text)
            Try
                Builder.AddText(line, fontSize, New PdfPoint(x, y), added)
            Catch ex As InvalidOperationException
                ' A character the font lacks is shown as '?', as a viewer would show a missing glyph.
                Builder.AddText(New String(line.Select(Function(c) If(AscW(c) < 256, c, "?"c)).ToArray()), fontSize, New PdfPoint(x, y), added)
            End Try
        End Sub

        ''' <summary>A stream ahead of all the page's content; text is still drawn at the end.</summary>
        Public Function NewContentStreamBefore() As PdfStream
            Builder.SelectContentStream(0)
            Builder.NewContentStreamBefore()
            Dim stream As New PdfStream(Me, Builder.CurrentStream)
            Builder.SelectContentStream(Builder.ContentStreams.Count - 1)
            Return stream
        End Function

        ''' <summary>A stream after all the page's content, where text is drawn from now on.</summary>
        Public Function NewContentStreamAfter() As PdfStream
            Builder.SelectContentStream(Builder.ContentStreams.Count - 1)
            Builder.NewContentStreamAfter()
            Return New PdfStream(Me, Builder.CurrentStream)
        End Function

        ''' <summary>
        ''' This stub always returns a new, empty object, while iText gives the page's own resource
        ''' dictionary.
        ''' </summary>
        Public Function GetResources() As PdfResources
            Return New PdfResources()
        End Function
    End Class

    ''' <summary>One content stream of a page being written.</summary>
    Public Class PdfStream
        Friend ReadOnly Page As PdfPage
        Friend ReadOnly Content As PdfPageBuilder.IContentStream

        Friend Sub New(page As PdfPage, content As PdfPageBuilder.IContentStream)
            Me.Page = page
            Me.Content = content
        End Sub
    End Class

    ''' <summary>The page's resources; the page builder keeps them itself.</summary>
    Public Class PdfResources
    End Class

    Public Class PdfOutline
        Friend ReadOnly Title As String
        Friend ReadOnly Children As New List(Of PdfOutline)
        Private destinationPage As PdfPage

        Friend Sub New(title As String)
            Me.Title = title
        End Sub

        Public Function AddOutline(title As String) As PdfOutline
            Dim child As New PdfOutline(title)
            Children.Add(child)
            Return child
        End Function

        Public Sub AddDestination(destination As iText.Kernel.Pdf.Navigation.PdfDestination)
            destinationPage = destination.Page
        End Sub

        Friend Function ToNode(level As Integer) As BookmarkNode
            Dim pageNumber = If(destinationPage Is Nothing, 1, destinationPage.Number)
            Return New DocumentBookmarkNode(Title, level,
                New ExplicitDestination(pageNumber, ExplicitDestinationType.FitPage, ExplicitDestinationCoordinates.Empty),
                Children.Select(Function(c) c.ToNode(level + 1)).ToList())
        End Function
    End Class
End Namespace

Namespace iText.Kernel.Pdf.Navigation
    Public MustInherit Class PdfDestination
        Friend Page As iText.Kernel.Pdf.PdfPage
    End Class

    Public Class PdfExplicitDestination
        Inherits PdfDestination

        Public Shared Function CreateFit(page As iText.Kernel.Pdf.PdfPage) As PdfExplicitDestination
            Return New PdfExplicitDestination() With {.Page = page}
        End Function
    End Class
End Namespace

Namespace iText.Kernel.Pdf.Canvas
    ''' <summary>
    ''' Graphics-state calls written into one content stream of the page: a canvas over the page
    ''' itself writes into a new stream after the page's content, where later text is drawn too.
    ''' </summary>
    Public Class PdfCanvas
        Friend ReadOnly Page As iText.Kernel.Pdf.PdfPage
        Private ReadOnly stream As iText.Kernel.Pdf.PdfStream

        Public Sub New(page As iText.Kernel.Pdf.PdfPage)
            Me.New(page.NewContentStreamAfter(), page.GetResources(), page.Document)
        End Sub

        ''' <summary>
        ''' This stub ignores resources and document; the canvas only writes into the given stream
        ''' and finds its page through it.
        ''' </summary>
        Public Sub New(contentStream As iText.Kernel.Pdf.PdfStream, resources As iText.Kernel.Pdf.PdfResources, document As iText.Kernel.Pdf.PdfDocument)
            Page = contentStream.Page
            stream = contentStream
        End Sub

        Public Function SaveState() As PdfCanvas
            stream.Content.Operations.Add(Push.Value)
            Return Me
        End Function

        Public Function RestoreState() As PdfCanvas
            stream.Content.Operations.Add(Pop.Value)
            Return Me
        End Function

        Public Function ConcatMatrix(a As Double, b As Double, c As Double, d As Double, e As Double, f As Double) As PdfCanvas
            stream.Content.Operations.Add(New ModifyCurrentTransformationMatrix({a, b, c, d, e, f}))
            Return Me
        End Function
    End Class
End Namespace

Namespace iText.Kernel.Pdf.Canvas.Parser.Listener
    Public Interface ITextExtractionStrategy
        Function GetResultantText() As String
    End Interface

    Public Class SimpleTextExtractionStrategy
        Implements ITextExtractionStrategy
        Friend ReadOnly Text As New System.Text.StringBuilder()

        Public Function GetResultantText() As String Implements ITextExtractionStrategy.GetResultantText
            Return Text.ToString()
        End Function
    End Class
End Namespace

Namespace iText.Kernel.Pdf.Canvas.Parser
    Public Class PdfTextExtractor
        ''' <summary>
        ''' This stub accepts only a SimpleTextExtractionStrategy, and any other fails the
        ''' DirectCast. Blank pages made by NewPage carry no source page to read from. iText takes
        ''' any strategy and any page.
        ''' </summary>
        Public Shared Function GetTextFromPage(page As iText.Kernel.Pdf.PdfPage, strategy As Listener.ITextExtractionStrategy) As String
            Dim simple = DirectCast(strategy, Listener.SimpleTextExtractionStrategy)
            simple.Text.Append(Pig.DocumentLayoutAnalysis.TextExtractor.ContentOrderTextExtractor.GetText(page.Source))
            Return strategy.GetResultantText()
        End Function
    End Class
End Namespace
