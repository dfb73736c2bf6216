' Stand-in for Microsoft.Office.Interop.Excel: no Excel runs here. A workbook is a grid of cell
' texts per sheet; the range operations DrataRel calls work on that grid.
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Core

Namespace Microsoft.Office.Interop.Excel
    Public Enum XlFixedFormatType
        xlTypePDF = 0
    End Enum
    Public Enum XlDirection
        xlUp = -4162
        xlToLeft = -4159
    End Enum
    Public Enum XlPageOrientation
        xlPortrait = 1
        xlLandscape = 2
    End Enum

    Public Class Application
        Public Property Visible As Boolean
        Public Property DisplayAlerts As Boolean
        Public Property AutomationSecurity As MsoAutomationSecurity
        Public ReadOnly Property Workbooks As Workbooks
        Public ReadOnly Property WorksheetFunction As New WorksheetFunction()

        Public Sub New()
            Workbooks = New Workbooks(Me)
        End Sub

        Public Function InchesToPoints(Inches As Double) As Double
            Return Inches * 72
        End Function

        ''' <summary>
        ''' Does nothing here; Excel's Quit closes the application.
        ''' </summary>
        Public Sub Quit()
        End Sub
    End Class

    Public Class Workbooks
        Private ReadOnly app As Application

        Friend Sub New(app As Application)
            Me.app = app
        End Sub

        ''' <summary>Reads every sheet's cell texts with the served package ExcelDataReader (.xlsx, .xls).</summary>
        Public Function Open(Filename As String, Optional UpdateLinks As Object = Nothing, Optional [ReadOnly] As Object = Nothing) As Workbook
            ' UpdateLinks and ReadOnly are ignored, and only each cell's text is kept; Excel opens
            ' the whole workbook with its formulas, formats and settings.
            Dim book As New Workbook()
            Using stream = File.Open(Filename, FileMode.Open, FileAccess.Read), reader = ExcelDataReader.ExcelReaderFactory.CreateReader(stream)
                Do
                    Dim sheet As New Worksheet(app, reader.Name)
                    Dim row = 0
                    While reader.Read()
                        row += 1
                        For column = 0 To reader.FieldCount - 1
                            Dim value = reader.GetValue(column)
                            If value IsNot Nothing AndAlso value.ToString() <> "" Then sheet.Values((row, column + 1)) = value.ToString()
                        Next
                    End While
                    book.Worksheets.Add(sheet)
                Loop While reader.NextResult()
            End Using
            Return book
        End Function
    End Class

    Public Class Workbook
        Public ReadOnly Property Worksheets As New List(Of Worksheet)

        ''' <summary>
        ''' Each sheet's print area as a table one page wide, landscape or portrait as its page setup
        ''' says; sheets with nothing in their print area are left out.
        ''' </summary>
        Public Sub ExportAsFixedFormat(Type As XlFixedFormatType, Filename As String)
            ' An unset PrintArea cannot be split here, whereas Excel prints the used range. Type
            ' is ignored, and pages are always A4 without the headers, footers, Zoom or FitToPages
            ' settings that Excel applies.
            Dim printed = Worksheets.Select(Function(s) (Sheet:=s, Area:=s.Range(s.PageSetup.PrintArea.Split(":"c)(0), s.PageSetup.PrintArea.Split(":"c).Last()))).
                Where(Function(x) x.Area.Texts().Any()).ToList()
            If printed.Count = 0 Then Throw New COMException("Excel: nothing to print in the selected sheets.")
            Dim font = iText.Kernel.Font.PdfFontFactory.CreateFont("Helvetica")
            Using pdf As New iText.Kernel.Pdf.PdfDocument(New iText.Kernel.Pdf.PdfWriter(Filename))
                For Each item In printed
                    Dim setup = item.Sheet.PageSetup
                    Dim size = If(setup.Orientation = XlPageOrientation.xlLandscape, iText.Kernel.Geom.PageSize.A4.Rotate(), iText.Kernel.Geom.PageSize.A4)
                    Dim document As New iText.Layout.Document(pdf, size)
                    document.SetMargins(CSng(setup.TopMargin), CSng(setup.RightMargin), CSng(setup.BottomMargin), CSng(setup.LeftMargin))
                    Dim area = item.Area
                    Dim columns = area.LastColumn - area.Column + 1
                    Dim texts = Enumerable.Range(area.Row, area.LastRow - area.Row + 1).SelectMany(Function(r) Enumerable.Range(area.Column, columns).Select(Function(c) item.Sheet.Value(r, c))).ToList()
                    ' One page wide: the widest text of each column decides the size, 10 points at most.
                    Dim needed = Enumerable.Range(0, columns).Sum(Function(c) texts.Where(Function(t, i) i Mod columns = c).Max(Function(t) font.GetWidth(t, 10)) + 8)
                    Dim fontSize = Math.Max(4, Math.Min(10, 10 * document.GetPageEffectiveArea(size).GetWidth() / Math.Max(needed, 1)))
                    Dim table As New iText.Layout.Element.Table(iText.Layout.Properties.UnitValue.CreatePercentArray(columns))
                    For Each cellText In texts
                        table.AddCell(New iText.Layout.Element.Cell().Add(New iText.Layout.Element.Paragraph(cellText).SetFont(font).SetFontSize(fontSize)))
                    Next
                    document.Add(table)
                Next
            End Using
        End Sub
    End Class

    Public Class Worksheet
        Public Property Name As String
        Public ReadOnly Property Application As Application
        Public ReadOnly Property PageSetup As New PageSetup()
        ''' <summary>Cell texts by (row, column), both from 1.</summary>
        Friend ReadOnly Values As New Dictionary(Of (Integer, Integer), String)

        Friend Sub New(app As Application, name As String)
            Application = app
            Me.Name = name
        End Sub

        Friend Function Value(row As Integer, column As Integer) As String
            Dim text As String = Nothing
            Return If(Values.TryGetValue((row, column), text), text, "")
        End Function

        Public ReadOnly Property UsedRange As Range
            Get
                If Values.Count = 0 Then Return New Range(Me, 1, 1, 1, 1)
                Return New Range(Me, Values.Keys.Min(Function(k) k.Item1), Values.Keys.Min(Function(k) k.Item2),
                                 Values.Keys.Max(Function(k) k.Item1), Values.Keys.Max(Function(k) k.Item2))
            End Get
        End Property

        Public ReadOnly Property Cells(row As Integer, column As Integer) As Range
            Get
                Return New Range(Me, row, column, row, column)
            End Get
        End Property

        Public ReadOnly Property Rows As Range
            Get
                Return New Excel.Range(Me, 1, 1, Excel.Range.MaxRows, Excel.Range.MaxColumns)
            End Get
        End Property

        Public ReadOnly Property Columns As Range
            Get
                Return New Excel.Range(Me, 1, 1, Excel.Range.MaxRows, Excel.Range.MaxColumns, byColumn:=True)
            End Get
        End Property

        Public ReadOnly Property Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
            Get
                Dim first As Range = If(TypeOf Cell1 Is Range, Cell1, ParseAddress(CStr(Cell1)))
                Dim last As Range = If(Cell2 Is Nothing, first, If(TypeOf Cell2 Is Range, Cell2, ParseAddress(CStr(Cell2))))
                Return New Range(Me, first.Row, first.Column, last.LastRow, last.LastColumn)
            End Get
        End Property

        ''' <summary>
        ''' Takes one cell such as B2 or $B$2 per argument; Excel's Range also accepts an address
        ''' like A1:C3 or a defined name.
        ''' </summary>
        Private Function ParseAddress(address As String) As Range
            Dim m = Text.RegularExpressions.Regex.Match(address.Replace("$", "").ToUpperInvariant(), "^([A-Z]+)(\d+)$")
            Dim column = m.Groups(1).Value.Aggregate(0, Function(n, c) n * 26 + AscW(c) - 64)
            Dim row = Integer.Parse(m.Groups(2).Value)
            Return New Range(Me, row, column, row, column)
        End Function
    End Class

    ''' <summary>
    ''' A block of cells. Rows(i) and Columns(i) give one row or column of it; Count counts rows,
    ''' or columns for a block taken from Columns.
    ''' </summary>
    Public Class Range
        Friend Const MaxRows As Integer = 1048576
        Friend Const MaxColumns As Integer = 16384
        Public ReadOnly Property Worksheet As Worksheet
        Public ReadOnly Property Row As Integer
        Public ReadOnly Property Column As Integer
        Friend LastRow, LastColumn As Integer
        Private ReadOnly byColumn As Boolean

        Friend Sub New(sheet As Worksheet, row As Integer, column As Integer, lastRow As Integer, lastColumn As Integer, Optional byColumn As Boolean = False)
            Worksheet = sheet
            Me.Row = row : Me.Column = column : Me.LastRow = lastRow : Me.LastColumn = lastColumn
            Me.byColumn = byColumn
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return If(byColumn, LastColumn - Column + 1, LastRow - Row + 1)
            End Get
        End Property

        Public ReadOnly Property Rows As Range
            Get
                Return New Range(Worksheet, Row, Column, LastRow, LastColumn)
            End Get
        End Property

        Public ReadOnly Property Columns As Range
            Get
                Return New Range(Worksheet, Row, Column, LastRow, LastColumn, byColumn:=True)
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As Range
            Get
                If byColumn Then Return New Range(Worksheet, Row, Column + index - 1, LastRow, Column + index - 1)
                Return New Range(Worksheet, Row + index - 1, Column, Row + index - 1, LastColumn)
            End Get
        End Property

        Friend Function Texts() As IEnumerable(Of String)
            Return Worksheet.Values.Where(Function(kv) kv.Key.Item1 >= Row AndAlso kv.Key.Item1 <= LastRow AndAlso
                                                        kv.Key.Item2 >= Column AndAlso kv.Key.Item2 <= LastColumn).
                                    Select(Function(kv) kv.Value)
        End Function

        ''' <summary>Deleting a row or column of the used block shrinks the block; the cells go.</summary>
        Public Sub Delete()
            ' Only the texts go; Excel's Delete also shifts the following cells into the gap.
            For Each key In Worksheet.Values.Keys.Where(Function(k) k.Item1 >= Row AndAlso k.Item1 <= LastRow AndAlso
                                                                   k.Item2 >= Column AndAlso k.Item2 <= LastColumn).ToList()
                Worksheet.Values.Remove(key)
            Next
        End Sub

        ''' <summary>The last filled cell going up (or left) from this one, as Ctrl+arrow does.</summary>
        Public Function [End](Direction As XlDirection) As Range
            ' A filled start cell is returned as it is, and any direction but xlUp walks left.
            ' Excel jumps to the edge of a filled block, and also goes down and right.
            Dim r = Row, c = Column
            If Direction = XlDirection.xlUp Then
                While r > 1 AndAlso Worksheet.Value(r, c) = "" : r -= 1 : End While
            Else
                While c > 1 AndAlso Worksheet.Value(r, c) = "" : c -= 1 : End While
            End If
            Return New Range(Worksheet, r, c, r, c)
        End Function

        Public Function Address() As String
            ' A single cell still gives both corners, $B$2:$B$2, where Excel gives $B$2.
            Return $"${ColumnName(Column)}${Row}:${ColumnName(LastColumn)}${LastRow}"
        End Function

        Friend Shared Function ColumnName(column As Integer) As String
            Dim name = ""
            While column > 0
                name = ChrW(65 + (column - 1) Mod 26) & name
                column = (column - 1) \ 26
            End While
            Return name
        End Function

        ''' <summary>Standard column width 48 points, row height 15 points.</summary>
        Public ReadOnly Property Width As Double
            Get
                ' Every column counts as 48 points and every row as 15, so B2:D3 is 144 by 30;
                ' Excel uses the actual sizes.
                Return (LastColumn - Column + 1) * 48.0
            End Get
        End Property

        Public ReadOnly Property Height As Double
            Get
                Return (LastRow - Row + 1) * 15.0
            End Get
        End Property
    End Class

    Public Class WorksheetFunction
        Public Function CountA(Arg1 As Range) As Double
            Return Arg1.Texts().Count(Function(t) t <> "")
        End Function
    End Class

    Public Class PageSetup
        Public Property PrintArea As String
        Public Property LeftHeader As String
        Public Property CenterHeader As String
        Public Property RightHeader As String
        Public Property LeftFooter As String
        Public Property CenterFooter As String
        Public Property RightFooter As String
        Public Property TopMargin As Double
        Public Property BottomMargin As Double
        Public Property LeftMargin As Double
        Public Property RightMargin As Double
        Public Property HeaderMargin As Double
        Public Property FooterMargin As Double
        Public Property Zoom As Object
        Public Property FitToPagesWide As Object
        Public Property FitToPagesTall As Object
        Public Property Orientation As XlPageOrientation
    End Class
End Namespace
