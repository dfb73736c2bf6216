' Stand-in for Microsoft.Office.Interop.PowerPoint: no PowerPoint runs here. A presentation is the
' text of its slides.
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
        Public Function Open(FileName As String, Optional [ReadOnly] As MsoTriState = MsoTriState.msoFalse, Optional Untitled As MsoTriState = MsoTriState.msoFalse, Optional WithWindow As MsoTriState = MsoTriState.msoTrue) As Presentation
            Throw New NotImplementedException("PowerPoint stand-in: opening presentations")
        End Function
    End Class

    Public Class Presentation
        Public Sub ExportAsFixedFormat(Path As String, FixedFormatType As PpFixedFormatType, Optional Intent As PpFixedFormatIntent = PpFixedFormatIntent.ppFixedFormatIntentScreen,
                                       Optional FrameSlides As MsoTriState = MsoTriState.msoFalse, Optional HandoutOrder As PpPrintHandoutOrder = PpPrintHandoutOrder.ppPrintHandoutVerticalFirst,
                                       Optional OutputType As PpPrintOutputType = PpPrintOutputType.ppPrintOutputSlides, Optional PrintHiddenSlides As MsoTriState = MsoTriState.msoFalse,
                                       Optional PrintRange As Object = Nothing, Optional RangeType As PpPrintRangeType = PpPrintRangeType.ppPrintAll, Optional SlideShowName As String = "",
                                       Optional IncludeDocProperties As Boolean = False, Optional KeepIRMSettings As Boolean = True, Optional DocStructureTags As Boolean = True,
                                       Optional BitmapMissingFonts As Boolean = True, Optional UseISO19005_1 As Boolean = False)
            Throw New NotImplementedException("PowerPoint stand-in: PDF export")
        End Sub

        Public Sub Close()
        End Sub
    End Class
End Namespace
