Imports System.IO.Compression

''' <summary>Small Office packages (ZIP files of XML) and pictures the tests convert.</summary>
Public Module OfficeFixtures
    ''' <summary>
    ''' Each dictionary entry becomes one ZIP entry named by its key and holding its value. The
    ''' writer is disposed before the next CreateEntry because a ZipArchive in Create mode allows
    ''' only one open entry. The archive is disposed before the file stream, so its directory gets
    ''' written.
    ''' </summary>
    Private Sub WritePackage(target As String, parts As Dictionary(Of String, String))
        Using output = File.Create(target), package As New ZipArchive(output, ZipArchiveMode.Create)
            For Each item In parts
                Using writer As New StreamWriter(package.CreateEntry(item.Key).Open())
                    writer.Write(item.Value)
                End Using
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Builds a relationships part. Each tuple's Type is the last segment of the officeDocument
    ''' relationship URI, for example worksheet or slide.
    ''' </summary>
    Private Function Rels(ParamArray targets As (Id As String, Type As String, Target As String)()) As String
        Return "<Relationships xmlns=""http://schemas.openxmlformats.org/package/2006/relationships"">" &
            String.Concat(targets.Select(Function(t) $"<Relationship Id=""{t.Id}"" Type=""http://schemas.openxmlformats.org/officeDocument/2006/relationships/{t.Type}"" Target=""{t.Target}""/>")) &
            "</Relationships>"
    End Function

    ''' <summary>
    ''' Three parts make the document: content types, the root relationship to word/document.xml,
    ''' and a body with one run per paragraph. Text is XML-escaped, and xml:space keeps leading and
    ''' trailing spaces.
    ''' </summary>
    Public Sub MakeDocx(target As String, ParamArray paragraphs As String())
        WritePackage(target, New Dictionary(Of String, String) From {
            {"[Content_Types].xml", "<Types xmlns=""http://schemas.openxmlformats.org/package/2006/content-types""><Default Extension=""rels"" ContentType=""application/vnd.openxmlformats-package.relationships+xml""/><Default Extension=""xml"" ContentType=""application/xml""/><Override PartName=""/word/document.xml"" ContentType=""application/vnd.openxmlformats-officedocument.wordprocessingml.document.main+xml""/></Types>"},
            {"_rels/.rels", Rels(("rId1", "officeDocument", "word/document.xml"))},
            {"word/document.xml", "<w:document xmlns:w=""http://schemas.openxmlformats.org/wordprocessingml/2006/main""><w:body>" &
                String.Concat(paragraphs.Select(Function(p) $"<w:p><w:r><w:t xml:space=""preserve"">{Security.SecurityElement.Escape(p)}</w:t></w:r></w:p>")) & "</w:body></w:document>"}})
    End Sub

    ''' <summary>One sheet, cells as inline strings; Nothing leaves a cell empty.</summary>
    Public Sub MakeXlsx(target As String, rows As String()())
        ' Rows and cells are zero-based here, so row 1, cell 2 gets reference C2. The letter is
        ' ChrW(65 + column), which covers columns A to Z. A Nothing cell writes no element,
        ' leaving a gap without shifting later letters.
        Dim sheetRows = rows.Select(Function(cells, r) $"<row r=""{r + 1}"">" & String.Concat(cells.Select(Function(v, c) If(v Is Nothing, "",
            $"<c r=""{ChrW(65 + c)}{r + 1}"" t=""inlineStr""><is><t>{Security.SecurityElement.Escape(v)}</t></is></c>"))) & "</row>")
        ' The workbook names its one sheet Mapa and links it through rId1 in workbook.xml.rels.
        WritePackage(target, New Dictionary(Of String, String) From {
            {"[Content_Types].xml", "<Types xmlns=""http://schemas.openxmlformats.org/package/2006/content-types""><Default Extension=""rels"" ContentType=""application/vnd.openxmlformats-package.relationships+xml""/><Default Extension=""xml"" ContentType=""application/xml""/><Override PartName=""/xl/workbook.xml"" ContentType=""application/vnd.openxmlformats-officedocument.spreadsheetml.sheet.main+xml""/><Override PartName=""/xl/worksheets/sheet1.xml"" ContentType=""application/vnd.openxmlformats-officedocument.spreadsheetml.worksheet+xml""/></Types>"},
            {"_rels/.rels", Rels(("rId1", "officeDocument", "xl/workbook.xml"))},
            {"xl/workbook.xml", "<workbook xmlns=""http://schemas.openxmlformats.org/spreadsheetml/2006/main"" xmlns:r=""http://schemas.openxmlformats.org/officeDocument/2006/relationships""><sheets><sheet name=""Mapa"" sheetId=""1"" r:id=""rId1""/></sheets></workbook>"},
            {"xl/_rels/workbook.xml.rels", Rels(("rId1", "worksheet", "worksheets/sheet1.xml"))},
            {"xl/worksheets/sheet1.xml", "<worksheet xmlns=""http://schemas.openxmlformats.org/spreadsheetml/2006/main""><sheetData>" & String.Concat(sheetRows) & "</sheetData></worksheet>"}})
    End Sub

    ''' <summary>Slides of text boxes, one paragraph per text.</summary>
    Public Sub MakePptx(target As String, ParamArray slides As String()())
        ' Slide ids start at 256, and slide i is linked as rId(i+1) in both presentation.xml and
        ' its relationships part. The slide size is 9144000 by 6858000 EMU, which is 10 by 7.5
        ' inches.
        Dim parts As New Dictionary(Of String, String) From {
            {"[Content_Types].xml", "<Types xmlns=""http://schemas.openxmlformats.org/package/2006/content-types""><Default Extension=""rels"" ContentType=""application/vnd.openxmlformats-package.relationships+xml""/><Default Extension=""xml"" ContentType=""application/xml""/></Types>"},
            {"_rels/.rels", Rels(("rId1", "officeDocument", "ppt/presentation.xml"))},
            {"ppt/presentation.xml", "<p:presentation xmlns:p=""http://schemas.openxmlformats.org/presentationml/2006/main"" xmlns:r=""http://schemas.openxmlformats.org/officeDocument/2006/relationships""><p:sldIdLst>" &
                String.Concat(slides.Select(Function(s, i) $"<p:sldId id=""{256 + i}"" r:id=""rId{i + 1}""/>")) & "</p:sldIdLst><p:sldSz cx=""9144000"" cy=""6858000""/></p:presentation>"},
            {"ppt/_rels/presentation.xml.rels", Rels(slides.Select(Function(s, i) ($"rId{i + 1}", "slide", $"slides/slide{i + 1}.xml")).ToArray())}}
        For i = 0 To slides.Length - 1
            ' Every slide holds one shape whose text body has one paragraph per text, each
            ' XML-escaped.
            parts($"ppt/slides/slide{i + 1}.xml") = "<p:sld xmlns:p=""http://schemas.openxmlformats.org/presentationml/2006/main"" xmlns:a=""http://schemas.openxmlformats.org/drawingml/2006/main""><p:cSld><p:spTree><p:sp><p:txBody>" &
                String.Concat(slides(i).Select(Function(t) $"<a:p><a:r><a:t>{Security.SecurityElement.Escape(t)}</a:t></a:r></a:p>")) & "</p:txBody></p:sp></p:spTree></p:cSld></p:sld>"
        Next
        WritePackage(target, parts)
    End Sub

    ''' <summary>
    ''' Returns a solid SteelBlue picture encoded in the given format. The bytes are copied out
    ''' before the Using block disposes the stream, the graphics and the bitmap.
    ''' </summary>
    Public Function MakePicture(width As Integer, height As Integer, format As Imaging.ImageFormat) As Byte()
        Using picture As New Bitmap(width, height), graphics = Drawing.Graphics.FromImage(picture), output As New MemoryStream()
            graphics.Clear(Color.SteelBlue)
            picture.Save(output, format)
            Return output.ToArray()
        End Using
    End Function
End Module
