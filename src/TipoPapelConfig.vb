' Keeps a list of checked strings in a text file under the user's Personal folder, one item per
' line, and reads it back. The constructor creates the config folder first, so later saves don't
' fail for lack of a directory. Save and load catch their own failures, print them and append them
' to an error log in a sibling temp folder. If the file is missing or can't be read, load returns
' an empty list rather than Nothing. Errors while writing that log are only printed.
Imports System.IO

Public Class TipoPapelConfig
    Private ReadOnly configPath As String = Path.Combine(
        Environment.GetFolderPath(Environment.SpecialFolder.Personal),
    "OJTools", "ExportarEmails", "config", "tipopapel_config.txt")

    Public Sub New()
        Dim directoryPath = Path.GetDirectoryName(configPath)
        If Not Directory.Exists(directoryPath) Then
            Directory.CreateDirectory(directoryPath)
            Console.WriteLine($"Created directory: {directoryPath}")
        End If
    End Sub

    Public Sub SaveCheckedItems(checkedItems As List(Of String))
        Try
            Console.WriteLine($"Saving {checkedItems.Count} items to {configPath}")
            ' WriteAllLines overwrites the whole file, so each save replaces the previous set; an
            ' empty list leaves an empty file that loads back as zero items.
            File.WriteAllLines(configPath, checkedItems)
            Console.WriteLine("Save completed successfully")
        Catch ex As Exception
            Console.WriteLine($"Error saving checked items: {ex.Message}")
            LogError($"SaveCheckedItems failed: {ex}")
        End Try
    End Sub

    Public Function LoadCheckedItems() As List(Of String)
        Try
            If File.Exists(configPath) Then
                Dim items = File.ReadAllLines(configPath).ToList()
                Console.WriteLine($"Loaded {items.Count} items from {configPath}")
                Return items
            End If
            Console.WriteLine("Config file not found, returning empty list")
        Catch ex As Exception
            Console.WriteLine($"Error loading checked items: {ex.Message}")
            LogError($"LoadCheckedItems failed: {ex}")
        End Try
        Return New List(Of String)
    End Function

    Private Sub LogError(errorMessage As String)
        Try
            ' Only the config folder is created by the constructor; if this temp folder is absent,
            ' AppendAllText throws and the entry reaches only the console.
            Dim logPath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "OJTools", "ExportarEmails", "temp", "errorlog.txt")
            Dim logEntry As String = $"{DateTime.Now:yyyy-MM-dd HH:mm:ss} - TipoPapelConfig - {errorMessage}{Environment.NewLine}"
            File.AppendAllText(logPath, logEntry)
        Catch ex As Exception
            Console.WriteLine($"Error writing to log: {ex.Message}")
        End Try
    End Sub
End Class
