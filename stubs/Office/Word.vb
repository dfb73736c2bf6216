' Stand-in for Microsoft.Office.Interop.Word: no Word runs here. A document is its body text, the
' text of its first-page header and its pictures; the members DrataRel calls work on that.
Imports Microsoft.Office.Core

Namespace Microsoft.Office.Interop.Word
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

        Public ReadOnly Property Sections(index As Integer) As Section
            Get
                Return sectionList(index - 1)
            End Get
        End Property

        Friend Shared Function Load(fileName As String) As Document
            Throw New NotImplementedException("Word stand-in: opening documents")
        End Function

        Public Sub ExportAsFixedFormat(OutputFileName As String, ExportFormat As WdExportFormat)
            Throw New NotImplementedException("Word stand-in: PDF export")
        End Sub

        Public Sub SaveAs2(FileName As String, Optional FileFormat As Object = Nothing)
            Throw New NotImplementedException("Word stand-in: SaveAs2")
        End Sub

        Public Sub Save()
            Throw New NotImplementedException("Word stand-in: Save")
        End Sub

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
        Private ReadOnly items As List(Of Paragraph)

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

        Public Function AddPicture(FileName As String) As InlineShape
            Throw New NotImplementedException("Word stand-in: AddPicture")
        End Function
    End Class
End Namespace
