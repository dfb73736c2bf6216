Imports System.IO

''' <summary>
''' Writes one file per calendar day in _logPath. Every failure is swallowed, so logging never
''' throws to callers.
''' </summary>
Public Class TrnMagLogger
    Private ReadOnly _logPath As String

    Public Sub New(logPath As String)
        _logPath = logPath
        InitializeLogger()
    End Sub

    Private Sub InitializeLogger()
        Try
            ' Create log directory if it doesn't exist
            If Not Directory.Exists(_logPath) Then
                Directory.CreateDirectory(_logPath)
            End If

            ' Log initialization
            LogMessage("Logger initialized")
        Catch ex As Exception
            ' If we can't initialize logging, we'll just silently fail
        End Try
    End Sub

    Public Sub LogMessage(message As String)
        Try
            ' Ensure directory exists before each write
            If Not Directory.Exists(_logPath) Then
                Directory.CreateDirectory(_logPath)
            End If

            ' The name uses the date of each call, so entries after midnight go into the next
            ' day's file.
            Dim logFile As String = Path.Combine(_logPath, $"TurnoMag_{DateTime.Now:yyyy-MM-dd}.log")
            Dim logEntry As String = $"[{DateTime.Now:yyyy-MM-dd HH:mm:ss}] {message}{Environment.NewLine}"
            File.AppendAllText(logFile, logEntry)
        Catch ex As Exception
            ' Silently fail if we can't write to log
        End Try
    End Sub

    ''' <summary>
    ''' Only the inner exception's message is written, not its stack. The dashed line separates
    ''' entries.
    ''' </summary>
    Public Sub LogError(source As String, ex As Exception)
        Try
            ' Ensure directory exists before each write
            If Not Directory.Exists(_logPath) Then
                Directory.CreateDirectory(_logPath)
            End If

            Dim logFile As String = Path.Combine(_logPath, $"TurnoMag_{DateTime.Now:yyyy-MM-dd}.log")
            Dim logEntry As String = $"[{DateTime.Now:yyyy-MM-dd HH:mm:ss}] ERROR in {source}{Environment.NewLine}" &
                                   $"Message: {ex.Message}{Environment.NewLine}" &
                                   $"Stack Trace: {ex.StackTrace}{Environment.NewLine}" &
                                   If(ex.InnerException IsNot Nothing, $"Inner Exception: {ex.InnerException.Message}{Environment.NewLine}", "") &
                                   "----------------------------------------" & Environment.NewLine
            File.AppendAllText(logFile, logEntry)
        Catch ex2 As Exception
            ' Silently fail if we can't write to log
        End Try
    End Sub
End Class
