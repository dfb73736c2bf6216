' Builds a per-user folder tree under Documents\OJTools\ExportarEmails and fills it with files
' shipped in a Resources folder beside the running assembly. The qpdf executables and DLLs go to
' qpdf, helper executables go to qpdf\sync, and text files go to config. Every path property
' recomputes its value from the user's Documents folder on each access. CreateDirectories is meant
' to run before CopyResourceFiles, because File.Copy does not create a missing target folder.
' Neither public method throws to its caller for folder or copy errors; those are appended to a
' shared log file instead.
Imports System.IO
Public Class InstallationManager
    ' Base Paths
    Private Shared ReadOnly Property MyDocumentsPath As String
        Get
            Return Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        End Get
    End Property

    Private Shared ReadOnly Property BasePath As String
        Get
            ' For example, a Documents folder of D:\Docs gives D:\Docs\OJTools\ExportarEmails as
            ' the root for all the other paths.
            Return Path.Combine(MyDocumentsPath, "OJTools", "ExportarEmails")
        End Get
    End Property

    Private Shared ReadOnly Property TargetDirectoryQpdf As String
        Get
            Return Path.Combine(BasePath, "qpdf")
        End Get
    End Property

    Private Shared ReadOnly Property TargetDirectoryConfig As String
        Get
            Return Path.Combine(BasePath, "config")
        End Get
    End Property

    Private Shared ReadOnly Property TargetDirectorySync As String
        Get
            ' sync is nested inside the qpdf folder, not directly under the base path.
            Return Path.Combine(TargetDirectoryQpdf, "sync")
        End Get
    End Property

    Private Shared ReadOnly Property TargetDirectoryTemp As String
        Get
            Return Path.Combine(BasePath, "temp")
        End Get
    End Property
    ' Get a list of required directories
    Private Shared Function GetDirectories() As String()
        ' Directory.CreateDirectory also creates any missing parents, so this order is not needed
        ' for correctness. The temp folder is created here, but nothing in this class copies into
        ' it.
        Return New String() {BasePath, TargetDirectoryQpdf, TargetDirectoryConfig, TargetDirectorySync, TargetDirectoryTemp}
    End Function

    ' Create required directories
    Public Shared Sub CreateDirectories()
        ' A single Try wraps the whole loop, so the first failure stops the remaining folders from
        ' being created and is logged only once.
        Try
            For Each dirPath In GetDirectories()
                If Not Directory.Exists(dirPath) Then
                    Directory.CreateDirectory(dirPath)
                End If
            Next
        Catch ex As Exception
            LogError($"Error creating directories: {ex.Message}")
        End Try
    End Sub

    ' Copy resource files
    Public Shared Sub CopyResourceFiles()
        ' This path is computed outside the Try, so an exception while resolving it reaches the
        ' caller instead of the log.
        Dim resourcesPath As String = Path.Combine(Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location), "Resources")


        Try
            ' Copy QPDF and synchronization files
            CopyFilesToDirectory(GetQpdfFiles(), resourcesPath, TargetDirectoryQpdf)
            ' The sync copy depends on the qpdf\sync folder existing, since CopyFilesToDirectory
            ' never creates folders.
            CopyFilesToDirectory(GetSyncFiles(), resourcesPath, TargetDirectorySync)

            ' Copy configuration files
            CopyFilesToDirectory(GetConfigFiles(), resourcesPath, TargetDirectoryConfig)
        Catch ex As Exception
            LogError($"Error copying files: {ex.Message}")
        End Try
    End Sub

    ' Copy files to a specific directory
    Private Shared Sub CopyFilesToDirectory(files As String(), sourceDir As String, targetDir As String)
        For Each fileName In files
            Dim sourcePath As String = Path.Combine(sourceDir, fileName)
            Dim targetPath As String = Path.Combine(targetDir, fileName)

            ' Errors are caught per file, so one locked or unreadable file is logged and the rest
            ' of the list is still copied.
            Try
                If File.Exists(sourcePath) Then
                    Dim shouldCopy = True

                    If File.Exists(targetPath) Then
                        Dim sourceModifiedDate = File.GetLastWriteTime(sourcePath)
                        Dim targetModifiedDate = File.GetLastWriteTime(targetPath)
                        ' A copy happens only when the bundled file is strictly newer. For
                        ' example, source 10:00 and target 09:00 copies, while equal times or a
                        ' newer target keep the existing file.
                        shouldCopy = sourceModifiedDate > targetModifiedDate
                    End If

                    If shouldCopy Then
                        ' Overwrite must be True because this point is also reached when an older
                        ' target exists.
                        File.Copy(sourcePath, targetPath, True)
                    End If
                Else
                    ' A missing bundled file is only logged and does not stop the loop.
                    LogError($"Source file not found: {sourcePath}")
                End If
            Catch ex As Exception
                LogError($"Error copying file {fileName}: {ex.Message}")
            End Try
        Next
    End Sub

    ' Log errors to a file
    Private Shared Sub LogError(message As String)
        ' Logs to the shared ProgramData folder, not per user. A failed write is swallowed, so it
        ' never escapes the catch blocks that call this.
        Try
            ' DateTime.Now is written in local time, using the current culture's default format.
            File.AppendAllText(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "OJTools_InstallLog.txt"), $"{DateTime.Now}: {message}{Environment.NewLine}")
        Catch
        End Try
    End Sub

    ' Helper functions for file lists
    Private Shared Function GetQpdfFiles() As String()
        ' All these files land together in the qpdf folder, so the DLLs sit beside qpdf.exe in its
        ' application directory.
        Return New String() {"zlib-flate.exe", "concrt140.dll", "fix-qdf.exe", "msvcp140.dll", "msvcp140_1.dll", "msvcp140_2.dll", "msvcp140_atomic_wait.dll", "msvcp140_codecvt_ids.dll", "qpdf.exe", "qpdf29.dll", "vcruntime140.dll", "vcruntime140_1.dll"}
    End Function

    Private Shared Function GetSyncFiles() As String()
        Return New String() {"syncSCnuipc.exe", "syncSCreferencia.exe", "sc_nuipc1.exe", "sc_referencia1.exe", "uploadpdf.exe", "syncSCnuipcF4.exe", "SCAreaProcessual.exe", "SCApresentante.exe", "SCMagistrado.exe", "SCObservacoes.exe", "SCUnidadeOrganicaV1.exe", "registarpd.exe", "registarpr.exe", "registarar.exe", "registarav.exe", "checkpd.exe", "registartipo.exe", "sc_tipopapel.exe"}
    End Function

    Private Shared Function GetConfigFiles() As String()
        ' These text files are refreshed only when the bundled copy is newer, so a config file
        ' edited later in place is kept on later runs.
        Return New String() {"regex_nuipc.txt", "regex_ref.txt", "f7alertas.txt"}
    End Function

End Class
