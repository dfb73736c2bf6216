''' <summary>
''' One file of a SharePoint library as TrnMagSharePointManager.LoadFiles lists it.
''' </summary>
Public Class SharePointFile
    Public Property FileName As String
    Public Property RelativeUrl As String
    Public Property Created As DateTime?
    Public Property Modified As DateTime?
    Public Property IsFolder As Boolean
End Class
