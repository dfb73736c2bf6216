' Drives one hidden Word instance that edits a temporary copy of a template, exports it to PDF,
' and joins PDFs with iText. InitializeNewDocument has to run first, and AddTextToDocument calls
' it on demand. It tears down any earlier Word session, copies template.docx to a uniquely named
' working file and blanks its placeholders. Text and a signature block are appended by rewriting
' the whole document content and saving, and each append raises DocumentChanged. MergePdfFiles
' remembers its last result to absorb repeated calls, and CleanupWordObjects releases the COM
' objects and deletes the working file.
Imports System.IO
Imports System.Runtime.InteropServices
Imports iText.Kernel.Pdf
Imports Microsoft.Office.Interop
Imports Microsoft.Win32

Public Class TrnMagDocumentManager
    ''' <summary>
    ''' This field and the next two are set together by InitializeNewDocument and cleared by
    ''' CleanupWordObjects; the other methods treat a Nothing document as "not initialized".
    ''' </summary>
    Private _wordApp As Word.Application = Nothing
    Private _currentWorkingDoc As Word.Document = Nothing
    Private _workingFilePath As String = Nothing
    ''' <summary>
    ''' Becomes True after any text or signature is added, even though each add also saves the
    ''' working file; only InitializeNewDocument sets it back to False.
    ''' </summary>
    Private _hasUnsavedChanges As Boolean = False
    ''' <summary>
    ''' This field and the next three hold the state that MergePdfFiles uses to short-circuit
    ''' repeated or reentrant calls.
    ''' </summary>
    Private _lastMergedFile As String = ""
    Private _lastDespachoFile As String = ""
    Private _lastMergeTime As DateTime = DateTime.MinValue
    Private _isMerging As Boolean = False
    Private ReadOnly _logger As TrnMagLogger
    Private ReadOnly _tempPath As String
    Private ReadOnly _templatePath As String

    ' Events
    Public Event DocumentChanged(hasChanges As Boolean)
    Public Event DocumentInitialized(success As Boolean)
    Public Event TextAdded(success As Boolean)

    Public ReadOnly Property HasUnsavedChanges As Boolean
        Get
            Return _hasUnsavedChanges
        End Get
    End Property

    Public Sub New(tempPath As String, templatePath As String, logger As TrnMagLogger)
        _tempPath = tempPath
        _templatePath = templatePath
        _logger = logger
    End Sub

    Public Function InitializeNewDocument() As Boolean
        Try
            ' First cleanup any existing Word instance
            CleanupWordObjects()

            ' Reset merge tracking
            ResetMergeTracking()

            ' Find template file
            Dim templateFile = Path.Combine(_templatePath, "template.docx")
            ' The template is checked before Word is started, so a missing template does not
            ' launch a Word process.
            If Not File.Exists(templateFile) Then
                Throw New FileNotFoundException($"Template file not found: {templateFile}")
            End If

            ' Create new Word instance
            _wordApp = New Word.Application()
            _wordApp.Visible = False

            ' Create working file path
            _workingFilePath = Path.Combine(_tempPath, $"working_despacho_{Guid.NewGuid()}.docx")

            ' Copy template to working file
            File.Copy(templateFile, _workingFilePath, True)

            ' Open working document
            _currentWorkingDoc = _wordApp.Documents.Open(_workingFilePath)

            If _currentWorkingDoc Is Nothing Then
                Throw New Exception("Failed to create new document")
            End If

            ' Replace placeholders with empty strings
            ReplaceTextInDocument(_currentWorkingDoc, "{TEXT}", "")
            ' All three placeholders are emptied, and later text is appended to the end of the
            ' whole content rather than put where a placeholder was.
            ReplaceTextInDocument(_currentWorkingDoc, "{SIGNATURE}", "")
            ReplaceTextInDocument(_currentWorkingDoc, "{DATE}", "")

            ' The save makes the working file on disk match the blank state, so the fresh document
            ' counts as having no changes.
            _currentWorkingDoc.Save()
            _hasUnsavedChanges = False

            RaiseEvent DocumentInitialized(True)
            RaiseEvent DocumentChanged(False)

            _logger.LogMessage("Document initialized")
            Return True

        Catch ex As Exception
            _logger.LogError("InitializeNewDocument", ex)
            RaiseEvent DocumentInitialized(False)
            ' Word may already be running at this point; it stays open until the next
            ' CleanupWordObjects call.
            Return False
        End Try
    End Function

    Public Sub AddTextToDocument(text As String)
        Try
            ' AndAlso means initialization runs only when no document is open, and a failed
            ' initialization stops the method here.
            If _currentWorkingDoc Is Nothing AndAlso Not InitializeNewDocument() Then
                Throw New Exception("Failed to initialize document")
            End If

            ' Get existing content and preserve it
            Dim existingContent As String = _currentWorkingDoc.Content.Text.Trim()
            Dim newContent As String

            ' If there's existing content, add to it; otherwise, just use the new text
            If String.IsNullOrWhiteSpace(existingContent) Then
                newContent = text
            Else
                ' Trim drops Word's trailing paragraph mark before joining; for example, existing
                ' "A" and text "B" become "A", a blank line, then "B".
                newContent = existingContent & vbCrLf & vbCrLf & text
            End If

            ' Update document content
            _currentWorkingDoc.Content.Text = newContent
            _currentWorkingDoc.Save()

            _hasUnsavedChanges = True
            _logger.LogMessage("Added text to document")
            RaiseEvent DocumentChanged(_hasUnsavedChanges)
            RaiseEvent TextAdded(True)

        Catch ex As Exception
            _logger.LogError("AddTextToDocument", ex)
            RaiseEvent TextAdded(False)
            ' Unlike the other public methods, this one rethrows after logging and raising
            ' TextAdded(False), so callers must catch.
            Throw
        End Try
    End Sub

    Public Function AddSignatureBlock() As Boolean
        Try
            ' This does not initialize on demand; with no document open it returns False.
            If _currentWorkingDoc Is Nothing Then Return False

            Dim fullName = GetNetworkUserFullName()
            Dim username = Environment.UserName
            ' The block is two line breaks, the current date as day, month name and year in
            ' Portuguese, the profile-derived name, the login name, and the title line.
            Dim signatureBlock = vbCrLf & vbCrLf &
                               Date.Now.ToString("dd 'de' MMMM 'de' yyyy", New Globalization.CultureInfo("pt-PT")) & vbCrLf &
                               fullName & vbCrLf &
                               username & vbCrLf &
                               "Procurador(a) da República"

            ' Add signature block while preserving existing content
            _currentWorkingDoc.Content.Text = _currentWorkingDoc.Content.Text.Trim() & signatureBlock
            _currentWorkingDoc.Save()

            _hasUnsavedChanges = True
            RaiseEvent DocumentChanged(_hasUnsavedChanges)

            Return True
        Catch ex As Exception
            _logger.LogError("AddSignatureBlock", ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reentry during a merge returns the previous result. So does a repeat of the same despacho
    ''' within 5 seconds.
    ''' </summary>
    Public Function MergePdfFiles(despachoFile As String, originalFile As String) As String
        ' Avoid multiple simultaneous merges
        If _isMerging Then Return _lastMergedFile

        ' Check if we've recently merged the same file (within last 5 seconds)
        If despachoFile = _lastDespachoFile Then
            ' Only the despacho path is compared, so a call with the same despacho 3 seconds after
            ' the last merge returns the cached path even if originalFile differs; after 5 seconds
            ' the merge is rebuilt.
            If (DateTime.Now - _lastMergeTime).TotalSeconds < 5 Then
                Return _lastMergedFile
            End If
        End If

        ' The flag is cleared in Finally, so a failed merge does not block later calls.
        _isMerging = True

        Try
            ' The output name comes only from the despacho file name; for example, "desp.docx"
            ' gives "Merged_desp.pdf" in the temp folder, so merging the same despacho again
            ' overwrites it.
            Dim mergedFile = Path.Combine(_tempPath, $"Merged_{Path.GetFileName(despachoFile)}")
            mergedFile = Path.ChangeExtension(mergedFile, ".pdf")

            ' Delete existing merged file if it exists
            If File.Exists(mergedFile) Then
                File.Delete(mergedFile)
                ' Small delay to ensure file is deleted
                Threading.Thread.Sleep(100)
            End If

            ' All despacho pages are copied first and then all pages of the original, and the
            ' merged file is written when the outer Using closes.
            Using mergedPdf = New PdfDocument(New PdfWriter(mergedFile))
                Using despachoPdf = New PdfDocument(New PdfReader(despachoFile))
                    despachoPdf.CopyPagesTo(1, despachoPdf.GetNumberOfPages(), mergedPdf)
                End Using

                Using originalPdf = New PdfDocument(New PdfReader(originalFile))
                    originalPdf.CopyPagesTo(1, originalPdf.GetNumberOfPages(), mergedPdf)
                End Using
            End Using

            ' Update tracking variables
            _lastMergedFile = mergedFile
            ' The tracking fields change only after a successful merge, so a failure leaves the
            ' previous cached result in place.
            _lastDespachoFile = despachoFile
            _lastMergeTime = DateTime.Now

            Return mergedFile
        Catch ex As Exception
            _logger.LogError("MergePdfFiles", ex)
            Throw
        Finally
            _isMerging = False
        End Try
    End Function

    Public Function ConvertToPdf(outputPath As String) As Boolean
        Try
            ' The export uses the current in-memory document, so it includes whatever text and
            ' signature were added before this call.
            If _currentWorkingDoc Is Nothing Then Return False

            ' The document should already contain signature before this is called
            _currentWorkingDoc.SaveAs2(outputPath,
                                     FileFormat:=Word.WdSaveFormat.wdFormatPDF)

            Return True
        Catch ex As Exception
            _logger.LogError("ConvertToPdf", ex)
            Return False
        End Try
    End Function

    Public Function GetWorkingFilePath() As String
        Return _workingFilePath
    End Function

    ''' <summary>
    ''' The document is closed without saving before Word quits, and each Finally clears its field
    ''' so that a failed Close or Quit still lets a later InitializeNewDocument start over.
    ''' </summary>
    Public Sub CleanupWordObjects()
        If _currentWorkingDoc IsNot Nothing Then
            Try
                _currentWorkingDoc.Close(SaveChanges:=False)
                Marshal.ReleaseComObject(_currentWorkingDoc)
            Catch ex As Exception
                _logger.LogError("CleanupWordObjects (Doc)", ex)
            Finally
                _currentWorkingDoc = Nothing
            End Try
        End If

        If _wordApp IsNot Nothing Then
            Try
                _wordApp.Quit()
                Marshal.ReleaseComObject(_wordApp)
            Catch ex As Exception
                _logger.LogError("CleanupWordObjects (App)", ex)
            Finally
                _wordApp = Nothing
            End Try
        End If

        ' Cleanup temporary files
        Try
            If Not String.IsNullOrEmpty(_workingFilePath) AndAlso File.Exists(_workingFilePath) Then
                ' The files are deleted only if an exclusive open succeeds within 3 attempts;
                ' otherwise they stay on disk, but the path is still cleared below.
                If EnsureFileAvailable(_workingFilePath, 3) Then
                    File.Delete(_workingFilePath)
                    ' Also delete PDF if it exists
                    Dim pdfPath = Path.ChangeExtension(_workingFilePath, ".pdf")
                    ' This removes a PDF beside the working file that has the same base name.
                    If File.Exists(pdfPath) Then
                        File.Delete(pdfPath)
                    End If
                End If
            End If
        Catch ex As Exception
            _logger.LogError("CleanupWordObjects (Files)", ex)
        Finally
            _workingFilePath = Nothing
        End Try

        ' Force garbage collection
        GC.Collect()
        ' Collecting and waiting for finalizers lets the released COM wrappers go, so the Word
        ' process can exit.
        GC.WaitForPendingFinalizers()
    End Sub

    ' Helper method to replace text in document
    Private Sub ReplaceTextInDocument(doc As Word.Document, findText As String, replaceText As String)
        Try
            ' wdFindContinue with wdReplaceAll replaces every literal, case-insensitive occurrence
            ' throughout the whole content.
            With doc.Content.Find
                .Text = findText
                .Replacement.Text = replaceText
                .Forward = True
                .Wrap = Word.WdFindWrap.wdFindContinue
                .Format = False
                .MatchCase = False
                .MatchWholeWord = False
                .MatchWildcards = False
                .MatchSoundsLike = False
                .MatchAllWordForms = False
                .Execute(Replace:=Word.WdReplace.wdReplaceAll)
            End With
        Catch ex As Exception
            _logger.LogError("ReplaceTextInDocument", ex)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Opening with FileShare.None succeeds only when no other handle holds the file; with 3
    ''' attempts the worst case waits twice for 500 ms, or 1 second. Exceptions other than
    ''' IOException reach the caller's Catch.
    ''' </summary>
    Private Function EnsureFileAvailable(filePath As String, maxAttempts As Integer) As Boolean
        For attempt As Integer = 1 To maxAttempts
            Try
                Using stream = New FileStream(filePath, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
                    Return True
                End Using
            Catch ioEx As IOException
                If attempt = maxAttempts Then Return False
                Threading.Thread.Sleep(500)
            End Try
        Next
        Return False
    End Function

    ' Helper methods for merge tracking
    Private Sub ResetMergeTracking()
        ' _lastDespachoFile is kept, but with _lastMergeTime at MinValue the 5-second repeat check
        ' cannot match.
        _lastMergedFile = ""
        _lastMergeTime = DateTime.MinValue
        _isMerging = False
    End Sub

    ' Helper method to get network user's full name
    Private Function GetNetworkUserFullName() As String
        Try
            Dim key As RegistryKey = Registry.LocalMachine
            ' ProfileList has one subkey for each account SID, holding that account's profile
            ' folder.
            Dim softwareKey As String = "SOFTWARE\Microsoft\Windows NT\CurrentVersion\ProfileList\"

            ' The profile list is keyed by security identifier, so the user's SID is read.
            Dim loggedOnUser As String = Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\Authentication\LogonUI",
                                                         "LastLoggedOnUserSID",
                                                         Environment.UserName)?.ToString().Split("\"c).Last()

            ' The SID is the last backslash-separated part of the LogonUI value, or of the user
            ' name when that value is missing; a missing subkey falls through to the fallback.
            Using loggedOnUserRegistry As RegistryKey = key.OpenSubKey(softwareKey + loggedOnUser)
                If loggedOnUserRegistry IsNot Nothing Then
                    Dim profileImagePath As String = loggedOnUserRegistry.GetValue("ProfileImagePath")?.ToString()
                    If Not String.IsNullOrEmpty(profileImagePath) Then
                        ' Returns the profile folder's last segment; for example, a profile path
                        ' ending in "\Users\abc" gives "abc".
                        Return profileImagePath.Split("\"c).Last()
                    End If
                End If
            End Using
        Catch ex As Exception
            ' Registry errors are logged and the method falls back to the login name.
            _logger.LogError("GetNetworkUserFullName", ex)
        End Try

        ' Fallback to username if we couldn't get the full name
        Return Environment.UserName
    End Function
End Class
