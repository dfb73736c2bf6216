' Opens Outlook .msg files through one shared Outlook COM instance that is created on first use.
' It copies each message's subject and body, saves every attachment to an output folder under a
' sanitized, numbered name, and writes an .mht rendering that begins with a summary of the message
' headers. ProcessMsgFile drives the work: it opens the item, calls GetSafeFileName for each
' attachment, then SaveEmailAsMht, and releases the item in Finally. The Outlook instance survives
' across calls until CleanupOutlookApp quits and releases it. The attachment counter is also
' shared across every processed message.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Web
Imports Microsoft.Office.Interop.Outlook
Imports Outlook = Microsoft.Office.Interop.Outlook

Public Class OutlookMsgProcessor
    Private Shared _outlookApp As Outlook.Application
    ''' <summary>
    ''' Creates the Outlook instance on first access and returns the same one afterwards, until
    ''' CleanupOutlookApp clears the field.
    ''' </summary>
    Private Shared ReadOnly Property OutlookApp As Outlook.Application
        Get
            If _outlookApp Is Nothing Then
                _outlookApp = New Outlook.Application()
            End If
            Return _outlookApp
        End Get
    End Property
    ''' <summary>
    ''' Result of ProcessMsgFile. Body holds HTML markup when the message format is HTML, and plain
    ''' text otherwise.
    ''' </summary>
    Public Class EmailContent
        Public Property Subject As String
        Public Property Body As String
        Public Property AttachmentPaths As List(Of String)
        Public Property MhtPath As String
    End Class

    ''' <summary>
    ''' Returns Nothing on any exception, so callers must check the result. Attachments saved before
    ''' the failure remain in outputFolder.
    ''' </summary>
    Public Shared Function ProcessMsgFile(filePath As String, outputFolder As String) As EmailContent
        Dim outlookMsg As MailItem = Nothing

        Try
            Console.WriteLine($"Processing .msg file: {filePath}")

            ' Create Outlook application object

            outlookMsg = CType(OutlookApp.Session.OpenSharedItem(filePath), MailItem)

            Dim msgContent As New EmailContent()
            msgContent.Subject = outlookMsg.Subject
            msgContent.Body = If(outlookMsg.BodyFormat = OlBodyFormat.olFormatHTML, outlookMsg.HTMLBody, outlookMsg.Body)
            msgContent.AttachmentPaths = New List(Of String)

            ' Save attachments
            For Each attachment As Attachment In outlookMsg.Attachments
                Dim newFileName As String = GetSafeFileName(attachment)
                Dim savePath As String = Path.Combine(outputFolder, newFileName)
                attachment.SaveAsFile(savePath)
                msgContent.AttachmentPaths.Add(savePath)
                Console.WriteLine($"Saved attachment: {savePath}")
            Next

            ' Save .msg as .mht
            Dim mhtFileName As String = $"9999-MSG_{Path.GetFileNameWithoutExtension(filePath)}.mht"
            Dim mhtPath As String = Path.Combine(outputFolder, mhtFileName)
            SaveEmailAsMht(outlookMsg, mhtPath)
            msgContent.MhtPath = mhtPath
            Console.WriteLine($"Saved .msg as MHT: {mhtPath}")
            Return msgContent

        Catch ex As System.Exception
            Console.WriteLine($"Error processing .msg file: {ex.Message}")
            Console.WriteLine($"Stack Trace: {ex.StackTrace}")
            Return Nothing
        Finally
            ' Clean up
            If outlookMsg IsNot Nothing Then Marshal.ReleaseComObject(outlookMsg)
        End Try
    End Function
    ''' <summary>
    ''' Writes one multipart/related MIME part holding HTML. The boundary literal appears in the
    ''' Content-Type header, the part opener and the closing line, so all three must stay identical.
    ''' </summary>
    Private Shared Sub SaveEmailAsMht(outlookMsg As MailItem, outputPath As String)
        Dim mhtContent As New StringBuilder()
        mhtContent.AppendLine($"From: {outlookMsg.SenderName} <{outlookMsg.SenderEmailAddress}>")
        mhtContent.AppendLine($"Date: {outlookMsg.SentOn:ddd, dd MMM yyyy HH:mm:ss zzzz}")
        mhtContent.AppendLine($"Subject: {outlookMsg.Subject}")
        ' A new GUID is generated on every call, so saving the same message twice produces
        ' different Message-Id values.
        mhtContent.AppendLine($"Message-Id: <{Guid.NewGuid():N}@{Environment.MachineName.ToLower()}>")
        mhtContent.AppendLine($"To: {outlookMsg.To}")
        ' MIME Headers
        mhtContent.AppendLine("MIME-Version: 1.0")
        mhtContent.AppendLine("Content-Type: multipart/related; boundary=""=-D92/RMv8fy9gWcz+mNAA9w==""")
        mhtContent.AppendLine()

        ' Body part
        mhtContent.AppendLine("--=-D92/RMv8fy9gWcz+mNAA9w==")
        mhtContent.AppendLine("Content-Type: text/html; charset=utf-8")
        mhtContent.AppendLine()

        ' Enhanced HTML structure with proper head and body
        mhtContent.AppendLine("<!DOCTYPE html>")
        mhtContent.AppendLine("<html><head><meta charset='utf-8'><title>Email Content</title>")
        mhtContent.AppendLine("<style>")
        mhtContent.AppendLine("body { font-family: Arial, sans-serif; }")
        mhtContent.AppendLine("table { border-collapse: collapse; }")
        mhtContent.AppendLine("td { padding: 5px; }")
        mhtContent.AppendLine("</style>")
        mhtContent.AppendLine("</head><body>")

        ' Email header information
        mhtContent.AppendLine($"<p><strong>De:</strong> {HttpUtility.HtmlEncode(outlookMsg.SenderName)} &lt;{HttpUtility.HtmlEncode(outlookMsg.SenderEmailAddress)}&gt;</p>")
        mhtContent.AppendLine($"<p><strong>Para:</strong> {HttpUtility.HtmlEncode(outlookMsg.To)}</p>")
        mhtContent.AppendLine($"<p><strong>Assunto:</strong> {HttpUtility.HtmlEncode(outlookMsg.Subject)}</p>")
        mhtContent.AppendLine($"<p><strong>Data:</strong> {outlookMsg.SentOn:yyyy-MM-dd HH:mm:ss}</p>")

        ' List attachments
        If outlookMsg.Attachments.Count > 0 Then
            mhtContent.AppendLine("<p><strong>Anexos:</strong> ")
            ' Shows the attachments' FileName values, not the numbered and sanitized names used on
            ' disk.
            Dim attachmentNames = outlookMsg.Attachments.Cast(Of Attachment).Select(Function(a) HttpUtility.HtmlEncode(a.FileName))
            mhtContent.AppendLine(String.Join("; ", attachmentNames))
            mhtContent.AppendLine("</p>")
        End If

        ' Horizontal rule to separate header from body
        mhtContent.AppendLine("<hr>")

        ' Email body
        If outlookMsg.BodyFormat = OlBodyFormat.olFormatHTML Then
            ' The HTML body is inserted unchanged inside the wrapper's body element, so its own
            ' html and head tags end up nested there.
            mhtContent.AppendLine(outlookMsg.HTMLBody)
        Else
            ' The text is encoded first and line breaks are converted afterwards, so the inserted
            ' <br> tags are not escaped. Only Environment.NewLine sequences are converted.
            mhtContent.AppendLine(HttpUtility.HtmlEncode(outlookMsg.Body).Replace(Environment.NewLine, "<br>"))
        End If

        mhtContent.AppendLine("</body></html>")

        ' End of message
        mhtContent.AppendLine()
        mhtContent.AppendLine("--=-D92/RMv8fy9gWcz+mNAA9w==--")

        ' Save the MHT file
        File.WriteAllText(outputPath, mhtContent.ToString())

    End Sub
    ''' <summary>
    ''' Never reset, so numbering continues across messages. The first attachment gets "02-", the
    ''' next "03-", and so on.
    ''' </summary>
    Private Shared attachmentCounter As Integer = 2
    Private Shared attachmentCounterLock As Object = New Object()

    ''' <summary>
    ''' Example: an attachment named "a:b.pdf" taken while the counter is 5 becomes "05-a_b.pdf".
    ''' </summary>
    Private Shared Function GetSafeFileName(attachment As Attachment) As String
        Dim originalFileName As String = attachment.FileName

        If String.IsNullOrEmpty(originalFileName) Then
            If Not String.IsNullOrEmpty(attachment.DisplayName) Then
                originalFileName = "inline_image_" & attachment.DisplayName & GetDefaultExtension(attachment.DisplayName)
            Else
                ' FileName is empty in this branch, so GetDefaultExtension always returns ".bin",
                ' giving "attachment_<guid>.bin".
                originalFileName = "attachment_" & Guid.NewGuid().ToString() & GetDefaultExtension(attachment.FileName)
            End If
        End If

        ' Remove any invalid characters from the file name
        Dim invalidChars As Char() = Path.GetInvalidFileNameChars()
        ' Each invalid character becomes an underscore, for example "x?y.txt" becomes "x_y.txt".
        For Each invalidChar As Char In invalidChars
            originalFileName = originalFileName.Replace(invalidChar, "_"c)
        Next

        ' Lock the attachmentCounter to ensure thread safety
        SyncLock attachmentCounterLock
            ' Prepend the counter to the file name and increment it
            Dim safeFileName = attachmentCounter.ToString("D2") & "-" & originalFileName
            attachmentCounter += 1
            Return safeFileName
        End SyncLock
    End Function
    ''' <summary>
    ''' Path.GetExtension keeps the leading dot: "logo.png" gives ".png", and "logo" with no
    ''' extension gives ".bin".
    ''' </summary>
    Private Shared Function GetDefaultExtension(fileName As String) As String
        Dim extension As String = Path.GetExtension(fileName)
        If String.IsNullOrEmpty(extension) Then
            Return ".bin"
        End If
        Return extension
    End Function
    ''' <summary>
    ''' After this call, the next access to OutlookApp starts a new Outlook instance.
    ''' </summary>
    Public Shared Sub CleanupOutlookApp()
        If _outlookApp IsNot Nothing Then
            _outlookApp.Quit()
            Marshal.ReleaseComObject(_outlookApp)
            _outlookApp = Nothing
        End If
    End Sub

End Class
