' Connects to a SharePoint Online site with stored credentials, then lists libraries and files,
' downloads files to disk and uploads local files through one shared ClientContext.
' ConnectToSharePoint has to succeed first, because every other remote call uses the context it
' creates. Progress is reported to listeners through events, and failures are logged. Most methods
' report failure as False or an empty list, while LoadLibraries rethrows. Uploads are limited to
' one at a time and skip a repeat of the same path within five seconds.
Imports Microsoft.SharePoint.Client
Imports System.Security

Public Class TrnMagSharePointManager
    Implements IDisposable

    ''' <summary>
    ''' Created by ConnectToSharePoint and used by every remote call; it is Nothing before the first
    ''' connection and after Dispose.
    ''' </summary>
    Private _clientContext As ClientContext
    Private _logger As TrnMagLogger
    ''' <summary>
    ''' Set before the first Await in UploadFile and cleared in its Finally block, so a failed
    ''' upload never blocks later ones.
    ''' </summary>
    Private _isUploading As Boolean = False
    ''' <summary>
    ''' Path and time of the last successful upload, used by the five-second repeat check; the
    ''' MinValue start makes the elapsed time huge, so the first upload is never skipped.
    ''' </summary>
    Private _lastUploadedFile As String = ""
    Private _lastUploadTime As DateTime = DateTime.MinValue

    ' Events
    Public Event ConnectionStateChanged(isConnected As Boolean)
    Public Event LibrariesLoaded(libraries As List(Of String))
    Public Event FilesLoaded(fileCount As Integer)

    Public Sub New(logger As TrnMagLogger)
        _logger = logger
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If _clientContext IsNot Nothing Then
            Try
                _clientContext.Dispose()
            Catch ex As Exception
                _logger.LogError("Dispose", ex)
            Finally
                ' Cleared even when Dispose throws, so a second Dispose call does nothing.
                _clientContext = Nothing
            End Try
        End If
    End Sub

    Public Async Function ConnectToSharePoint(sharePointUrl As String) As Task(Of Boolean)
        Try
            Dim credentials = SecureCredentialsManager.GetCredentials()
            Dim username As String = credentials.Item1
            Dim password As String = credentials.Item2

            ' Missing credentials return False without raising ConnectionStateChanged.
            If String.IsNullOrEmpty(username) OrElse String.IsNullOrEmpty(password) Then
                Return False
            End If

            ' Create secure string from password
            Dim securePassword As New SecureString()
            ' The password is copied character by character because SharePointOnlineCredentials
            ' takes a SecureString.
            For Each c As Char In password
                securePassword.AppendChar(c)
            Next

            ' Connect to SharePoint, releasing the context of an earlier connection
            _clientContext?.Dispose()
            _clientContext = New ClientContext(sharePointUrl)
            _clientContext.Credentials = New SharePointOnlineCredentials(username, securePassword)

            ' Test connection
            _clientContext.Load(_clientContext.Web)
            ' Loading Web forces a real round trip, so a bad URL or bad credentials throw here and
            ' reach the Catch, which raises ConnectionStateChanged(False).
            Await _clientContext.ExecuteQueryAsync()

            RaiseEvent ConnectionStateChanged(True)
            _logger.LogMessage("Connected to SharePoint")

            Return True
        Catch ex As Exception
            _logger.LogError("ConnectToSharePoint", ex)
            RaiseEvent ConnectionStateChanged(False)
            Return False
        End Try
    End Function

    Public Async Function LoadFiles(libraryName As String) As Task(Of List(Of SharePointFile))
        Dim result As New List(Of SharePointFile)
        Try
            Dim library As List = _clientContext.Web.Lists.GetByTitle(libraryName)
            Dim query As New CamlQuery()
            ' An empty CamlQuery returns every item in the library, folders included; the loop
            ' skips the folders.
            Dim listItems As ListItemCollection = library.GetItems(query)
            _clientContext.Load(listItems)
            Await _clientContext.ExecuteQueryAsync()

            For Each item As ListItem In listItems
                ' Skip folders
                If item.FileSystemObjectType = FileSystemObjectType.Folder Then
                    Continue For
                End If

                ' Get file properties
                Dim file As New SharePointFile With {
                    .FileName = If(item IsNot Nothing AndAlso item.FieldValues.ContainsKey("FileLeafRef"),
                                 item.FieldValues("FileLeafRef")?.ToString(), "Unknown"),
                    .RelativeUrl = If(item IsNot Nothing AndAlso item.FieldValues.ContainsKey("FileRef"),
                                    item.FieldValues("FileRef")?.ToString(), ""),
                    .Created = If(item IsNot Nothing AndAlso item.FieldValues.ContainsKey("Created"),
                                DirectCast(item.FieldValues("Created"), DateTime?), DateTime.MinValue),
                    .Modified = If(item IsNot Nothing AndAlso item.FieldValues.ContainsKey("Modified"),
                                 DirectCast(item.FieldValues("Modified"), DateTime?), DateTime.MinValue),
                    .IsFolder = (item.FileSystemObjectType = FileSystemObjectType.Folder)
                }

                ' An item without FileRef gets an empty RelativeUrl and is dropped here, while a
                ' missing FileLeafRef becomes "Unknown" and is kept. IsFolder is False for every
                ' kept entry, since folders were skipped earlier.
                If Not String.IsNullOrEmpty(file.FileName) AndAlso Not String.IsNullOrEmpty(file.RelativeUrl) Then
                    result.Add(file)
                End If
            Next

            RaiseEvent FilesLoaded(result.Count)
            _logger.LogMessage($"Loaded {result.Count} files from SharePoint library: {libraryName}")
        Catch ex As Exception
            _logger.LogError("LoadFiles", ex)
        End Try
        ' On failure, this holds the entries added before the error and FilesLoaded is not raised.
        Return result
    End Function

    Public Async Function DownloadFile(fileUrl As String, localPath As String) As Task(Of Boolean)
        Try
            Dim file As File = _clientContext.Web.GetFileByServerRelativeUrl(fileUrl)
            _clientContext.Load(file)
            ' The first round trip loads the file and throws if the URL does not exist. The second
            ' fills the stream result, whose Value is only usable after it.
            Await _clientContext.ExecuteQueryAsync()

            ' FileMode.Create truncates any existing file at localPath.
            Using fileStream As New System.IO.FileStream(localPath, IO.FileMode.Create)
                Dim fileInfo As ClientResult(Of IO.Stream) = file.OpenBinaryStream()
                Await _clientContext.ExecuteQueryAsync()
                Await CopyStreamAsync(fileInfo.Value, fileStream)
            End Using

            Return True
        Catch ex As Exception
            _logger.LogError("DownloadFile", ex)
            Return False
        End Try
    End Function

    Public Async Function UploadFile(filePath As String, libraryName As String) As Task(Of Boolean)
        ' Prevent concurrent uploads
        If _isUploading Then Return False

        ' Don't upload the same file repeatedly within 5 seconds
        If filePath = _lastUploadedFile AndAlso (DateTime.Now - _lastUploadTime).TotalSeconds < 5 Then
            ' A skipped repeat still reports True. For example, uploading the same path at
            ' 10:00:00 and again at 10:00:03 (3 < 5) skips the second, while a try at 10:00:06
            ' uploads again.
            Return True
        End If

        _isUploading = True

        Try
            Dim targetLibrary As List = _clientContext.Web.Lists.GetByTitle(libraryName)
            ' Read access alone, so a read-only file or one another program has open can be sent.
            Using fileStream As New System.IO.FileStream(filePath, IO.FileMode.Open, IO.FileAccess.Read)
                Dim fileName As String = System.IO.Path.GetFileName(filePath)
                Dim fileCreationInfo As New FileCreationInformation With {
                    .ContentStream = fileStream,
                    .Url = fileName,
                    .Overwrite = True
                }
                ' The Url is only the file name, so the file lands in the library's root folder
                ' and replaces any file with that name. The query runs inside the Using block so
                ' the stream is still open when its content is sent.
                targetLibrary.RootFolder.Files.Add(fileCreationInfo)
                Await _clientContext.ExecuteQueryAsync()

                ' Record this upload
                _lastUploadedFile = filePath
                _lastUploadTime = DateTime.Now
            End Using

            Return True
        Catch ex As Exception
            _logger.LogError("UploadFile", ex)
            Return False
        Finally
            _isUploading = False
        End Try
    End Function

    Private Async Function CopyStreamAsync(source As IO.Stream, destination As IO.Stream) As Task
        ' VB array bounds are upper indexes, so this holds 81920 bytes.
        Dim buffer(81919) As Byte ' 80KB buffer
        Dim bytesRead As Integer

        Do
            ' ReadAsync returns 0 at the end of the stream, which ends the loop. Writing only
            ' bytesRead bytes keeps a short last chunk from adding stale buffer data.
            bytesRead = Await source.ReadAsync(buffer, 0, buffer.Length)
            If bytesRead > 0 Then
                Await destination.WriteAsync(buffer, 0, bytesRead)
            End If
        Loop While bytesRead > 0
    End Function

    Public Async Function LoadLibraries() As Task(Of List(Of String))
        Try
            Dim lists = _clientContext.Web.Lists
            _clientContext.Load(lists)
            Await _clientContext.ExecuteQueryAsync()

            ' Takes the title of every list in the web, not only document libraries.
            Dim libraries = lists.Select(Function(l) l.Title).ToList()

            RaiseEvent LibrariesLoaded(libraries)
            Return libraries
        Catch ex As Exception
            _logger.LogError("LoadLibraries", ex)
            ' Unlike the other methods, this rethrows after logging, so callers must handle the
            ' exception.
            Throw
        End Try
    End Function
End Class
