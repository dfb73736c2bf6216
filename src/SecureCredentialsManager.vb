Imports System.IO
Imports System.Security.Cryptography

''' <summary>
''' Reads the SharePoint credentials from config\sharepoint.cred, protected with ProtectedData for
''' the current user: the first line is the user name, the second the password.
''' </summary>
Public Class SecureCredentialsManager
    Public Shared Function GetCredentials() As (String, String)
        Try
            Dim credentialsPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "OJTools", "ExportarEmails", "config", "sharepoint.cred")
            Dim plain = ProtectedData.Unprotect(File.ReadAllBytes(credentialsPath), Nothing, DataProtectionScope.CurrentUser)
            Dim lines = Text.Encoding.UTF8.GetString(plain).Split({vbCrLf, vbLf}, StringSplitOptions.None)
            Return (lines(0), lines(1))
        Catch ex As Exception
            ' Missing or unreadable credentials count as none.
            Return ("", "")
        End Try
    End Function
End Class
