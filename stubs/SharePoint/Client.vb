' Stand-in for Microsoft.SharePoint.Client: no SharePoint server or client package can be had here,
' and the sign-in is not rebuilt. A site is a folder, Documents/OJTools/SharePoint/<host>/<path of
' the site URL>; its lists (libraries) are its subfolders and their items are the files and folders
' in them. Loads and queued work run when ExecuteQueryAsync is called, which fails when the site
' folder does not exist.
Imports System.IO
Imports System.Security

Namespace Microsoft.SharePoint.Client
    ''' <summary>
    ''' Maps a site onto local folders. ClientContext locates the site folder, lists and files
    ''' derive their paths from it, and GetItems, Files.Add and OpenBinaryStream queue work that
    ''' ExecuteQueryAsync runs in order.
    ''' </summary>
    Public Enum FileSystemObjectType
        Invalid = -1
        File = 0
        Folder = 1
    End Enum

    Public Class SharePointOnlineCredentials
        Public Sub New(username As String, password As SecureString)
            ' Only checks that both values are given; nothing is sent or verified.
            If String.IsNullOrEmpty(username) OrElse password Is Nothing OrElse password.Length = 0 Then
                Throw New ArgumentException("User name and password are required")
            End If
        End Sub
    End Class

    Public Class ClientContext
        Implements IDisposable
        Friend ReadOnly HostFolder As String
        Friend ReadOnly SiteFolder As String
        Friend ReadOnly Pending As New List(Of Action)
        Public Property Credentials As Object
        Public ReadOnly Property Web As Web

        Public Sub New(webFullUrl As String)
            Dim url As New Uri(webFullUrl)
            HostFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "OJTools", "SharePoint", url.Host)
            SiteFolder = Path.Combine(HostFolder, Uri.UnescapeDataString(url.AbsolutePath).Trim("/"c))
            Web = New Web(Me, url.AbsolutePath.TrimEnd("/"c))
        End Sub

        ''' <summary>
        ''' Does nothing: values are filled by the queued work or read directly, with no separate
        ''' load step.
        ''' </summary>
        Public Sub Load(clientObject As Object)
        End Sub

        Public Function ExecuteQueryAsync() As Task
            Return Task.Run(Sub()
                                If Not Directory.Exists(SiteFolder) Then
                                    Throw New WebException($"The remote server returned an error: (404) Not Found. ({SiteFolder})")
                                End If
                                ' The queue is emptied before any action runs, so if one action
                                ' throws, the actions after it are lost rather than kept for a
                                ' later call.
                                Dim work = Pending.ToList()
                                Pending.Clear()
                                work.ForEach(Sub(a) a())
                            End Sub)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class WebException
        Inherits Exception
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class Web
        Private ReadOnly context As ClientContext
        Friend ReadOnly ServerRelativeUrl As String
        Public ReadOnly Property Lists As ListCollection

        Friend Sub New(context As ClientContext, serverRelativeUrl As String)
            Me.context = context
            Me.ServerRelativeUrl = serverRelativeUrl
            Lists = New ListCollection(context)
        End Sub

        Public Function GetFileByServerRelativeUrl(serverRelativeUrl As String) As File
            Return New File(context, Path.Combine(context.HostFolder, Uri.UnescapeDataString(serverRelativeUrl).TrimStart("/"c)))
        End Function
    End Class

    Public Class ListCollection
        Implements IEnumerable(Of List)
        Private ReadOnly context As ClientContext

        Friend Sub New(context As ClientContext)
            Me.context = context
        End Sub

        Public Function GetByTitle(title As String) As List
            Return New List(context, title)
        End Function

        Public Function GetEnumerator() As IEnumerator(Of List) Implements IEnumerable(Of List).GetEnumerator
            Return Directory.GetDirectories(context.SiteFolder).OrderBy(Function(d) d).
                Select(Function(d) New List(context, Path.GetFileName(d))).GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class List
        Private ReadOnly context As ClientContext
        Public ReadOnly Property Title As String
        Public ReadOnly Property RootFolder As Folder

        Friend Sub New(context As ClientContext, title As String)
            Me.context = context
            Me.Title = title
            RootFolder = New Folder(context, Path.Combine(context.SiteFolder, title))
        End Sub

        ''' <summary>
        ''' The query is ignored. Only the top-level files and folders of the library folder are
        ''' listed, in path order, and only once ExecuteQueryAsync runs.
        ''' </summary>
        Public Function GetItems(query As CamlQuery) As ListItemCollection
            Dim items As New ListItemCollection()
            context.Pending.Add(Sub()
                                    For Each entry In Directory.GetFileSystemEntries(RootFolder.LocalPath).OrderBy(Function(e) e)
                                        items.Items.Add(New ListItem(entry, $"{context.Web.ServerRelativeUrl}/{Title}/{Path.GetFileName(entry)}"))
                                    Next
                                End Sub)
            Return items
        End Function
    End Class

    Public Class CamlQuery
    End Class

    Public Class ListItemCollection
        Implements IEnumerable(Of ListItem)
        Friend ReadOnly Items As New List(Of ListItem)

        Public Function GetEnumerator() As IEnumerator(Of ListItem) Implements IEnumerable(Of ListItem).GetEnumerator
            Return Items.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class ListItem
        Public ReadOnly Property FileSystemObjectType As FileSystemObjectType
        Public ReadOnly Property FieldValues As New Dictionary(Of String, Object)

        Friend Sub New(localPath As String, serverRelativeUrl As String)
            Dim isFolder = Directory.Exists(localPath)
            FileSystemObjectType = If(isFolder, FileSystemObjectType.Folder, FileSystemObjectType.File)
            FieldValues("FileLeafRef") = Path.GetFileName(localPath)
            FieldValues("FileRef") = serverRelativeUrl
            FieldValues("Created") = If(isFolder, Directory.GetCreationTime(localPath), System.IO.File.GetCreationTime(localPath))
            FieldValues("Modified") = If(isFolder, Directory.GetLastWriteTime(localPath), System.IO.File.GetLastWriteTime(localPath))
        End Sub
    End Class

    Public Class Folder
        Friend ReadOnly LocalPath As String
        Public ReadOnly Property Files As FileCollection

        Friend Sub New(context As ClientContext, localPath As String)
            Me.LocalPath = localPath
            Files = New FileCollection(context, localPath)
        End Sub
    End Class

    Public Class FileCollection
        Private ReadOnly context As ClientContext
        Private ReadOnly folderPath As String

        Friend Sub New(context As ClientContext, folderPath As String)
            Me.context = context
            Me.folderPath = folderPath
        End Sub

        ''' <summary>
        ''' The stream is read only when ExecuteQueryAsync runs, so it must stay open until then.
        ''' </summary>
        Public Function Add(parameters As FileCreationInformation) As File
            Dim target = Path.Combine(folderPath, parameters.Url)
            context.Pending.Add(Sub()
                                    If Not parameters.Overwrite AndAlso System.IO.File.Exists(target) Then
                                        Throw New IOException($"A file with the name {parameters.Url} already exists.")
                                    End If
                                    Using output = System.IO.File.Create(target)
                                        parameters.ContentStream.CopyTo(output)
                                    End Using
                                End Sub)
            Return New File(context, target)
        End Function
    End Class

    Public Class FileCreationInformation
        Public Property ContentStream As Stream
        Public Property Url As String
        Public Property Overwrite As Boolean
    End Class

    Public Class File
        Private ReadOnly context As ClientContext
        Private ReadOnly localPath As String

        Friend Sub New(context As ClientContext, localPath As String)
            Me.context = context
            Me.localPath = localPath
        End Sub

        Public Function OpenBinaryStream() As ClientResult(Of Stream)
            Dim result As New ClientResult(Of Stream)()
            context.Pending.Add(Sub() result.Value = New MemoryStream(System.IO.File.ReadAllBytes(localPath)))
            Return result
        End Function
    End Class

    Public Class ClientResult(Of T)
        Public Property Value As T
    End Class
End Namespace
