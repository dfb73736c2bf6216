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
            Return New MailItem()
        End Function

        Public Sub Quit()
        End Sub
    End Class

    Public Class [NameSpace]
        Public Function OpenSharedItem(Path As String) As Object
            Throw New NotImplementedException("Outlook stand-in: opening .msg files")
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

        Public Sub Send()
            Throw New NotImplementedException("Outlook stand-in: sending")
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
