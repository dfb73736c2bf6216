Imports System.Threading

''' <summary>
''' Prepares the clipboard before a field is read from the client application.
''' </summary>
Public Module TextPreprocessor
    ''' <summary>
    ''' Clears the clipboard, so a field that cannot be read leaves its box empty instead of the
    ''' previous field's value. Called from worker threads, so the clipboard is used from an STA
    ''' thread of its own.
    ''' </summary>
    Public Sub FormatarTextoCliente()
        Dim worker As New Thread(Sub() Clipboard.Clear())
        worker.SetApartmentState(ApartmentState.STA)
        worker.Start()
        worker.Join()
    End Sub
End Module
