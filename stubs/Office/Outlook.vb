' Stand-in for Microsoft.Office.Interop.Outlook: no Outlook runs here. .msg files are read with the
' served package MsgReader; a sent message is written as an .eml (MimeKit) to
' Documents/OJTools/Outlook/Sent, so nothing leaves the machine.
Imports System.Runtime.InteropServices

Namespace Microsoft.Office.Interop.Outlook
    Public Enum OlBodyFormat
        olFormatUnspecified = 0
        olFormatPlain = 1
        olFormatHTML = 2
        olFormatRichText = 3
    End Enum

    <ProgId("Outlook.Application")>
    Public Class Application
        Public ReadOnly Property Session As New [NameSpace]()

        Public Function CreateItem(ItemType As Integer) As Object
            ' ItemType is ignored and a MailItem always comes back; Outlook creates the item type
            ' asked for.
            Return New MailItem()
        End Function

        ''' <summary>
        ''' Does nothing here; Outlook's Quit closes the application.
        ''' </summary>
        Public Sub Quit()
        End Sub
    End Class

    Public Class [NameSpace]
        ''' <summary>Opens a .msg file through the served package MsgReader.</summary>
        Public Function OpenSharedItem(Path As String) As Object
            Using message As New MsgReader.Outlook.Storage.Message(Path, FileAccess.Read)
                Dim item As New MailItem() With {
                    .Subject = If(message.Subject, ""),
                    .SenderName = If(message.Sender?.DisplayName, ""),
                    .SenderEmailAddress = If(message.Sender?.Email, ""),
                    .To = message.GetEmailRecipients(MsgReader.Outlook.RecipientType.To, False, False),
                    .SentOn = If(message.SentOn?.LocalDateTime, Date.MinValue),
                    .Body = If(message.BodyText, ""),
                    .HTMLBody = If(message.BodyHtml, "")
                }
                item.BodyFormat = If(item.HTMLBody <> "", OlBodyFormat.olFormatHTML, OlBodyFormat.olFormatPlain)
                For Each part In message.Attachments
                    If TypeOf part Is MsgReader.Outlook.Storage.Attachment Then
                        Dim file = DirectCast(part, MsgReader.Outlook.Storage.Attachment)
                        item.Attachments.Items.Add(New Attachment(file.FileName, file.Data))
                    ElseIf TypeOf part Is MsgReader.Outlook.Storage.Message Then
                        Dim embedded = DirectCast(part, MsgReader.Outlook.Storage.Message)
                        Using data As New MemoryStream()
                            embedded.Save(data)
                            item.Attachments.Items.Add(New Attachment(If(embedded.FileName, "message.msg"), data.ToArray()))
                        End Using
                    End If
                Next
                Return item
            End Using
        End Function
    End Class

    Public Class MailItem
        Public Property Subject As String = ""
        Public Property Body As String = ""
        Public Property HTMLBody As String = ""
        Public Property BodyFormat As OlBodyFormat = OlBodyFormat.olFormatPlain
        Public Property SenderName As String = ""
        Public Property SenderEmailAddress As String = ""
        Public Property SentOn As Date
        Public Property [To] As String = ""
        Public ReadOnly Property Attachments As New Attachments()

        ''' <summary>Writes the message as an .eml into Documents/OJTools/Outlook/Sent; nothing leaves the machine.</summary>
        Public Sub Send()
            Dim message As New MimeKit.MimeMessage()
            message.From.Add(New MimeKit.MailboxAddress(Environment.UserName, Environment.UserName & "@localhost"))
            For Each address In [To].Split(";"c).Select(Function(a) a.Trim()).Where(Function(a) a <> "")
                message.To.Add(MimeKit.MailboxAddress.Parse(address))
            Next
            message.Subject = Subject
            ' Only the plain Body is written, so HTMLBody and BodyFormat have no effect on the
            ' sent message, unlike Outlook.
            Dim body As New MimeKit.BodyBuilder With {.TextBody = Me.Body}
            For Each attachment In Attachments.Items
                body.Attachments.Add(attachment.FileName, attachment.Data)
            Next
            message.Body = body.ToMessageBody()
            Dim sent = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "OJTools", "Outlook", "Sent")
            Directory.CreateDirectory(sent)
            message.WriteTo(System.IO.Path.Combine(sent, $"{DateTime.Now:yyyyMMdd-HHmmss}-{Guid.NewGuid():N}.eml"))
        End Sub
    End Class

    Public Class Attachments
        Implements IEnumerable
        Friend ReadOnly Items As New List(Of Attachment)

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        Public Function Add(Source As Object) As Attachment
            Dim attachment As New Attachment(System.IO.Path.GetFileName(CStr(Source)), System.IO.File.ReadAllBytes(CStr(Source)))
            Items.Add(attachment)
            Return attachment
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.GetEnumerator()
        End Function
    End Class

    Public Class Attachment
        Public ReadOnly Property FileName As String
        Public ReadOnly Property DisplayName As String
        Friend ReadOnly Data As Byte()

        Friend Sub New(fileName As String, data As Byte(), Optional displayName As String = Nothing)
            Me.FileName = fileName
            Me.DisplayName = If(displayName, fileName)
            Me.Data = data
        End Sub

        Public Sub SaveAsFile(Path As String)
            System.IO.File.WriteAllBytes(Path, Data)
        End Sub
    End Class
End Namespace
