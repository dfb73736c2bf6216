' Stand-in for Microsoft.Office.Interop.PowerPoint: no PowerPoint runs here. A presentation is the
' text of its slides.
Imports System.IO.Compression
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Core

Namespace Microsoft.Office.Interop.PowerPoint
    Public Enum PpFixedFormatType
        ppFixedFormatTypePDF = 2
    End Enum
    Public Enum PpFixedFormatIntent
        ppFixedFormatIntentScreen = 1
    End Enum
    Public Enum PpPrintHandoutOrder
        ppPrintHandoutVerticalFirst = 1
    End Enum
    Public Enum PpPrintOutputType
        ppPrintOutputSlides = 1
    End Enum
    Public Enum PpPrintRangeType
        ppPrintAll = 1
    End Enum

    Public Class Application
        Public ReadOnly Property Presentations As New Presentations()

        Public Sub Quit()
        End Sub
    End Class

    Public Class Presentations
        ''' <summary>Reads the slides' text from a .pptx package, in the presentation's slide order.</summary>
        Public Function Open(FileName As String, Optional [ReadOnly] As MsoTriState = MsoTriState.msoFalse, Optional Untitled As MsoTriState = MsoTriState.msoFalse, Optional WithWindow As MsoTriState = MsoTriState.msoTrue) As Presentation
            If Not Path.GetExtension(FileName).Equals(".pptx", StringComparison.OrdinalIgnoreCase) Then
                Throw New COMException($"PowerPoint cannot open {FileName}: the file format is not supported by this stand-in.")
            End If
            ' ReadOnly, Untitled and WithWindow are ignored; PowerPoint opens the presentation
            ' with those settings.
            Dim presentation As New Presentation()
            Using package = ZipFile.OpenRead(FileName)
                Dim main = OfficeFiles.XmlPart(package, "ppt/presentation.xml")
                Dim slideSize = main.Root.Element(OfficeFiles.PresentationML + "sldSz")
                If slideSize IsNot Nothing Then
                    presentation.Size = New iText.Kernel.Geom.PageSize(CSng(slideSize.Attribute("cx").Value) / 12700, CSng(slideSize.Attribute("cy").Value) / 12700)
                End If
                Dim targets = OfficeFiles.Relationships(package, "ppt/", "ppt/_rels/presentation.xml.rels")
                For Each slideId In main.Descendants(OfficeFiles.PresentationML + "sldId")
                    Dim slide = OfficeFiles.XmlPart(package, targets(slideId.Attribute(OfficeFiles.RelationshipsML + "id").Value))
                    presentation.Slides.Add(slide.Descendants(OfficeFiles.DrawingML + "p").
                        Select(Function(p) String.Concat(p.Descendants(OfficeFiles.DrawingML + "t").Select(Function(t) t.Value))).
                        Where(Function(t) t <> "").ToList())
                Next
            End Using
            Return presentation
        End Function
    End Class

    Public Class Presentation
        Friend Size As New iText.Kernel.Geom.PageSize(720, 540)
        Friend ReadOnly Slides As New List(Of List(Of String))

        ''' <summary>One page per slide, of the slide's size: its first text as the title, then the rest.</summary>
        Public Sub ExportAsFixedFormat(Path As String, FixedFormatType As PpFixedFormatType, Optional Intent As PpFixedFormatIntent = PpFixedFormatIntent.ppFixedFormatIntentScreen,
                                       Optional FrameSlides As MsoTriState = MsoTriState.msoFalse, Optional HandoutOrder As PpPrintHandoutOrder = PpPrintHandoutOrder.ppPrintHandoutVerticalFirst,
                                       Optional OutputType As PpPrintOutputType = PpPrintOutputType.ppPrintOutputSlides, Optional PrintHiddenSlides As MsoTriState = MsoTriState.msoFalse,
                                       Optional PrintRange As Object = Nothing, Optional RangeType As PpPrintRangeType = PpPrintRangeType.ppPrintAll, Optional SlideShowName As String = "",
                                       Optional IncludeDocProperties As Boolean = False, Optional KeepIRMSettings As Boolean = True, Optional DocStructureTags As Boolean = True,
                                       Optional BitmapMissingFonts As Boolean = True, Optional UseISO19005_1 As Boolean = False)
            ' Every option is ignored, so hidden slides are exported too, which PowerPoint leaves
            ' out when PrintHiddenSlides is msoFalse. Pictures, shapes and layout are not drawn,
            ' only text.
            Using flow As New PageFlow(Path, Size, 36)
                For Each slide In Slides
                    flow.NewPage()
                    For i = 0 To slide.Count - 1
                        flow.Text(slide(i), bold:=i = 0, fontSize:=If(i = 0, 24, 14))
                    Next
                Next
            End Using
        End Sub

        ''' <summary>
        ''' Does nothing here; PowerPoint's Close closes the presentation.
        ''' </summary>
        Public Sub Close()
        End Sub
    End Class
End Namespace
