Imports System.IO

''' <summary>
''' Counts the exports run, in config\stats.txt.
''' </summary>
Public Class StatsTracker
    Public Shared ReadOnly Property Instance As New StatsTracker()

    Public Sub IncrementExecuteCount()
        Dim statsPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "OJTools", "ExportarEmails", "config", "stats.txt")
        Dim count As Integer = 0
        ' A missing file or content that does not parse, e.g. "abc", leaves count at 0, so the
        ' file is rewritten as "1".
        If File.Exists(statsPath) Then Integer.TryParse(File.ReadAllText(statsPath).Trim(), count)
        ' The folder is created before the write because WriteAllText does not create missing
        ' folders.
        Directory.CreateDirectory(Path.GetDirectoryName(statsPath))
        File.WriteAllText(statsPath, (count + 1).ToString())
    End Sub
End Class
