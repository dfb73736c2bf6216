' Stand-in for iText 7's layout module (iText.Layout, .Element, .Properties), which no registry
' serves here: paragraphs on a canvas area and tables laid out over pages, drawn through PdfPig.
Imports iText.Kernel.Font
Imports iText.Kernel.Geom
Imports iText.Kernel.Pdf
Imports iText.Layout.Element
Imports iText.Layout.Properties

Namespace iText.Layout.Properties
    Public Enum TextAlignment
        LEFT
        CENTER
        RIGHT
        JUSTIFIED
    End Enum

    Public Class UnitValue
        Friend ReadOnly Value As Single

        Private Sub New(value As Single)
            Me.Value = value
        End Sub

        Public Shared Function CreatePercentArray(size As Integer) As UnitValue()
            Return Enumerable.Range(0, size).Select(Function(i) New UnitValue(100.0F / size)).ToArray()
        End Function
    End Class
End Namespace

Namespace iText.Layout.Element
    Public Class Paragraph
        Friend ReadOnly Text As New System.Text.StringBuilder()
        Friend Font As PdfFont
        Friend FontSize As Single = 12
        Friend Alignment As TextAlignment = TextAlignment.LEFT
        Friend Leading As Single = 1.2F
        Friend Margin As Single
        Friend PaddingTop, PaddingBottom As Single

        Public Sub New()
        End Sub

        Public Sub New(text As String)
            Me.Text.Append(text)
        End Sub

        Public Function Add(text As String) As Paragraph
            Me.Text.Append(text)
            Return Me
        End Function

        Public Function SetFont(font As PdfFont) As Paragraph
            Me.Font = font
            Return Me
        End Function

        Public Function SetFontSize(fontSize As Single) As Paragraph
            Me.FontSize = fontSize
            Return Me
        End Function

        Public Function SetTextAlignment(alignment As TextAlignment) As Paragraph
            Me.Alignment = alignment
            Return Me
        End Function

        Public Function SetMultipliedLeading(leading As Single) As Paragraph
            Me.Leading = leading
            Return Me
        End Function

        Public Function SetMargin(margin As Single) As Paragraph
            Me.Margin = margin
            Return Me
        End Function

        Public Function SetPaddingTop(padding As Single) As Paragraph
            PaddingTop = padding
            Return Me
        End Function

        Public Function SetPaddingBottom(padding As Single) As Paragraph
            PaddingBottom = padding
            Return Me
        End Function

        Friend Function UsedFont() As PdfFont
            If Font Is Nothing Then Font = PdfFontFactory.CreateFont("Helvetica")
            Return Font
        End Function

        ''' <summary>The text broken into lines no wider than width: at spaces, or inside a word too long for a line.</summary>
        Friend Function Lines(width As Single) As List(Of String)
            Dim result As New List(Of String)
            Dim fits = Function(s As String) UsedFont().GetWidth(s, FontSize) <= width
            For Each textLine In Text.ToString().Replace(vbCrLf, vbLf).Split(ChrW(10))
                Dim current = ""
                For Each word In textLine.Split(" "c)
                    Dim candidate = If(current = "", word, current & " " & word)
                    If fits(candidate) Then
                        current = candidate
                        Continue For
                    End If
                    If current <> "" Then result.Add(current)
                    current = ""
                    For Each c In word
                        If current <> "" AndAlso Not fits(current & c) Then
                            result.Add(current)
                            current = ""
                        End If
                        current &= c
                    Next
                Next
                result.Add(current)
            Next
            Return result
        End Function

        Friend Function Height(width As Single) As Single
            Return Lines(width).Count * FontSize * Leading + PaddingTop + PaddingBottom + 2 * Margin
        End Function

        ''' <summary>Draws the lines from top downwards inside [left, left + width]; returns the height used.</summary>
        Friend Function Draw(page As PdfPage, left As Single, top As Single, width As Single) As Single
            Dim y = top - Margin - PaddingTop
            For Each line In Lines(width)
                y -= FontSize * Leading
                Dim lineWidth = UsedFont().GetWidth(line, FontSize)
                Dim x = left
                ' This stub draws JUSTIFIED lines as if they were LEFT; iText stretches them to
                ' the full width.
                If Alignment = TextAlignment.CENTER Then x += (width - lineWidth) / 2
                If Alignment = TextAlignment.RIGHT Then x += width - lineWidth
                page.DrawText(line, UsedFont(), FontSize, x, y + FontSize * (Leading - 1) + FontSize * 0.2F)
            Next
            Return top - y + PaddingBottom + Margin
        End Function
    End Class

    Public Class Cell
        Friend ReadOnly Paragraphs As New List(Of Paragraph)
        Friend Background As iText.Kernel.Colors.Color
        Friend Const Padding As Single = 2

        Public Function Add(element As Paragraph) As Cell
            Paragraphs.Add(element)
            Return Me
        End Function

        Public Function SetBackgroundColor(backgroundColor As iText.Kernel.Colors.Color) As Cell
            Background = backgroundColor
            Return Me
        End Function

        Friend Function Height(width As Single) As Single
            Return Paragraphs.Sum(Function(p) p.Height(width - 2 * Padding)) + 2 * Padding
        End Function

        Friend Sub Draw(page As PdfPage, left As Single, top As Single, width As Single, rowHeight As Single)
            Dim origin As New UglyToad.PdfPig.Core.PdfPoint(left, top - rowHeight)
            If Background IsNot Nothing Then
                page.Builder.SetTextAndFillColor(Background.R, Background.G, Background.B)
                page.Builder.DrawRectangle(origin, width, rowHeight, 0.5, True)
                page.Builder.ResetColor()
            End If
            page.Builder.DrawRectangle(origin, width, rowHeight, 0.5, False)
            Dim y = top - Padding
            For Each paragraph In Paragraphs
                y -= paragraph.Draw(page, left + Padding, y, width - 2 * Padding)
            Next
        End Sub
    End Class

    Public Class Table
        Friend ReadOnly Columns As Integer
        Friend ReadOnly HeaderCells As New List(Of Cell)
        Friend ReadOnly Cells As New List(Of Cell)

        ''' <summary>
        ''' This stub keeps only the number of widths, and columns are always drawn equally wide
        ''' whatever the values; iText lays the columns out by the given widths.
        ''' </summary>
        Public Sub New(columnWidths As UnitValue())
            Columns = columnWidths.Length
        End Sub

        ''' <summary>
        ''' This call and SetFixedLayout return the table unchanged, because this stub always uses
        ''' the page's effective width.
        ''' </summary>
        Public Function UseAllAvailableWidth() As Table
            Return Me
        End Function

        Public Function SetFixedLayout() As Table
            Return Me
        End Function

        Public Function AddHeaderCell(headerCell As Cell) As Table
            HeaderCells.Add(headerCell)
            Return Me
        End Function

        Public Function AddCell(cell As Cell) As Table
            Cells.Add(cell)
            Return Me
        End Function

        Friend Shared Function Rows(cells As List(Of Cell), columns As Integer) As List(Of List(Of Cell))
            Dim result As New List(Of List(Of Cell))
            For i = 0 To cells.Count - 1 Step columns
                result.Add(cells.Skip(i).Take(columns).ToList())
            Next
            Return result
        End Function
    End Class
End Namespace

Namespace iText.Layout
    ''' <summary>Paragraphs stacked from the top of a fixed area of one page.</summary>
    Public Class Canvas
        Private ReadOnly page As PdfPage
        Private ReadOnly area As Rectangle
        Private top As Single

        Public Sub New(pdfCanvas As iText.Kernel.Pdf.Canvas.PdfCanvas, rootArea As Rectangle)
            page = pdfCanvas.Page
            area = rootArea
            top = rootArea.GetY() + rootArea.GetHeight()
        End Sub

        Public Function Add(element As Paragraph) As Canvas
            top -= element.Draw(page, area.GetX(), top, area.GetWidth())
            Return Me
        End Function

        Public Sub Close()
        End Sub
    End Class

    ''' <summary>Lays elements out on pages of one size, opening a new page when one is full.</summary>
    Public Class Document
        Private ReadOnly pdf As PdfDocument
        Private ReadOnly size As PageSize
        Private marginTop, marginRight, marginBottom, marginLeft As Single
        Private page As PdfPage
        Private cursor As Single

        Public Sub New(pdfDoc As PdfDocument, pageSize As PageSize)
            pdf = pdfDoc
            size = pageSize
            SetMargins(36, 36, 36, 36)
        End Sub

        Public Sub SetMargins(topMargin As Single, rightMargin As Single, bottomMargin As Single, leftMargin As Single)
            marginTop = topMargin : marginRight = rightMargin : marginBottom = bottomMargin : marginLeft = leftMargin
        End Sub

        Public Function GetPageEffectiveArea(pageSize As PageSize) As Rectangle
            Return New Rectangle(marginLeft, marginBottom, pageSize.GetWidth() - marginLeft - marginRight, pageSize.GetHeight() - marginTop - marginBottom)
        End Function

        Private Sub NextPage()
            page = pdf.NewPage(size)
            cursor = size.GetHeight() - marginTop
        End Sub

        ''' <summary>Rows go down the page in equal columns; the header row opens every page.</summary>
        Public Function Add(element As Table) As Document
            Dim width = GetPageEffectiveArea(size).GetWidth()
            Dim columnWidth = width / element.Columns
            Dim header = Table.Rows(element.HeaderCells, element.Columns)
            Dim drawRow = Sub(row As List(Of Cell))
                              Dim height = row.Max(Function(c) c.Height(columnWidth))
                              For i = 0 To row.Count - 1
                                  row(i).Draw(page, marginLeft + i * columnWidth, cursor, columnWidth, height)
                              Next
                              cursor -= height
                          End Sub
            Dim startPage = Sub()
                                NextPage()
                                header.ForEach(drawRow)
                            End Sub
            If page Is Nothing Then startPage()
            For Each row In Table.Rows(element.Cells, element.Columns)
                Dim height = row.Max(Function(c) c.Height(columnWidth))
                If cursor - height < marginBottom AndAlso cursor < size.GetHeight() - marginTop - header.Sum(Function(h) h.Max(Function(c) c.Height(columnWidth))) Then startPage()
                drawRow(row)
            Next
            Return Me
        End Function
    End Class
End Namespace
