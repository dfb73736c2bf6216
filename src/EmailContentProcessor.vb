Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports iText.Kernel.Pdf
Imports iText.Kernel.Pdf.Canvas.Parser.Listener
Imports iText.Kernel.Pdf.Canvas.Parser
Imports MimeKit
Imports System.Web
Imports System.Security.Cryptography.Pkcs
Imports System.Security.Cryptography.X509Certificates
''' <summary>
''' Extracts one e-mail into a folder and searches it for matches. ProcessEmailContent saves each
''' non-inline part as a numbered file, turns the body and inline images into an MHT file, runs the
''' regex lists from the config files over subject, body and saved files, and pushes hits into the
''' form's two list boxes. Embedded messages are first written out as .eml files. After the outer
''' message is done, each one is reopened, unpacked in its own subfolder and searched, and its files
''' are moved up into the main folder.
''' </summary>
Public Class EmailContentProcessor
    ''' <summary>
    ''' Form that receives the matches; SearchPatternsInFiles passes it to SearchPattern, which
    ''' picks lstResults or lstResultsRef on it.
    ''' </summary>
    Private myFormInstance As frmPesquisaN
    Private embeddedAttachmentCounter As Integer = 1
    ''' <summary>
    ''' Numbered prefix for saved files and embedded .eml names. It is Shared, so every instance
    ''' draws from one sequence. ProcessEmailContent resets it to 2, and each name taken advances it
    ''' by one, e.g. 02-, 03-, 04- in save order.
    ''' </summary>
    Private Shared attachmentCounter As Integer = 2
    ''' <summary>
    ''' Guards the reset in ProcessEmailContent and the read-and-increment in GetSafeFileName.
    ''' </summary>
    Private Shared attachmentCounterLock As New Object()

    Public Sub New(formInstance As frmPesquisaN)
        myFormInstance = formInstance
    End Sub

    ''' <summary>
    ''' Entry point for one EML file already parsed into message. The steps run in a fixed order:
    ''' body detection (S/MIME or plain), saving of parts, MHT creation and pattern search. The
    ''' Finally then runs temporary-file cleanup, deletes emlFilePath and unpacks the embedded .eml
    ''' files. Errors inside Try are logged and do not stop the Finally steps, so the source file is
    ''' deleted even when extraction failed partway.
    ''' </summary>
    Public Sub ProcessEmailContent(message As MimeMessage, outputFolder As String, emlFilePath As String)
        ' Reset the attachment counter at the start of each main EML processing
        SyncLock attachmentCounterLock
            ' Makes the first saved attachment of this e-mail start at 02, whatever value earlier
            ' e-mails left in the counter.
            attachmentCounter = 2
        End SyncLock

        Dim extractedTextFiles As New List(Of String)()
        ' Keyed by lower-case base name; filled along the way by ProcessMimePart and the
        ' embedded-message savers.
        Dim savedFiles As New Dictionary(Of String, String)
        Dim inlineImages As New List(Of MimePart)

        Try
            ' Has no effect when the folder already exists.
            Directory.CreateDirectory(outputFolder)

            Dim emailSubject As String = message.Subject
            Dim emailBody As String = String.Empty
            Dim isSMIME As Boolean = False
            Dim parts As New List(Of MimeEntity)()

            ' Log email details
            Console.WriteLine($"Processing email: Subject: {emailSubject}")
            Console.WriteLine($"From: {message.From}")
            Console.WriteLine($"To: {String.Join(", ", message.To)}")
            Console.WriteLine($"Date: {message.Date}")

            ' Check for S/MIME
            If TypeOf message.Body Is MimePart Then
                Dim bodyPart As MimePart = DirectCast(message.Body, MimePart)
                If bodyPart.ContentType.IsMimeType("application", "pkcs7-mime") OrElse
                   bodyPart.ContentType.IsMimeType("application", "x-pkcs7-mime") Then
                    isSMIME = True
                    ' Here, we're passing the body part to ProcessSMIMEContent
                    Dim smimeResult As (String, List(Of MimeEntity), List(Of MimePart)) = ProcessSMIMEContent(bodyPart, outputFolder, savedFiles, extractedTextFiles)
                    emailBody = smimeResult.Item1
                    parts = smimeResult.Item2
                    inlineImages = smimeResult.Item3
                End If
            End If

            ' If it's not S/MIME, get the body content the standard way
            If Not isSMIME Then
                ' Get the body content
                If message.HtmlBody IsNot Nothing Then
                    emailBody = message.HtmlBody
                    Console.WriteLine("Email has HTML body")
                ElseIf message.TextBody IsNot Nothing Then
                    emailBody = message.TextBody
                    Console.WriteLine("Email has Text body")
                Else
                    Console.WriteLine("Email has no body content")
                End If
            End If

            ' Process attachments and track inline images

            Dim processedParts As New HashSet(Of String)()

            Console.WriteLine($"Number of Attachments: {message.Attachments.Count()}")
            Console.WriteLine($"Number of BodyParts: {message.BodyParts.Count()}")

            ' Process all parts (attachments and inline images)
            If isSMIME Then
                ' For S/MIME the parts come from the decoded inner message, because the outer
                ' message holds only the pkcs7 data.
                For Each part In parts
                    ProcessPart(part, outputFolder, savedFiles, extractedTextFiles, processedParts, inlineImages)
                Next
            Else
                ' BodyParts and Attachments can both yield the same entity; processedParts makes
                ' the second sighting a no-op.
                For Each part In message.BodyParts
                    ProcessPart(part, outputFolder, savedFiles, extractedTextFiles, processedParts, inlineImages)
                Next

                For Each attachment In message.Attachments
                    ProcessPart(attachment, outputFolder, savedFiles, extractedTextFiles, processedParts, inlineImages)
                Next
            End If

            ' If 001-email.mht already exists, the file becomes 001-email_1.mht.
            Dim mhtPath As String = GetUniqueFilePath(Path.Combine(outputFolder, "001-email.mht"))
            Console.WriteLine($"Number of inline images before SaveEmailAsMht: {inlineImages.Count}")
            ' Must run after the part loops, since they are what fill inlineImages.
            SaveEmailAsMht(message, outputFolder, mhtPath, "001-email.mht", emailBody, inlineImages)

            ' Search patterns in files
            SearchPatternsInFiles(outputFolder, emailSubject, emailBody)

        Catch ex As Exception
            Console.WriteLine($"Error processing email content: {ex.Message}")
            Console.WriteLine($"Stack Trace: {ex.StackTrace}")
        Finally
            ' Removes extracted-text and temp files only after the search above has read them.
            CleanupTemporaryFiles(outputFolder)

            ' Delete the original EML file
            Try
                ' Deleting the source before the .eml scan below keeps it from being picked up
                ' again if it lies under outputFolder.
                File.Delete(emlFilePath)
                Console.WriteLine($"Deleted original EML file: {emlFilePath}")
            Catch ex As Exception
                Console.WriteLine($"Error deleting original EML file: {ex.Message}")
            End Try

            ' Runs last, once the outer message's embedded .eml files are written; each one is
            ' unpacked through ProcessEmbeddedMessageContent.
            ProcessEmbeddedEmlFiles(outputFolder)

        End Try
    End Sub


    ''' <summary>
    ''' Decodes the part's transfer encoding into raw CMS bytes and hands them to
    ''' DecryptAndVerifySMIME. Any failure yields the error text as body with empty lists, the same
    ''' shape as success.
    ''' </summary>
    Private Function ProcessSMIMEContent(smimePart As MimePart, outputFolder As String, savedFiles As Dictionary(Of String, String), extractedTextFiles As List(Of String)) As (String, List(Of MimeEntity), List(Of MimePart))
        Try
            Console.WriteLine("Processing S/MIME content")
            ' First, we need to get the content as a byte array
            Dim smimeContent As Byte() = Nothing
            Using ms As New MemoryStream()
                smimePart.Content.DecodeTo(ms)
                smimeContent = ms.ToArray()
            End Using
            Return DecryptAndVerifySMIME(smimeContent, outputFolder, savedFiles, extractedTextFiles)
        Catch ex As Exception
            Console.WriteLine($"Error processing S/MIME content: {ex.Message}")
            Console.WriteLine($"Stack Trace: {ex.StackTrace}")
            Return ($"Unable to process S/MIME content: {ex.Message}", New List(Of MimeEntity), New List(Of MimePart))
        End Try
    End Function


    ''' <summary>
    ''' True only for an image part that is inline (disposition inline or a Content-Id present) and
    ''' not explicitly an attachment. For example, image/png with a Content-Id and no disposition
    ''' gives True; the same part with disposition attachment gives False; application/pdf with
    ''' disposition inline gives False.
    ''' </summary>
    Private Function IsInlineImage(part As MimePart) As Boolean
        If part Is Nothing Then Return False

        ' Check if it's an image
        Dim isImage As Boolean = False

        If part.ContentType IsNot Nothing AndAlso part.ContentType.MediaType IsNot Nothing Then
            ' MediaType is the type before the slash, so the Equals test covers image/png,
            ' image/jpeg and the like.
            isImage = part.ContentType.MediaType.Equals("image", StringComparison.OrdinalIgnoreCase) OrElse
                     part.ContentType.MediaType.StartsWith("image/", StringComparison.OrdinalIgnoreCase)
        End If

        ' Check if it's marked as inline or has a ContentId
        Dim isInline As Boolean = False

        If part.ContentDisposition IsNot Nothing Then
            isInline = part.ContentDisposition.Disposition?.Equals("inline", StringComparison.OrdinalIgnoreCase) = True
        End If

        ' A Content-Id alone counts as inline, since the HTML can reference it through cid:.
        isInline = isInline Or Not String.IsNullOrEmpty(part.ContentId)

        ' If explicitly marked as an attachment, override inline detection
        If part.ContentDisposition?.Disposition?.Equals("attachment", StringComparison.OrdinalIgnoreCase) = True Then
            Console.WriteLine("  Debug: Explicitly marked as attachment")
            Return False
        End If

        ' Final determination for inline image
        Dim finalResult As Boolean = isImage AndAlso (isInline Or Not String.IsNullOrEmpty(part.ContentId))
        Console.WriteLine($"  Final result: {finalResult}")
        Return finalResult
    End Function

    ''' <summary>
    ''' Treats the data as signed CMS only; the signature outcome is logged and never blocks
    ''' extraction. The signed content is parsed as a full MIME message, and its parts are split
    ''' into inline images and everything else for ProcessPart to save.
    ''' </summary>
    Private Function DecryptAndVerifySMIME(smimeData As Byte(), outputFolder As String, savedFiles As Dictionary(Of String, String), extractedTextFiles As List(Of String)) As (String, List(Of MimeEntity), List(Of MimePart))
        Try
            ' First, try to process as a signed message
            Dim cms As New SignedCms()
            ' Data that is not signed CMS throws here and goes straight to the outer Catch.
            cms.Decode(smimeData)

            Try
                ' This will check the signature without requiring the certificate
                cms.CheckSignature(True)
                Console.WriteLine("S/MIME signature verified successfully")
            Catch ex As Exception
                Console.WriteLine($"S/MIME signature verification failed: {ex.Message}")
                ' Continue processing even if signature verification fails
            End Try

            ' Extract the content
            Dim mimeContent As Byte() = cms.ContentInfo.Content

            ' Create a MimeMessage from the extracted content
            Using ms As New MemoryStream(mimeContent)
                Dim message As MimeMessage = MimeMessage.Load(ms)

                ' Get the body (HTML preferred, fallback to text)
                Dim body As String = If(message.HtmlBody, message.TextBody)

                ' Separate attachments and inline images
                Dim attachments As New List(Of MimeEntity)()
                Dim inlineImages As New List(Of MimePart)()

                Console.WriteLine($"Processing {message.BodyParts.Count()} body parts and {message.Attachments.Count()} attachments")

                ' A part present in both sequences is visited twice.
                For Each part In message.BodyParts.Concat(message.Attachments)
                    Console.WriteLine($"Processing part: {part.ContentType?.MimeType}")

                    If TypeOf part Is MimePart Then
                        Dim singlePart As MimePart = DirectCast(part, MimePart)

                        Try
                            If IsInlineImage(singlePart) Then
                                inlineImages.Add(singlePart)
                                Console.WriteLine($"Found inline image: {singlePart.FileName}")
                            Else
                                attachments.Add(singlePart)
                                Console.WriteLine($"Found attachment: {singlePart.FileName}")
                            End If
                        Catch ex As Exception
                            Console.WriteLine($"Error processing MimePart: {ex.Message}")
                        End Try
                    Else
                        ' Handle other types of MimeEntity if necessary
                        attachments.Add(part)
                        Console.WriteLine($"Found non-MimePart attachment: {part.ContentType?.MediaType}")
                    End If
                Next

                Return (body, attachments, inlineImages)
            End Using
        Catch ex As Exception
            Console.WriteLine($"Error decrypting and verifying S/MIME: {ex.Message}")
            Console.WriteLine($"Stack Trace: {ex.StackTrace}")
            Return ($"Unable to decrypt S/MIME content: {ex.Message}", New List(Of MimeEntity), New List(Of MimePart))
        End Try
    End Function

    ''' <summary>
    ''' Dispatcher called by ProcessEmailContent and ProcessEmbeddedMessageContent for every
    ''' top-level part. It marks the part as seen, sends inline images into inlineImages and other
    ''' leaf parts to ProcessMimePart. Message parts go to the .eml savers, and multiparts are
    ''' recursed into with the same seen-set.
    ''' </summary>
    Private Sub ProcessPart(part As MimeEntity, outputFolder As String, savedFiles As Dictionary(Of String, String), extractedTextFiles As List(Of String), processedParts As HashSet(Of String), inlineImages As List(Of MimePart))
        ' Two unnamed text/plain parts without a Content-Id both give the key text/plain, so the
        ' second is skipped.
        Dim partId As String = GetPartIdentifier(part)

        If processedParts.Contains(partId) Then
            Console.WriteLine($"Skipping already processed part: {partId}")
            Exit Sub
        End If

        ' Marked before recursing, so a multipart met again through another route is not walked
        ' twice.
        processedParts.Add(partId)

        Console.WriteLine($"Processing part: {part.ContentType?.MimeType}")

        If TypeOf part Is MimePart Then
            Dim singlePart As MimePart = DirectCast(part, MimePart)

            ' First check if it's an inline image
            Dim isInline As Boolean = IsInlineImage(singlePart)
            Console.WriteLine($"IsInlineImage result for {singlePart.ContentType?.MimeType}: {isInline}")

            If isInline Then
                Console.WriteLine($"Adding inline image to list: {singlePart.FileName}")
                inlineImages.Add(singlePart)
                Exit Sub
            Else
                ' The embedded flag comes from the folder path, so parts of a message unpacked
                ' into a 999-MSG_ folder get the 9999-MSG_ file prefix.
                ProcessMimePart(singlePart, outputFolder, savedFiles, extractedTextFiles, IsEmbeddedEmail(outputFolder), inlineImages)
            End If

        ElseIf TypeOf part Is MessagePart Then
            Console.WriteLine("Found MessagePart")
            ProcessMessagePart(DirectCast(part, MessagePart), outputFolder, savedFiles, extractedTextFiles)
        ElseIf part.ContentType?.IsMimeType("message", "rfc822") = True Then
            Console.WriteLine("Found RFC822 message")
            ProcessRFC822Message(part, outputFolder, savedFiles, extractedTextFiles)
        ElseIf TypeOf part Is Multipart Then
            Console.WriteLine("Found Multipart, processing sub-parts")
            ' Sub-parts reuse processedParts and inlineImages, so deduplication and image
            ' collection span the whole tree.
            For Each subPart In DirectCast(part, Multipart)
                ProcessPart(subPart, outputFolder, savedFiles, extractedTextFiles, processedParts, inlineImages)
            Next
        Else
            Console.WriteLine($"Unhandled part type: {part.GetType().Name}")
        End If
    End Sub

    ''' <summary>
    ''' Saves one leaf part to disk under a numbered, sanitized, unique name, records it in
    ''' savedFiles, and adds PDFs and text files to extractedTextFiles. Bare text bodies and inline
    ''' images are not written here; they reach the MHT instead.
    ''' </summary>
    Private Sub ProcessMimePart(part As MimeEntity, outputFolder As String, savedFiles As Dictionary(Of String, String), extractedTextFiles As List(Of String), isEmbedded As Boolean, inlineImages As List(Of MimePart))
        Try
            ' Falls back to unknown for logging when the part or its content type is Nothing.
            Dim mimeTypeStr As String = If(part?.ContentType?.MimeType, "unknown")
            Console.WriteLine("Processing MIME part: " & mimeTypeStr)

            If TypeOf part Is MessagePart Then
                ProcessMessagePart(DirectCast(part, MessagePart), outputFolder, savedFiles, extractedTextFiles)
            ElseIf TypeOf part Is MimePart Then
                Dim attachment As MimePart = DirectCast(part, MimePart)

                ' Check if this part is likely the email body
                If IsLikelyEmailBody(attachment) Then
                    Console.WriteLine("Detected part as likely email body, skipping file creation")
                    Return ' Skip processing this part as a file
                End If

                If IsInlineImage(attachment) Then
                    Console.WriteLine($"Detected inline image: {attachment.FileName}")
                    inlineImages.Add(attachment)
                    Return
                End If

                ' Takes a counter value, so every saved part uses up one number even if the save
                ' below fails.
                Dim originalFileName As String = GetSafeFileName(attachment, isEmbedded)

                ' If no filename, generate one based on content type
                If String.IsNullOrEmpty(originalFileName) Then
                    originalFileName = "unnamed_attachment_" & Guid.NewGuid().ToString() & GetDefaultExtension(If(attachment.ContentType IsNot Nothing, attachment.ContentType.MimeType, Nothing))
                End If

                ' Generate unique filename
                Dim filePath As String = GetUniqueFilePath(Path.Combine(outputFolder, originalFileName))

                ' Log the process
                Console.WriteLine("Saving MIME part: " & filePath)

                ' Save content to file
                Using outputStream As New FileStream(filePath, FileMode.Create)
                    ' DecodeTo undoes the transfer encoding, such as base64 or quoted-printable,
                    ' so the file holds the raw bytes.
                    attachment.Content.DecodeTo(outputStream)
                End Using

                ' Track the saved file; a later file with the same base name takes the entry
                savedFiles(Path.GetFileNameWithoutExtension(originalFileName).ToLower()) = filePath

                Console.WriteLine("Saved attachment: " & filePath)

                ' Handle specific file types
                Select Case Path.GetExtension(filePath).ToLower()
                    Case ".pdf"
                        ProcessPdfFile(filePath, outputFolder, extractedTextFiles)
                    Case ".txt", ".html", ".htm"
                        ProcessTextFile(filePath, extractedTextFiles)
                    Case ".msg"
                        ' Handle .msg files
                        Console.WriteLine("Processing .msg file: " & filePath)
                        ' OutlookMsgProcessor returns Nothing or an object with the path of the
                        ' MHT it wrote and the paths of the files it extracted. Both are added to
                        ' the same lists as ordinary attachments.
                        Dim emailContent = OutlookMsgProcessor.ProcessMsgFile(filePath, outputFolder)
                        If emailContent IsNot Nothing Then
                            extractedTextFiles.Add(emailContent.MhtPath)
                            ' Dictionary.Add throws on an existing key; the Catch below then logs
                            ' it, and the remaining .msg attachments are not handled.
                            savedFiles.Add(Path.GetFileNameWithoutExtension(emailContent.MhtPath).ToLower(), emailContent.MhtPath)

                            ' Process attachments from .msg file
                            For Each attPath In emailContent.AttachmentPaths
                                ' The same Add rule applies to each attachment's base name.
                                savedFiles.Add(Path.GetFileNameWithoutExtension(attPath).ToLower(), attPath)

                                Select Case Path.GetExtension(attPath).ToLower()
                                    Case ".pdf"
                                        ProcessPdfFile(attPath, outputFolder, extractedTextFiles)
                                    Case ".txt", ".html", ".htm"
                                        extractedTextFiles.Add(attPath)
                                    Case ".msg"
                                        ' Recursive call to process embedded .msg files
                                        Dim embeddedEmailContent = OutlookMsgProcessor.ProcessMsgFile(attPath, outputFolder)
                                        If embeddedEmailContent IsNot Nothing Then
                                            extractedTextFiles.Add(embeddedEmailContent.MhtPath)
                                        End If
                                End Select
                            Next
                        End If
                    Case Else
                        ' No specific processing, just keep the file in savedFiles
                        Console.WriteLine("No specific processing for file type: " & Path.GetExtension(filePath))
                End Select
            Else
                Console.WriteLine($"Unsupported part type: {part.GetType().Name}")
            End If
        Catch ex As Exception
            Console.WriteLine("Error processing MIME part: " & ex.Message)
            Console.WriteLine("Stack Trace: " & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Shared, so it can be called without an instance; it only forwards to
    ''' OutlookMsgProcessor.CleanupOutlookApp.
    ''' </summary>
    Public Shared Sub Cleanup()
        OutlookMsgProcessor.CleanupOutlookApp()
    End Sub

    ''' <summary>
    ''' Writes an attached message out as a standalone .eml named
    ''' NN-embedded_message_&lt;guid&gt;.eml with the next counter value. ProcessEmbeddedEmlFiles
    ''' unpacks it after the outer message finishes.
    ''' </summary>
    Private Sub ProcessMessagePart(embeddedPart As MessagePart, outputFolder As String, savedFiles As Dictionary(Of String, String), extractedTextFiles As List(Of String))
        Try
            ' Generate a unique filename for the embedded message
            Dim embeddedMessageFileName As String = $"embedded_message_{Guid.NewGuid().ToString()}.eml"
            ' With the counter at 5 the name is 05-embedded_message_<guid>.eml; D2 pads to two
            ' digits, and values of 100 or more simply use more digits.
            Dim prefixedFileName As String = $"{attachmentCounter:D2}-{embeddedMessageFileName}"
            attachmentCounter += 1
            Dim filePath As String = GetUniqueFilePath(Path.Combine(outputFolder, prefixedFileName))

            ' Save the embedded message as an .eml file
            Using outputStream As New FileStream(filePath, FileMode.Create)
                ' WriteTo serializes the inner message with its headers and all parts, so
                ' MimeMessage.Load can read it back.
                embeddedPart.Message.WriteTo(outputStream)
            End Using

            ' Keyed by the unprefixed name; the GUID keeps the keys distinct.
            savedFiles.Add(Path.GetFileNameWithoutExtension(embeddedMessageFileName).ToLower(), filePath)

            Console.WriteLine($"Saved embedded message as .eml: {filePath}")

        Catch ex As Exception
            Console.WriteLine($"Error processing MessagePart: {ex.Message}")
            Console.WriteLine($"Stack Trace: {ex.StackTrace}")
        End Try
    End Sub

    ''' <summary>
    ''' Same output as ProcessMessagePart, reached from ProcessPart's message/rfc822 content-type
    ''' branch; the cast requires the entity to be a MessagePart.
    ''' </summary>
    Private Sub ProcessRFC822Message(attachment As MimeEntity, outputFolder As String, savedFiles As Dictionary(Of String, String), extractedTextFiles As List(Of String))
        Try
            Dim embeddedPart As MessagePart = DirectCast(attachment, MessagePart)
            Dim embeddedMessageFileName As String = $"embedded_message_{Guid.NewGuid().ToString()}.eml"
            Dim prefixedFileName As String = $"{attachmentCounter:D2}-{embeddedMessageFileName}"
            attachmentCounter += 1
            Dim filePath As String = GetUniqueFilePath(Path.Combine(outputFolder, prefixedFileName))
            Using outputStream As New FileStream(filePath, FileMode.Create)
                embeddedPart.Message.WriteTo(outputStream)
            End Using
            savedFiles.Add(Path.GetFileNameWithoutExtension(embeddedMessageFileName).ToLower(), filePath)
            Console.WriteLine($"Saved embedded RFC822 message as .eml: {filePath}")
        Catch ex As Exception
            Console.WriteLine($"Error processing RFC822 message: {ex.Message}")
            Console.WriteLine($"Stack Trace: {ex.StackTrace}")
        End Try
    End Sub

    ''' <summary>
    ''' Builds a readable copy of the message: an HTML page with the header fields, the attachment
    ''' names and the body. The page and the inline images go into a multipart/related MIME message
    ''' written to outputPath. Images keep their Content-Id, so cid: references in the body resolve
    ''' inside the file. Errors are logged, not thrown.
    ''' </summary>
    Public Shared Sub SaveEmailAsMht(message As MimeMessage, outputFolder As String, outputPath As String, fileName As String, bodyContent As String, inlineImages As List(Of MimePart))
        Try
            Dim relatedPart As New MultipartRelated()
            Dim sb As New StringBuilder()

            sb.AppendLine("<!DOCTYPE html>")
            sb.AppendLine("<html><head><meta charset='utf-8'><title>Email Content</title>")
            sb.AppendLine("<style>")
            sb.AppendLine("body { font-family: Arial, sans-serif; }")
            sb.AppendLine("table { border-collapse: collapse; }")
            sb.AppendLine("td { padding: 5px; }")
            sb.AppendLine("</style>")
            sb.AppendLine("</head><body>")

            ' Header values are HTML-encoded so angle brackets in addresses show as text instead
            ' of being read as tags.
            sb.AppendLine($"<p><strong>De:</strong> {HttpUtility.HtmlEncode(message.From.ToString())}</p>")
            sb.AppendLine($"<p><strong>Para:</strong> {HttpUtility.HtmlEncode(String.Join("; ", message.To.Select(Function(x) x.ToString())))}</p>")

            If message.Cc.Count > 0 Then  ' Use the appropriate property for CC
                sb.AppendLine($"<p><strong>Cc:</strong> {HttpUtility.HtmlEncode(String.Join("; ", message.Cc.Select(Function(x) x.ToString())))}</p>")
            End If


            sb.AppendLine($"<p><strong>Assunto:</strong> {HttpUtility.HtmlEncode(message.Subject)}</p>")
            ' Shown in the local time zone with a 24-hour clock.
            sb.AppendLine($"<p><strong>Data:</strong> {message.Date.ToLocalTime():yyyy-MM-dd HH:mm:ss}</p>")

            ' Explicitly exclude embedded messages from attachments
            Dim realAttachments = message.Attachments.Where(Function(a) Not TypeOf a Is MessagePart AndAlso TypeOf a Is MimePart AndAlso DirectCast(a, MimePart).ContentDisposition?.Disposition = "attachment")
            If realAttachments.Any() Then
                sb.AppendLine("<p><strong>Anexos:</strong> ")
                ' An attachment without a filename gives an empty entry between the separators.
                Dim attachmentStrings = realAttachments.Select(Function(a) HttpUtility.HtmlEncode(a.ContentDisposition?.FileName))
                sb.AppendLine(String.Join("; ", attachmentStrings))
                sb.AppendLine("</p>")
            End If

            sb.AppendLine("<hr>")

            ' Add email body content
            If Not String.IsNullOrEmpty(bodyContent) Then
                ' A plain-text body is encoded, with its line breaks kept.
                sb.AppendLine(If(message.HtmlBody Is Nothing AndAlso message.TextBody IsNot Nothing, HttpUtility.HtmlEncode(bodyContent).Replace(vbLf, "<br>"), SimplifyHtml(bodyContent)))
            Else
                ' Written when bodyContent is Nothing or empty.
                sb.AppendLine("<p>Este Email Não Contem Texto</p>")
            End If

            sb.AppendLine("</body></html>")

            ' TextPart("html") is added first, so it is the text/html part placed before the
            ' images in the related part.
            Dim htmlPart As New TextPart("html") With {.Text = sb.ToString()}
            relatedPart.Add(htmlPart)

            ' Include inline images
            For Each inlineImage In inlineImages
                If String.IsNullOrEmpty(inlineImage.ContentId) Then
                    ' An image without a Content-Id gets a fresh GUID so it is still addressable
                    ' in the related part, though the body holds no reference to it.
                    inlineImage.ContentId = Guid.NewGuid().ToString()
                End If
                relatedPart.Add(inlineImage)
            Next

            ' Create the MimeMessage
            Dim mhtMessage As New MimeMessage()
            ' message.From(0) throws when the message has no From address; the Catch logs it and
            ' no MHT is written.
            mhtMessage.From.Add(message.From(0))
            mhtMessage.To.AddRange(message.To)
            ' A Nothing subject is replaced by an empty string.
            mhtMessage.Subject = If(message.Subject, "")
            mhtMessage.Body = relatedPart

            ' Save the MHT file
            Using outputStream As New FileStream(outputPath, FileMode.Create)
                ' The whole MIME message, headers included, becomes the MHT file's content.
                mhtMessage.WriteTo(outputStream)
            End Using

            Console.WriteLine($"{fileName} written to file: {outputPath}")
        Catch ex As Exception
            Console.WriteLine($"Error in SaveEmailAsMht: {ex.Message}")
            Console.WriteLine($"Stack Trace: {ex.StackTrace}")
        End Try
    End Sub

    ''' <summary>
    ''' Strips the outer document markup from a full HTML body so it can sit inside the page
    ''' SaveEmailAsMht builds, and drops conditional-comment and VML markup.
    ''' </summary>
    Private Shared Function SimplifyHtml(html As String) As String
        ' Remove DOCTYPE, html, head, body tags, and empty lines
        html = Regex.Replace(html, "<!DOCTYPE[^>]*>", "", RegexOptions.IgnoreCase)
        html = Regex.Replace(html, "<html[^>]*>|</html>", "", RegexOptions.IgnoreCase)
        ' Singleline lets the lazy .*? cross line breaks, so a multi-line head is removed in one
        ' match.
        html = Regex.Replace(html, "<head>.*?</head>", "", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        html = Regex.Replace(html, "<body[^>]*>|</body>", "", RegexOptions.IgnoreCase)

        ' Remove Word-specific conditional comments and their content
        html = Regex.Replace(html, "<!--\[if.*?<!\[endif\]-->", "", RegexOptions.IgnoreCase Or RegexOptions.Singleline)

        ' Remove VML elements
        html = Regex.Replace(html, "<v:.*?</v:.*?>", "", RegexOptions.IgnoreCase Or RegexOptions.Singleline)

        ' Update image src to use CID
        html = Regex.Replace(html, "<img[^>]*src=""cid:([^""]+)""[^>]*>", "<img src=""cid:$1"">", RegexOptions.IgnoreCase)

        Return html
    End Function

    ''' <summary>
    ''' Builds the deduplication key for ProcessPart: the MIME type, then the filename and
    ''' Content-Id when present. An image/png named logo.png with Content-Id abc gives
    ''' image/png_logo.png_abc. Distinct parts with equal values in these fields share one key.
    ''' </summary>
    Private Function GetPartIdentifier(part As MimeEntity) As String
        Dim identifier As New StringBuilder()

        ' MimeType carries no parameters, so a difference in charset alone does not change the
        ' key.
        identifier.Append(part.ContentType.MimeType)

        If TypeOf part Is MimePart Then
            Dim singlePart As MimePart = DirectCast(part, MimePart)
            If Not String.IsNullOrEmpty(singlePart.FileName) Then
                identifier.Append("_").Append(singlePart.FileName)
            End If
            If Not String.IsNullOrEmpty(singlePart.ContentId) Then
                identifier.Append("_").Append(singlePart.ContentId)
            End If
        End If

        Return identifier.ToString()
    End Function

    ''' <summary>
    ''' Matches an undecorated text part, the form a bare body takes. Such parts are not saved as
    ''' files because the body reaches the MHT through HtmlBody or TextBody.
    ''' </summary>
    Private Function IsLikelyEmailBody(candidatePart As MimePart) As Boolean
        ' Check if the part has a content type of text/plain or text/html
        ' and has neither a filename nor a content disposition (which typically indicates it's not an attachment)
        Return (candidatePart.ContentType.MimeType.Equals("text/plain", StringComparison.OrdinalIgnoreCase) OrElse
                candidatePart.ContentType.MimeType.Equals("text/html", StringComparison.OrdinalIgnoreCase)) AndAlso
               String.IsNullOrEmpty(candidatePart.FileName) AndAlso
               candidatePart.ContentDisposition Is Nothing
    End Function

    ''' <summary>
    ''' Produces the on-disk name: the part's own filename or a generated one, with invalid path
    ''' characters replaced by underscores, plus a prefix. Parts of an unpacked embedded message get
    ''' the fixed 9999-MSG_ prefix; all others take the next counter value. With the counter at 3,
    ''' the filename a:b.pdf gives 03-a_b.pdf and leaves the counter at 4.
    ''' </summary>
    Private Shared Function GetSafeFileName(attachment As MimePart, isEmbedded As Boolean) As String
        Dim originalFileName As String = attachment.FileName

        ' If no filename, generate one based on content type and disposition
        If String.IsNullOrEmpty(originalFileName) Then
            If Not String.IsNullOrEmpty(attachment.ContentId) Then
                ' Handle inline images or embedded content
                originalFileName = "inline_image_" & attachment.ContentId & GetDefaultExtension(If(attachment.ContentType IsNot Nothing, attachment.ContentType.MimeType, Nothing))
            Else
                originalFileName = "attachment_" & Guid.NewGuid().ToString() & GetDefaultExtension(If(attachment.ContentType IsNot Nothing, attachment.ContentType.MimeType, Nothing))
            End If
        End If

        ' Remove invalid filename characters
        For Each c As Char In Path.GetInvalidFileNameChars()
            ' Path separators are among these characters, so the name stays a single path segment.
            originalFileName = originalFileName.Replace(c, "_"c)
        Next

        ' Add prefix for embedded emails if necessary
        If isEmbedded Then
            Return "9999-MSG_" & originalFileName
        Else
            Dim prefix As String
            ' The read and the increment happen together under the lock.
            SyncLock attachmentCounterLock
                prefix = attachmentCounter.ToString("D2") & "-"
                attachmentCounter += 1
            End SyncLock
            Return prefix & originalFileName
        End If
    End Function

    ''' <summary>
    ''' True for any path containing 999-MSG, which includes the 999-MSG_ subfolders made by
    ''' ProcessEmbeddedMessageContent. The whole path is checked, so a parent folder containing that
    ''' text also counts.
    ''' </summary>
    Private Shared Function IsEmbeddedEmail(outputFolder As String) As Boolean
        ' This is a heuristic approach. You might need to adjust it based on your file structure.
        Return outputFolder.Contains("999-MSG")
    End Function

    ''' <summary>
    ''' Maps a MIME type to an extension by its subtype only, so any type ending in /pdf gives .pdf.
    ''' Unknown subtypes are logged and returned after a dot, e.g. application/x-foo gives .x-foo.
    ''' Nothing, empty or slash-less input gives .bin.
    ''' </summary>
    Private Shared Function GetDefaultExtension(mimeType As String) As String
        If String.IsNullOrEmpty(mimeType) Then Return ".bin"

        ' Parse the MIME type to get the main type and subtype
        Dim parts As String() = mimeType.Split("/"c)
        If parts.Length < 2 Then Return ".bin"

        ' Use only the subtype part of the MIME type
        Dim fileType As String = parts(1).ToLower()

        ' Handle fileType matching
        Select Case fileType
            ' Microsoft Office
            Case "vnd.ms-outlook"
                Return ".msg"
            ' Legacy Word, OpenXML, macro-enabled and OpenDocument text types all map to .doc
            ' here.
            Case "msword", "vnd.openxmlformats-officedocument.wordprocessingml.document", "vnd.ms-word.document.macroenabled.12", "vnd.ms-word.template.macroenabled.12", "vnd.oasis.opendocument.text"
                Return ".doc"
            Case "rtf"
                Return ".rtf"

                ' Text formats
            Case "plain", "text"
                Return ".txt"
            Case "xml"
                Return ".xml"
            Case "html"
                Return ".html"

                ' Excel
            Case "vnd.ms-excel", "vnd.openxmlformats-officedocument.spreadsheetml.sheet", "vnd.ms-excel.sheet.macroenabled.12", "vnd.ms-excel.template.macroenabled.12", "vnd.oasis.opendocument.spreadsheet"
                Return ".xls"
            Case "csv"
                Return ".csv"

                ' PowerPoint
            Case "vnd.ms-powerpoint", "vnd.openxmlformats-officedocument.presentationml.presentation"
                Return ".ppt"

                ' PDF
            Case "pdf"
                Return ".pdf"

                ' Image formats
            Case "jpeg", "jpg"
                Return ".jpg"
            Case "png"
                Return ".png"
            Case "gif"
                Return ".gif"
            Case "bmp"
                Return ".bmp"
            Case "svg+xml"
                Return ".svg"
            Case "webp"
                Return ".webp"
            Case "tiff"
                Return ".tif"
            Case "x-icon"
                Return ".ico"

                ' Archive formats
            Case "zip", "x-zip-compressed"
                Return ".zip"
            Case "x-rar-compressed"
                Return ".rar"
            Case "x-7z-compressed"
                Return ".7z"

                ' Video formats
            Case "mp4"
                Return ".mp4"
            Case "x-matroska"
                Return ".mkv"
            Case "x-flv"
                Return ".flv"
            Case "x-msvideo"
                Return ".avi"
            Case "x-ms-wmv"
                Return ".wmv"
            ' Only the subtype is looked at, so audio/mpeg and video/mpeg both give .mp3.
            Case "mpeg"
                Return ".mp3"  ' Could also be .mpeg, but .mp3 is more common for audio

                ' Audio formats
            Case "wav"
                Return ".wav"
            Case "flac"
                Return ".flac"
            Case "aac"
                Return ".aac"
            Case "ogg"
                Return ".ogg"

                ' Fallback
            Case "octet-stream"
                Return ".bin"
            Case Else
                ' Log unknown extensions for further investigation
                Console.WriteLine("Extension not explicitly supported: ." & fileType & " (MIME type: " & mimeType & ")")
                Return "." & fileType
        End Select
    End Function

    ''' <summary>
    ''' Writes the PDF's text to ojmailtemp_&lt;name&gt;_extracted.txt in outputFolder and records
    ''' that path. The ojmailtemp_ prefix marks the file for CleanupTemporaryFiles after the search.
    ''' For example, 02-report.pdf yields ojmailtemp_02-report_extracted.txt.
    ''' </summary>
    Private Sub ProcessPdfFile(filePath As String, outputFolder As String, extractedTextFiles As List(Of String))
        Try
            Console.WriteLine($"Processing PDF file: {filePath}")

            ' Returns whatever text was read before any error, possibly empty, so a damaged PDF
            ' still produces a file.
            Dim extractedText As String = ExtractTextFromPDF(filePath)

            Dim extractedTextFileName As String = $"ojmailtemp_{Path.GetFileNameWithoutExtension(filePath)}_extracted.txt"
            Dim extractedTextFilePath As String = GetUniqueFilePath(Path.Combine(outputFolder, extractedTextFileName))
            System.IO.File.WriteAllText(extractedTextFilePath, extractedText)
            extractedTextFiles.Add(extractedTextFilePath)

            Console.WriteLine($"Extracted text from PDF and saved to: {extractedTextFilePath}")
        Catch ex As Exception
            Console.WriteLine($"Error processing PDF file: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Text and HTML attachments are already searchable as they are, so only their path is
    ''' recorded.
    ''' </summary>
    Private Sub ProcessTextFile(filePath As String, extractedTextFiles As List(Of String))
        Try
            Console.WriteLine($"Processing text file: {filePath}")
            ' No need to write content to a new file, as it's already in a text format.
            extractedTextFiles.Add(filePath)
            Console.WriteLine($"Added text file to extracted files list: {filePath}")
        Catch ex As Exception
            Console.WriteLine($"Error processing text file: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Concatenates the text of every page, numbered from 1 as iText counts them. A new strategy is
    ''' used per page, so no state carries across pages. On an error, the text from earlier pages is
    ''' returned.
    ''' </summary>
    Private Function ExtractTextFromPDF(pdfPath As String) As String
        Dim extractedText As New StringBuilder()
        Try
            Using pdfDoc As New PdfDocument(New PdfReader(pdfPath))
                Dim numberOfPages As Integer = pdfDoc.GetNumberOfPages()
                For page As Integer = 1 To numberOfPages
                    Dim currentPage As PdfPage = pdfDoc.GetPage(page)
                    Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                    extractedText.Append(PdfTextExtractor.GetTextFromPage(currentPage, strategy))
                Next
            End Using
        Catch ex As Exception
            Console.WriteLine($"Error extracting text from PDF: {ex.Message}")
        End Try
        Return extractedText.ToString()
    End Function

    ''' <summary>
    ''' Loads the regex lists from two files in the user's Documents folder, one pattern per line.
    ''' Every pattern is run over subject and body, then over each .pdf, .txt, .html, .htm and .mht
    ''' file directly in outputFolder, not its subfolders. For files, the file name is searched in
    ''' place of the subject. A missing config file throws to the caller.
    ''' </summary>
    Private Sub SearchPatternsInFiles(outputFolder As String, itemSubject As String, itemBody As String)
        Dim patternsNuipc As String() = File.ReadAllLines(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "OJTools", "ExportarEmails", "config", "regex_nuipc.txt"))
        Dim patternsRef As String() = File.ReadAllLines(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "OJTools", "ExportarEmails", "config", "regex_ref.txt"))
        ' Patterns from regex_ref.txt are also passed on their own so SearchPattern can send their
        ' hits to the second list box.
        Dim allPatterns As String() = patternsNuipc.Concat(patternsRef).ToArray()

        For Each pattern In allPatterns
            SearchPattern(pattern, itemSubject, itemBody, myFormInstance, patternsRef, False)
        Next

        For Each filePath In Directory.GetFiles(outputFolder)
            Dim extension As String = Path.GetExtension(filePath).ToLower()
            Select Case extension
                Case ".pdf"
                    ' PDFs are read again here. Their extracted .txt files are also in the folder
                    ' until cleanup, so PDF text is searched twice, and UpdateUI drops the
                    ' duplicate hits.
                    Dim pdfText As String = ExtractTextFromPDF(filePath)
                    For Each pattern In allPatterns
                        SearchPattern(pattern, Path.GetFileName(filePath), pdfText, myFormInstance, patternsRef, True)
                    Next
                Case ".txt", ".html", ".htm", ".mht"
                    ' .mht content is searched as raw MIME text, with encoded parts as they are
                    ' stored.
                    Dim content As String = System.IO.File.ReadAllText(filePath)
                    For Each pattern In allPatterns
                        SearchPattern(pattern, Path.GetFileName(filePath), content, myFormInstance, patternsRef, True)
                    Next
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Runs one regex over subject and body and normalizes each hit. New hits go to lstResultsRef
    ''' when the pattern came from regex_ref.txt, else to lstResults. Returns whether anything
    ''' matched. The UI update is marshalled to the form's thread when called from another thread.
    ''' </summary>
    Public Function SearchPattern(strPattern As String, strSubject As String, strBody As String, myForm As frmPesquisaN, patterns_ref() As String, isAttachment As Boolean) As Boolean
        ' Matches a hyphen that has a digit or whitespace on each side.
        Dim dashRegex As New Regex("(?<=[0-9]|\s)-(?=[0-9]|\s)")
        Dim patternRegex As New Regex(strPattern)
        Dim matchFound As Boolean = False
        Dim listControl As ListBox
        ' Exact string comparison, so a pattern listed in both files counts as a reference
        ' pattern.
        If patterns_ref.Contains(strPattern) Then
            listControl = myForm.lstResultsRef
        Else
            listControl = myForm.lstResults
        End If
        Dim inputs() As String = {strSubject, strBody}
        Dim allMatches As New HashSet(Of String)()

        For Each input As String In inputs
            ' An e-mail without a subject gives Nothing, searched as empty text.
            For Each regexMatch As Match In patternRegex.Matches(If(input, ""))
                ' A match "pt 12 - 34" has its hyphen, which sits between spaces, replaced by "/",
                ' its spaces dropped and its letters upper-cased: PT12/34.
                Dim cleanedMatch As String = dashRegex.Replace(regexMatch.Value, "/").Replace(" ", "").ToUpper()
                allMatches.Add(cleanedMatch)
                matchFound = True
            Next
        Next

        ' Invoke waits until the UI thread has run UpdateUI, so the matches are in the list before
        ' this returns.
        If myForm.InvokeRequired Then
            myForm.Invoke(New Action(Sub() UpdateUI(myForm, listControl, allMatches)))
        Else
            UpdateUI(myForm, listControl, allMatches)
        End If

        Return matchFound
    End Function

    ''' <summary>
    ''' Appends matches not already listed, then copies the first item of the updated list into its
    ''' details text box, upper-cased. With an empty match set, the details box is still refreshed
    ''' from existing items.
    ''' </summary>
    Private Sub UpdateUI(myForm As frmPesquisaN, listControl As ListBox, matches As HashSet(Of String))
        For Each matchText As String In matches
            If Not listControl.Items.Contains(matchText) Then
                listControl.Items.Add(matchText)
            End If
        Next

        If listControl Is myForm.lstResultsRef AndAlso myForm.lstResultsRef.Items.Count > 0 Then
            myForm.txtResultDetailsRef.Text = myForm.lstResultsRef.Items(0).ToString().ToUpper()
        End If

        If listControl Is myForm.lstResults AndAlso myForm.lstResults.Items.Count > 0 Then
            myForm.txtResultDetails.Text = myForm.lstResults.Items(0).ToString().ToUpper()
        End If
    End Sub

    ''' <summary>
    ''' Returns filePath shortened to 255 characters, or the first free name with _1, _2 and so on
    ''' before the extension. The suffix is always applied to the original base name, so report.pdf
    ''' goes to report_1.pdf, then report_2.pdf, never report_1_2.pdf.
    ''' </summary>
    Private Function GetUniqueFilePath(filePath As String) As String
        Dim directoryPath As String = Path.GetDirectoryName(filePath)
        Dim fileNameWithoutExt As String = Path.GetFileNameWithoutExtension(filePath)
        Dim extension As String = Path.GetExtension(filePath)
        Dim count As Integer = 1

        ' First, truncate the initial file path if it's too long
        filePath = TruncateFilePath(filePath, 255)

        ' Each pass tries the next count; this loop only probes names and creates no file.
        Do While File.Exists(filePath)
            ' The name is shortened before the suffix is added, so truncation never cuts it off.
            Dim shortenedName As String = Path.GetFileNameWithoutExtension(TruncateFilePath(Path.Combine(directoryPath, fileNameWithoutExt & extension), 255 - $"_{count}".Length))
            Dim uniqueFileName As String = $"{shortenedName}_{count}{extension}"
            filePath = Path.Combine(directoryPath, uniqueFileName)
            count += 1
        Loop

        Return filePath
    End Function

    ''' <summary>
    ''' Cuts only the base name, so the directory and extension stay intact. With maxLength 255, a
    ''' directory of 200 characters and extension .pdf, the name gets 255 - 200 - 4 - 1 = 50
    ''' characters. Throws when the directory and extension alone leave no room.
    ''' </summary>
    Private Function TruncateFilePath(filePath As String, maxLength As Integer) As String
        If filePath.Length <= maxLength Then
            Return filePath
        End If

        Dim directoryPath As String = Path.GetDirectoryName(filePath)
        Dim fileName As String = Path.GetFileName(filePath)
        Dim extension As String = Path.GetExtension(fileName)
        Dim fileNameWithoutExt As String = Path.GetFileNameWithoutExtension(fileName)

        ' Calculate maximum allowed length for the filename part
        Dim maxFileNameLength As Integer = maxLength - directoryPath.Length - extension.Length - 1 ' -1 for the path separator

        ' Ensure we don't exceed the maximum path length
        If maxFileNameLength < 1 Then
            Throw New ArgumentException("Path is too long to truncate")
        End If

        ' Truncate the filename part
        Dim truncatedFileName As String = fileNameWithoutExt.Substring(0, Math.Min(fileNameWithoutExt.Length, maxFileNameLength))

        Return Path.Combine(directoryPath, truncatedFileName & extension)
    End Function

    ''' <summary>
    ''' Deletes helper files anywhere under outputFolder: names that start with ojmailtemp_ or
    ''' temp_inline_, end with _extracted.txt, or match image*.jpg, .png or .jpeg. Each failure is
    ''' logged and the rest continue. Prefixed saves such as 02-image.png do not start with image
    ''' and are kept.
    ''' </summary>
    Private Sub CleanupTemporaryFiles(outputFolder As String)
        Try
            ' Get all files in the output folder and its subfolders
            For Each tempFile As String In Directory.GetFiles(outputFolder, "*", SearchOption.AllDirectories)
                Dim fileName As String = Path.GetFileName(tempFile)
                ' The comparisons are case-sensitive, so Image1.PNG is kept.
                If fileName.StartsWith("ojmailtemp_") OrElse
                   fileName.EndsWith("_extracted.txt") OrElse
                   fileName.StartsWith("temp_inline_") OrElse
                   (fileName.StartsWith("image") AndAlso (fileName.EndsWith(".jpg") OrElse fileName.EndsWith(".png") OrElse fileName.EndsWith(".jpeg"))) Then
                    Try
                        File.Delete(tempFile)
                        Console.WriteLine($"Deleted temporary file: {tempFile}")
                    Catch ex As Exception
                        Console.WriteLine($"Error deleting temporary file {tempFile}: {ex.Message}")
                    End Try
                End If
            Next
        Catch ex As Exception
            Console.WriteLine($"Error in CleanupTemporaryFiles: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Unpacks every .eml under outputFolder through ProcessEmbeddedMessageContent, then deletes
    ''' it; a file that fails to load stays on disk and the loop moves on. Unpacking can move new
    ''' .eml files into the folder, so the method calls itself again while a scan finds names
    ''' outside the snapshot it started with.
    ''' </summary>
    Private Sub ProcessEmbeddedEmlFiles(outputFolder As String)
        Dim emlFiles As String() = Directory.GetFiles(outputFolder, "*.eml", SearchOption.AllDirectories)
        For Each emlFile As String In emlFiles
            Try
                Console.WriteLine($"Processing embedded EML file: {emlFile}")
                ' ProcessEmbeddedMessageContent catches its own errors, so reaching the Delete
                ' does not mean unpacking succeeded.
                Dim embeddedEmlMessage As MimeMessage = MimeMessage.Load(emlFile)
                ProcessEmbeddedMessageContent(embeddedEmlMessage, outputFolder, emlFile)

                ' Delete the embedded EML file after processing
                File.Delete(emlFile)
                Console.WriteLine($"Deleted embedded EML file: {emlFile}")
            Catch ex As Exception
                Console.WriteLine($"Error processing embedded EML file {emlFile}: {ex.Message}")
            End Try
        Next
        ' A message attached to one of these was moved up as a new .eml file; those go in turn.
        If Directory.GetFiles(outputFolder, "*.eml", SearchOption.AllDirectories).Except(emlFiles).Any() Then ProcessEmbeddedEmlFiles(outputFolder)
    End Sub

    ''' <summary>
    ''' Unpacks one embedded message into its own 999-MSG_&lt;eml name&gt; subfolder, which makes
    ''' GetSafeFileName give its files the 9999-MSG_ prefix. It then builds 999-MSG_email.mht there
    ''' and searches it. The Finally cleans temp files, moves the remaining files into outputFolder
    ''' and tries to delete the subfolder, even after a failed unpack.
    ''' </summary>
    Private Sub ProcessEmbeddedMessageContent(message As MimeMessage, outputFolder As String, emlFilePath As String)
        Dim extractedTextFiles As New List(Of String)()
        Dim savedFiles As New Dictionary(Of String, String)()
        ' Create a dedicated folder for this embedded message
        Dim embeddedMessageFolder As String = ""
        Dim emailBody As String = String.Empty
        Try
            ' 05-embedded_message_<guid>.eml unpacks into the folder
            ' 999-MSG_05-embedded_message_<guid>.
            embeddedMessageFolder = Path.Combine(outputFolder, $"999-MSG_{Path.GetFileNameWithoutExtension(emlFilePath)}")
            Directory.CreateDirectory(embeddedMessageFolder)

            Dim emailSubject As String = message.Subject
            emailBody = String.Empty

            Console.WriteLine($"Processing embedded email: Subject: {emailSubject}")
            Console.WriteLine($"From: {message.From}")
            Console.WriteLine($"To: {String.Join(", ", message.To)}")
            Console.WriteLine($"Date: {message.Date}")

            ' Get the body content
            If message.HtmlBody IsNot Nothing Then
                emailBody = message.HtmlBody
            ElseIf message.TextBody IsNot Nothing Then
                emailBody = message.TextBody
            End If

            ' Process attachments and track inline images
            Dim processedParts As New HashSet(Of String)()
            Dim inlineImages As New List(Of MimePart)()

            ' Process body parts and attachments
            For Each part In message.BodyParts
                ProcessPart(part, embeddedMessageFolder, savedFiles, extractedTextFiles, processedParts, inlineImages)
            Next

            For Each attachment In message.Attachments
                ProcessPart(attachment, embeddedMessageFolder, savedFiles, extractedTextFiles, processedParts, inlineImages)
            Next

            ' Save the embedded message as MHT
            Dim mhtPath As String = GetUniqueFilePath(Path.Combine(embeddedMessageFolder, "999-MSG_email.mht"))
            SaveEmailAsMht(message, embeddedMessageFolder, mhtPath, "999-MSG_email.mht", emailBody, inlineImages)

            ' Search patterns within the embedded email
            SearchPatternsInFiles(embeddedMessageFolder, emailSubject, emailBody)

        Catch ex As Exception
            Console.WriteLine($"Error processing embedded email content: {ex.Message}")
            Console.WriteLine($"Stack Trace: {ex.StackTrace}")
        Finally
            ' Clean up temporary files within the embedded message folder
            If Not String.IsNullOrEmpty(embeddedMessageFolder) Then
                ' Must come before the move so temporary files are not carried into outputFolder.
                CleanupTemporaryFiles(embeddedMessageFolder)

                ' Move remaining files to the main output folder
                MoveFilesToMainFolder(embeddedMessageFolder, outputFolder)

                ' Delete the now-empty subfolder
                Try
                    ' The recursive delete removes anything the move left behind.
                    Directory.Delete(embeddedMessageFolder, True)
                    Console.WriteLine($"Deleted temporary folder: {embeddedMessageFolder}")
                Catch ex As Exception
                    Console.WriteLine($"Error deleting temporary folder {embeddedMessageFolder}: {ex.Message}")
                End Try
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Moves each file up under a unique name, then repeats for each subfolder into a same-named
    ''' folder under the destination. An error is logged and stops the remaining moves for that
    ''' folder.
    ''' </summary>
    Private Sub MoveFilesToMainFolder(sourceFolder As String, destinationFolder As String)
        Try
            For Each sourceFile In Directory.GetFiles(sourceFolder)
                Dim destFile As String = Path.Combine(destinationFolder, Path.GetFileName(sourceFile))
                ' GetUniqueFilePath keeps a same-named file already in the destination, e.g. when
                ' two messages each produce 999-MSG_email.mht.
                File.Move(sourceFile, GetUniqueFilePath(destFile))
                Console.WriteLine($"Moved file: {sourceFile} to {destFile}")
            Next

            For Each subfolder In Directory.GetDirectories(sourceFolder)
                Dim destSubfolder As String = Path.Combine(destinationFolder, Path.GetFileName(subfolder))
                MoveFilesToMainFolder(subfolder, destSubfolder)
            Next
        Catch ex As Exception
            Console.WriteLine($"Error moving files from {sourceFolder} to {destinationFolder}: {ex.Message}")
        End Try
    End Sub

End Class
