Imports System.Security.Cryptography
Imports DrataRel

<Collection("ui")>
Public Class SharePointTests
    ''' <summary>
    ''' The site folder mirrors the host and path of Url. The manager is expected to treat it as
    ''' that site.
    ''' </summary>
    Private ReadOnly site As String = OJPath("SharePoint", "tribunal.example", "sites", "turno")
    Private Const Url As String = "https://tribunal.example/sites/turno"
    Private ReadOnly logFolder As String = Path.Combine(Path.GetTempPath(), "splog_" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' The states list collects every ConnectionStateChanged value in order, which lets tests
    ''' assert the exact sequence.
    ''' </summary>
    Private ReadOnly states As New List(Of Boolean)

    Public Sub New()
        FreshInstall()
        ' "Arquivo" is a subfolder inside the library. The file listing below must leave it out
        ' and show only the two files.
        Directory.CreateDirectory(Path.Combine(site, "Documentos", "Arquivo"))
        Directory.CreateDirectory(Path.Combine(site, "Partilhados"))
        File.WriteAllText(Path.Combine(site, "Documentos", "despacho.pdf"), "despacho")
        File.WriteAllText(Path.Combine(site, "Documentos", "nota.txt"), "nota")
    End Sub

    Private Sub StoreCredentials(user As String, password As String)
        ' User and password are joined by a line feed and protected under the current user scope,
        ' then written where the manager looks for them.
        Dim protectedBytes = ProtectedData.Protect(Text.Encoding.UTF8.GetBytes(user & vbLf & password), Nothing, DataProtectionScope.CurrentUser)
        File.WriteAllBytes(OJPath("ExportarEmails", "config", "sharepoint.cred"), protectedBytes)
    End Sub

    Private Function Connected(Optional siteUrl As String = Url) As TrnMagSharePointManager
        Dim manager As New TrnMagSharePointManager(New TrnMagLogger(logFolder))
        AddHandler manager.ConnectionStateChanged, Sub(state) states.Add(state)
        ' Connected asserts that the connection succeeds, so any test using it fails at once
        ' without credentials.
        Assert.True(manager.ConnectToSharePoint(siteUrl).Result)
        Return manager
    End Function

    <Fact>
    Public Sub Connecting_needs_stored_credentials_and_an_existing_site()
        Dim manager As New TrnMagSharePointManager(New TrnMagLogger(logFolder))
        AddHandler manager.ConnectionStateChanged, Sub(state) states.Add(state)
        ' Without stored credentials the connection fails before any state change is raised, so
        ' states stays empty.
        Assert.False(manager.ConnectToSharePoint(Url).Result)
        Assert.Empty(states)

        StoreCredentials("oficial", "segredo")
        Assert.True(manager.ConnectToSharePoint(Url).Result)
        ' With credentials, connecting to a site folder that does not exist fails and raises
        ' False. This gives the sequence True then False.
        Assert.False(manager.ConnectToSharePoint("https://tribunal.example/sites/outro").Result)
        Assert.Equal({True, False}, states)
    End Sub

    <Fact>
    Public Sub Libraries_and_their_files_are_listed()
        StoreCredentials("oficial", "segredo")
        Dim manager = Connected()
        Dim loaded As List(Of String) = Nothing
        AddHandler manager.LibrariesLoaded, Sub(libraries) loaded = libraries
        ' The call returns the libraries and also raises LibrariesLoaded with the same names, both
        ' in this order.
        Assert.Equal({"Documentos", "Partilhados"}, manager.LoadLibraries().Result)
        Assert.Equal({"Documentos", "Partilhados"}, loaded)
        Dim counts As New List(Of Integer)
        AddHandler manager.FilesLoaded, Sub(count) counts.Add(count)
        Dim files = manager.LoadFiles("Documentos").Result
        Assert.Equal({"despacho.pdf", "nota.txt"}, files.Select(Function(f) f.FileName))
        Assert.Equal("/sites/turno/Documentos/despacho.pdf", files(0).RelativeUrl)
        ' Modified must match the local file's last write time exactly.
        Assert.Equal(File.GetLastWriteTime(Path.Combine(site, "Documentos", "nota.txt")), files(1).Modified.Value)
        ' FilesLoaded fires once, with 2: two files, and the subfolder not counted.
        Assert.Equal({2}, counts)
    End Sub

    <Fact>
    Public Sub Files_are_downloaded_and_uploaded_and_a_quick_repeat_is_not_sent_again()
        StoreCredentials("oficial", "segredo")
        Dim manager = Connected()
        Dim local = Path.Combine(Home, "copia.pdf")
        Assert.True(manager.DownloadFile("/sites/turno/Documentos/despacho.pdf", local).Result)
        Assert.Equal("despacho", File.ReadAllText(local))

        Dim upload = Path.Combine(Home, "relatorio.pdf")
        File.WriteAllText(upload, "relatorio")
        Assert.True(manager.UploadFile(upload, "Partilhados").Result)
        Dim uploaded = Path.Combine(site, "Partilhados", "relatorio.pdf")
        Assert.Equal("relatorio", File.ReadAllText(uploaded))
        ' The uploaded copy is deleted, so a second transfer would bring it back.
        File.Delete(uploaded)
        Assert.True(manager.UploadFile(upload, "Partilhados").Result)
        ' The repeat still returns True, yet the file stays absent. A quick repeat upload counts
        ' as success without being sent.
        Assert.False(File.Exists(uploaded))

        Dim held = Path.Combine(Home, "aberto.pdf")
        File.WriteAllText(held, "aberto")
        ' The file stays open for reading with FileShare.Read during the upload, so the upload
        ' must open it in a mode that shares reads.
        Using reader As New FileStream(held, FileMode.Open, FileAccess.Read, FileShare.Read)
            Assert.True(manager.UploadFile(held, "Partilhados").Result)
        End Using
        Assert.Equal("aberto", File.ReadAllText(Path.Combine(site, "Partilhados", "aberto.pdf")))
    End Sub

    <Fact>
    Public Sub Logger_writes_an_error_entry_with_source_message_and_inner_message()
        Dim logger As New TrnMagLogger(logFolder)
        logger.LogError("UploadFile", New InvalidOperationException("Falhou o envio", New IOException("Disco cheio")))
        ' The log is one file per day, named "TurnoMag_" plus the current date in yyyy-MM-dd form,
        ' inside the logger's folder.
        Dim log = File.ReadAllText(Path.Combine(logFolder, $"TurnoMag_{DateTime.Now:yyyy-MM-dd}.log"))
        Assert.Contains("ERROR in UploadFile", log)
        Assert.Contains("Message: Falhou o envio", log)
        Assert.Contains("Inner Exception: Disco cheio", log)
    End Sub
End Class
