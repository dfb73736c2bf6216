' Runs AutoHotkey v2 scripts against a desktop window. Each shared property returns the full
' source text of one script, and ExecuteScriptAsync writes that text to a uniquely named file in a
' temp folder and starts the AutoHotkey executable on it under a timeout. Before every run,
' Initialize checks that the resources folder holds the executable and the Acc and UIA libraries,
' then copies the two libraries into the temp folder, where the scripts' #include lines find them.
' Reading scripts fetch a value through fixed accessibility paths, put it on the clipboard and
' append to a status file. Writing scripts push the clipboard or a literal into controls.
Imports System.IO
Imports System.Threading

''' <summary>
''' All members are shared, so every caller uses the same folders, executable and error log.
''' </summary>
Public Class AhkScripts
    ''' <summary>
    ''' Resolves to an OJTools\DrataRel\DrataRel\Resources folder inside the user's Documents
    ''' folder. Initialize can create the folder but not the three files it must contain.
    ''' </summary>
    Private Shared ReadOnly ResourcesPath As String = Path.Combine(
        Environment.GetFolderPath(Environment.SpecialFolder.Personal),
        "OJTools", "DrataRel", "DrataRel", "Resources")

    Private Shared ReadOnly AhkExeName As String = "AutoHotkey64.exe"
    ''' <summary>
    ''' Built from the two fields above, so the executable is always launched from the resources
    ''' folder and is never copied to the temp folder.
    ''' </summary>
    Private Shared ReadOnly AhkExePath As String = Path.Combine(ResourcesPath, AhkExeName)

    ''' <summary>
    ''' Scratch folder under the system temp path. It receives the library copies and each generated
    ''' script, and Cleanup deletes it as a whole.
    ''' </summary>
    Private Shared ReadOnly TempPath As String = Path.Combine(
        Path.GetTempPath(),
        "OJTools_AHK_Scripts")

    ''' <summary>
    ''' These names are spliced into the scripts' #include lines and also name the files Initialize
    ''' checks and copies, so one rename affects both.
    ''' </summary>
    Private Shared ReadOnly AccLibName As String = "Acc.ahk"
    Private Shared ReadOnly UiaLibName As String = "UIA.ahk"

    ''' <summary>
    ''' Builds a new string on every Get. Doubled quotes in the VB literal become single quotes in
    ''' the AutoHotkey source.
    ''' </summary>
    Public Shared ReadOnly Property ScNuipc As String
        Get
            ' GetTextFromControl returns nothing when the window or the element reached by the
            ' hard-coded index chain is not an object. The clipboard then gets an empty value, and
            ' the status file is appended to either way.
            Return "#Requires AutoHotkey v2.0
#SingleInstance Force
#include " & AccLibName & "

GetTextFromControl(winTitle, accPath) {
    oWin := Acc.ElementFromHandle(winTitle)
    if (!IsObject(oWin)) {
        return
    }
    oControl := oWin[4][1][4][11][2]
    if (!IsObject(oControl)) {
        return
    }
    return oControl.Value
}

controlText := GetTextFromControl(""Secção Central"", ""4,1,4,11,2"")
A_Clipboard := controlText
FileAppend(""Completed"", A_MyDocuments . ""\OJTools\ExportarEmails\temp\status_nuipc.txt"")"
        End Get
    End Property

    Public Shared ReadOnly Property ScReferencia As String
        Get
            ' Same flow as ScNuipc with a different index chain and status file name.
            Return "#Requires AutoHotkey v2.0
#SingleInstance Force
#include " & AccLibName & "

GetTextFromControl(winTitle, accPath) {
    oWin := Acc.ElementFromHandle(winTitle)
    if (!IsObject(oWin)) {
        return
    }
    oControl := oWin[4][3][4][9][2]
    if (!IsObject(oControl)) {
        return
    }
    return oControl.Value
}

controlText := GetTextFromControl(""Secção Central"", ""4,3,4,9,2"")
A_Clipboard := controlText
FileAppend(""Completed"", A_MyDocuments . ""\OJTools\ExportarEmails\temp\status_referencia.txt"")"
        End Get
    End Property

    Public Shared ReadOnly Property ScTipoPapel As String
        Get
            ' Each early check shows a message and exits with code 1, and the try block turns any
            ' UIA library exception into the same outcome. The combo box's UIA Value is set to the
            ' clipboard text, then Enter is sent to commit it.
            Return "#Requires AutoHotkey v2.0
#SingleInstance Force
#include " & UiaLibName & "

try {
    windowID := WinExist(""Secção Central"")
    if !windowID {
        MsgBox(""Por favor abra o Modulo da Secção Central."")
        ExitApp(1)
    }
    WinActivate(windowID)
    Sleep(200)

    if (!WinActive(""Secção Central"")) {
        MsgBox(""Não foi possível ativar a janela Secção Central."")
        ExitApp(1)
    }

    comboHwnd := ControlGetHwnd(""ThunderRT6ComboBox10"", ""ahk_exe SecCentral.exe"")
    if (!comboHwnd) {
        MsgBox(""Não foi possível encontrar o controle Tipo Papel."")
        ExitApp(1)
    }

    SecCentralEl := UIA.ElementFromHandle(comboHwnd)
    SecCentralEl.Value := A_Clipboard
    Sleep(250)
    Send(""{Enter}"")
} catch as err {
    MsgBox(""Erro ao definir Tipo Papel: "" . err.Message)
    ExitApp(1)
}"
        End Get
    End Property


    Public Shared ReadOnly Property ScMagistrado As String
        Get
            ' The clipboard is cleared first, so a failed read leaves it empty rather than stale.
            ' On a non-empty first read, the value itself goes to the status file. Otherwise a
            ' second chain, differing in one index, is read and "Completed" is written instead.
            Return "#Requires AutoHotkey v2.0
#SingleInstance Force
#include " & AccLibName & "

A_Clipboard := """"

GetTextFromControl(winTitle, accPath) {
    oWin := Acc.ElementFromHandle(winTitle)
    if (!IsObject(oWin)) {
        return
    }
    oControl := oWin[4][1][4][4][4][1]
    if (!IsObject(oControl)) {
        return
    }
    return oControl.Value
}

controlText := GetTextFromControl(""Secção Central"", ""4,1,4,4,4,1"")
if (controlText != """") {
    A_Clipboard := controlText
    FileAppend(controlText, A_MyDocuments . ""\OJTools\ExportarEmails\temp\status_SCMagistrado.txt"")
} else {
    GetTextFromControl1(winTitle, accPath) {
        oWin := Acc.ElementFromHandle(winTitle)
        if (!IsObject(oWin)) {
            return
        }
        oControl := oWin[4][1][4][5][4][1]
        if (!IsObject(oControl)) {
            return
        }
        return oControl.Value
    }

    controlText := GetTextFromControl1(""Secção Central"", ""4,1,4,5,4,1"")
    A_Clipboard := controlText
    FileAppend(""Completed"", A_MyDocuments . ""\OJTools\ExportarEmails\temp\status_SCMagistrado.txt"")
}"
        End Get
    End Property

    Public Shared ReadOnly Property ScUnidadeOrganica As String
        Get
            ' Example: control text "X - Yyy - Zzz" splits into X, Yyy and Zzz, and the clipboard
            ' becomes "Yyy Z" (second piece, a space, then the first character of the third). With
            ' empty text or fewer than three pieces, the clipboard is left untouched, but
            ' "Completed" is still appended.
            Return "#Requires AutoHotkey v2.0
#SingleInstance Force
#include " & AccLibName & "

GetTextFromControl(winTitle, accPath) {
    oWin := Acc.ElementFromHandle(winTitle)
    if (!IsObject(oWin)) {
        return
    }
    oControl := oWin[4][1][4][12][4][1]
    if (!IsObject(oControl)) {
        return
    }
    return oControl.Value
}

controlText := GetTextFromControl(""Secção Central"", ""4,1,4,12,4,1"")
if (controlText != """") {
    parts := StrSplit(controlText, "" - "")
    if (parts.Length >= 3) {
        extractedText := parts[2] . "" "" . SubStr(parts[3], 1, 1)
        A_Clipboard := extractedText
    }
}
FileAppend(""Completed"", A_MyDocuments . ""\OJTools\ExportarEmails\temp\status_SCUnidadeOrganicaV1.txt"")"
        End Get
    End Property

    Public Shared ReadOnly Property ScAreaProcessual As String
        Get
            ' Clears the clipboard, then copies the value found at its index chain. The status
            ' marker is appended whether or not a value was found.
            Return "#Requires AutoHotkey v2.0
#SingleInstance Force
#include " & AccLibName & "

A_Clipboard := """"

GetTextFromControl(winTitle, accPath) {
    oWin := Acc.ElementFromHandle(winTitle)
    if (!IsObject(oWin)) {
        return
    }
    oControl := oWin[4][3][4][6][4][1]
    if (!IsObject(oControl)) {
        return
    }
    return oControl.Value
}

controlText := GetTextFromControl(""Secção Central"", ""4,3,4,6,4,1"")
A_Clipboard := controlText
FileAppend(""Completed"", A_MyDocuments . ""\OJTools\ExportarEmails\temp\status_SCAreaProcessual.txt"")"
        End Get
    End Property

    Public Shared ReadOnly Property ScApresentante As String
        Get
            ' Same shape with the longest index chain here. A missing element anywhere along it
            ' leaves the clipboard empty.
            Return "#Requires AutoHotkey v2.0
#SingleInstance Force
#include " & AccLibName & "

A_Clipboard := """"

GetTextFromControl(winTitle, accPath) {
    oWin := Acc.ElementFromHandle(winTitle)
    if (!IsObject(oWin)) {
        return
    }
    oControl := oWin[4][3][4][2][4][1][4][1][4][1][4]
    if (!IsObject(oControl)) {
        return
    }
    return oControl.Value
}

controlText := GetTextFromControl(""Secção Central"", ""4,3,4,2,4,1,4,1,4,1,4"")
A_Clipboard := controlText
FileAppend(""Completed"", A_MyDocuments . ""\OJTools\ExportarEmails\temp\status_SCApresentante.txt"")"
        End Get
    End Property

    Public Shared ReadOnly Property ScObservacoes As String
        Get
            ' Same pattern with a seven-step index chain and its own status file.
            Return "#Requires AutoHotkey v2.0
#SingleInstance Force
#include " & AccLibName & "

A_Clipboard := """"

GetTextFromControl(winTitle, accPath) {
    oWin := Acc.ElementFromHandle(winTitle)
    if (!IsObject(oWin)) {
        return
    }
    oControl := oWin[4][3][4][4][4][1][4]
    if (!IsObject(oControl)) {
        return
    }
    return oControl.Value
}

controlText := GetTextFromControl(""Secção Central"", ""4,3,4,4,4,1,4"")
A_Clipboard := controlText
FileAppend(""Completed"", A_MyDocuments . ""\OJTools\ExportarEmails\temp\status_SCObservacoes.txt"")"
        End Get
    End Property

    Public Shared ReadOnly Property ScF7 As String
        Get
            ' Same pattern with a five-step index chain, writing to the SCf7 status file.
            Return "#Requires AutoHotkey v2.0
#SingleInstance Force
#include " & AccLibName & "

A_Clipboard := """"

GetTextFromControl(winTitle, accPath) {
    oWin := Acc.ElementFromHandle(winTitle)
    if (!IsObject(oWin)) {
        return
    }
    oControl := oWin[4][1][4][3][4]
    if (!IsObject(oControl)) {
        return
    }
    return oControl.Value
}

controlText := GetTextFromControl(""Secção Central"", ""4,1,4,3,4"")
A_Clipboard := controlText
FileAppend(""Completed"", A_MyDocuments . ""\OJTools\ExportarEmails\temp\status_SCf7.txt"")"
        End Get
    End Property

    Public Shared ReadOnly Property UploadPdf As String
        Get
            ' WinWait has no timeout, so only ExecuteScriptAsync's kill ends a wait for the Upload
            ' window. FindAndClickValue searches descendants of the matched child window whose
            ' Value equals the clipboard text. It acts on the first with Role 29 and returns true
            ' even when no location is available. The click goes to the element's centre: x 100
            ' and w 51 give 100 + 51 // 2 = 125. The final four clicks follow fixed UIA element
            ' paths in order.
            Return "#Requires AutoHotkey v2.0
#SingleInstance Force
#include " & AccLibName & "
#include " & UiaLibName & "

windowID := WinExist(""ahk_exe SecCentral.exe"")
WinActivate(windowID)

Send(""^g"")
Sleep(1000)
ControlFocus(""ThunderRT6TextBox9"")
Sleep(500)
Send(""{Enter}"")
Sleep(500)
Send(""^m"")
Sleep(500)
WinWait(""Upload"")

FindAndClickValue(targetValue) {
    WinTitle := ""ahk_exe SecCentral.exe""
    Control := ""ahk_child WindowsForms10.Window.8.app.0.3553390_*_ad127""
    WinActivate(WinTitle)
    rootElement := Acc.ElementFromHandle(WinTitle . "" "" . Control)
    foundElements := rootElement.FindElements({Value: targetValue}, ""Descendants"")

    for each, element in foundElements {
        if (element.Role == 29) {
            try {
                element.DoDefaultAction()
                Sleep(200)
                location := element.GetLocation()
                if (location) {
                    x := location.x + (location.w // 2)
                    y := location.y + (location.h // 2)
                    Click(x, y, 1)
                }
                return true
            } catch as err {
                return false
            }
        }
    }
    return false
}

FindAndClickValue(A_Clipboard)
Sleep(1000)

SecCentralEl := UIA.ElementFromHandle(""ahk_exe SecCentral.exe"")
SecCentralEl.ElementFromPath(""Y/Y387v/"").Click()
Sleep(500)
SecCentralEl.ElementFromPath(""Y/Y4q0"").Click(""left"")
Sleep(500)
SecCentralEl.ElementFromPath(""Y/YbbIJ/"").Click(""left"")
Sleep(3000)
SecCentralEl.ElementFromPath(""c0/"").Click(""left"")"
        End Get
    End Property

    Public Shared ReadOnly Property CustasCheck As String
        Get
            ' Message 0x00F1 with wParam 1 is sent only when ControlGetChecked reports the box
            ' unchecked, so an already-ticked box is left alone. F12, the paste and Enter follow
            ' only if the window actually becomes active.
            Return "#Requires AutoHotkey v2.0

; Activate SecCentral window
if WinExist(""ahk_exe SecCentral.exe"")
    WinActivate()

; Wait a brief moment for the window to activate
Sleep(200)

; Check the checkbox state and ensure it's checked
if not ControlGetChecked(""ThunderRT6CheckBox2"", ""ahk_exe SecCentral.exe"")
{
    SendMessage(0x00F1, 1, 0, ""ThunderRT6CheckBox2"", ""ahk_exe SecCentral.exe"")
}

; Store window ID and perform actions if window exists
windowID := WinExist(""ahk_exe SecCentral.exe"")
if (windowID) 
{
    WinActivate(""ahk_id "" windowID)
    if (WinActive(""ahk_id "" windowID)) 
    {
        Sleep(300)
        Send(""{F12}"")
        Sleep(300)
        
        ; Focus textbox and paste clipboard content
        ControlFocus(""ThunderRT6TextBox4"", ""ahk_id "" windowID)
        Sleep(200)
        Send(""+{Insert}"")
        Sleep(200)
        Send(""{Enter}"")
    }
}

ExitApp"
        End Get
    End Property

    Public Shared ReadOnly Property CustasApresentante As String
        Get
            ' Same activation steps as CustasCheck, but it pastes with Ctrl+V into a different
            ' text box and skips the checkbox and F12.
            Return "#Requires AutoHotkey v2.0

; Activate SecCentral window 
if WinExist(""ahk_exe SecCentral.exe"")
   WinActivate()

; Wait a brief moment for the window to activate
Sleep(250)

windowID := WinExist(""ahk_exe SecCentral.exe"")
if (windowID) 
{
   WinActivate(""ahk_id "" windowID)
   if (WinActive(""ahk_id "" windowID)) 
   {
       Sleep(250)
       ; Focus textbox and paste clipboard content
       ControlFocus(""ThunderRT6TextBox6"", ""ahk_id "" windowID)
       Send(""^v"")
       Sleep(250)
       Send(""{Enter}"")
   }
}

ExitApp"
        End Get
    End Property

    Public Shared ReadOnly Property CustasUploadPdf As String
        Get
            ' Text identical to UploadPdf. Editing one does not change the other.
            Return "#Requires AutoHotkey v2.0
#SingleInstance Force
#include " & AccLibName & "
#include " & UiaLibName & "

windowID := WinExist(""ahk_exe SecCentral.exe"")
WinActivate(windowID)

Send(""^g"")
Sleep(1000)
ControlFocus(""ThunderRT6TextBox9"")
Sleep(500)
Send(""{Enter}"")
Sleep(500)
Send(""^m"")
Sleep(500)
WinWait(""Upload"")

FindAndClickValue(targetValue) {
    WinTitle := ""ahk_exe SecCentral.exe""
    Control := ""ahk_child WindowsForms10.Window.8.app.0.3553390_*_ad127""
    WinActivate(WinTitle)
    rootElement := Acc.ElementFromHandle(WinTitle . "" "" . Control)
    foundElements := rootElement.FindElements({Value: targetValue}, ""Descendants"")

    for each, element in foundElements {
        if (element.Role == 29) {
            try {
                element.DoDefaultAction()
                Sleep(200)
                location := element.GetLocation()
                if (location) {
                    x := location.x + (location.w // 2)
                    y := location.y + (location.h // 2)
                    Click(x, y, 1)
                }
                return true
            } catch as err {
                return false
            }
        }
    }
    return false
}

FindAndClickValue(A_Clipboard)
Sleep(1000)

SecCentralEl := UIA.ElementFromHandle(""ahk_exe SecCentral.exe"")
SecCentralEl.ElementFromPath(""Y/Y387v/"").Click()
Sleep(500)
SecCentralEl.ElementFromPath(""Y/Y4q0"").Click(""left"")
Sleep(500)
SecCentralEl.ElementFromPath(""Y/YbbIJ/"").Click(""left"")
Sleep(3000)
SecCentralEl.ElementFromPath(""c0/"").Click(""left"")"
        End Get
    End Property

    Public Shared ReadOnly Property CustasScTipoPapel As String
        Get
            ' Same steps as ScTipoPapel, except the combo box gets the fixed text "Outros", so the
            ' clipboard is never read.
            Return "#Requires AutoHotkey v2.0
#SingleInstance Force
#include " & UiaLibName & "

try {
    windowID := WinExist(""Secção Central"")
    if !windowID {
        MsgBox(""Por favor abra o Modulo da Secção Central."")
        ExitApp(1)
    }
    WinActivate(windowID)
    Sleep(200)

    if (!WinActive(""Secção Central"")) {
        MsgBox(""Não foi possível ativar a janela Secção Central."")
        ExitApp(1)
    }

    comboHwnd := ControlGetHwnd(""ThunderRT6ComboBox10"", ""ahk_exe SecCentral.exe"")
    if (!comboHwnd) {
        MsgBox(""Não foi possível encontrar o controle Tipo Papel."")
        ExitApp(1)
    }

    SecCentralEl := UIA.ElementFromHandle(comboHwnd)
    SecCentralEl.Value := ""Outros""
    Sleep(250)
    Send(""{Enter}"")
} catch as err {
    MsgBox(""Erro ao definir Tipo Papel: "" . err.Message)
    ExitApp(1)
}"
        End Get
    End Property


    ''' <summary>
    ''' Runs at the start of every ExecuteScriptAsync call, so a Cleanup between runs is harmless.
    ''' It returns False instead of throwing, and the reason goes only to the error log.
    ''' </summary>
    Public Shared Function Initialize() As Boolean
        Try

            ' CreateDirectory also creates missing parent folders. A freshly created resources
            ' folder is empty, though, so the file check below then fails.
            If Not Directory.Exists(ResourcesPath) Then
                Directory.CreateDirectory(ResourcesPath)
            End If

            If Not Directory.Exists(TempPath) Then
                Directory.CreateDirectory(TempPath)
            End If

            Dim requiredFiles = {
            Path.Combine(ResourcesPath, AhkExeName),
            Path.Combine(ResourcesPath, AccLibName),
            Path.Combine(ResourcesPath, UiaLibName)
        }

            ' Stops at the first missing file. The thrown message is caught below, logged, and
            ' turned into False.
            For Each requiredFile In requiredFiles
                If Not File.Exists(requiredFile) Then
                    Throw New FileNotFoundException($"Required file not found: {requiredFile}")
                End If
            Next


            ' Overwrite True replaces copies left by earlier runs, so edits to the libraries in
            ' the resources folder reach the next script.
            File.Copy(Path.Combine(ResourcesPath, AccLibName),
                      Path.Combine(TempPath, AccLibName),
                      True)
            File.Copy(Path.Combine(ResourcesPath, UiaLibName),
                      Path.Combine(TempPath, UiaLibName),
                      True)

            Return True

        Catch ex As Exception
            LogError($"Initialization failed: {ex.Message}")
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Returns String.Empty when the folder and all three files exist, otherwise a readable
    ''' message. Unlike Initialize, it never throws, creates nothing and lists every missing file,
    ''' not just the first.
    ''' </summary>
    Public Shared Function VerifyRequiredFiles() As String
        Try
            If Not Directory.Exists(ResourcesPath) Then
                Return $"Resources directory not found at: {ResourcesPath}"
            End If

            Dim missingFiles As New List(Of String)
            Dim requiredFiles = {
            AhkExeName,
            AccLibName,
            UiaLibName
        }

            For Each fileName In requiredFiles
                Dim filePath = Path.Combine(ResourcesPath, fileName)
                If Not File.Exists(filePath) Then
                    missingFiles.Add(fileName)
                End If
            Next

            If missingFiles.Count > 0 Then
                ' Example: with only UIA.ahk missing, the result is the header line with the
                ' resources path followed by one line reading UIA.ahk.
                Return $"Missing required files in {ResourcesPath}:{Environment.NewLine}" & String.Join(Environment.NewLine, missingFiles)
            End If

            Return String.Empty
        Catch ex As Exception
            Return $"Error verifying files: {ex.Message}"
        End Try
    End Function

    ''' <summary>
    ''' Blocks the caller until the async run finishes, using the default 5000 ms timeout. Task.Wait
    ''' surfaces failures as an AggregateException, which is what gets logged and rethrown here.
    ''' </summary>
    Public Shared Sub ExecuteScript(scriptContent As String)
        Try
            Dim task = ExecuteScriptAsync(scriptContent)
            task.Wait()
        Catch ex As Exception
            LogError($"Failed to execute script synchronously: {ex.Message}")
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Removes the library copies along with any script files left by runs that threw. Failures are
    ''' only logged.
    ''' </summary>
    Public Shared Sub Cleanup()
        Try
            If Directory.Exists(TempPath) Then
                Directory.Delete(TempPath, True)
            End If
        Catch ex As Exception
            LogError($"Failed to cleanup: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Appends one line prefixed with local time in yyyy-MM-dd HH:mm:ss format. Errors while
    ''' logging are swallowed, so they never replace the exception being reported.
    ''' </summary>
    Private Shared Sub LogError(message As String)
        Try
            ' Create a log file in the resources directory
            Dim logPath = Path.Combine(ResourcesPath, "error.log")
            Dim logMessage = $"{DateTime.Now:yyyy-MM-dd HH:mm:ss} - {message}{Environment.NewLine}"
            File.AppendAllText(logPath, logMessage)
        Catch
            ' If we can't log the error, there's not much we can do
        End Try
    End Sub


    ''' <summary>
    ''' timeoutMs is in milliseconds. The task completes when the process exits, and the exit code
    ''' is not examined, so a script ending with ExitApp(1) still counts as success.
    ''' </summary>
    Public Shared Async Function ExecuteScriptAsync(scriptContent As String, Optional timeoutMs As Integer = 5000) As Task
        Try

            ' The detailed cause is only in the error log; this exception carries a generic
            ' message.
            If Not Initialize() Then
                Throw New Exception("Failed to initialize AHK environment")
            End If

            ' Save script with unique name
            Dim scriptFile = Path.Combine(TempPath, $"{Guid.NewGuid()}.ahk")
            ' The GUID name keeps concurrent runs from overwriting each other's scripts. UTF-8
            ' preserves the accented characters in the script text.
            File.WriteAllText(scriptFile, scriptContent, System.Text.Encoding.UTF8)

            ' Quoting the path keeps a temp folder with spaces as a single argument.
            ' CreateNoWindow takes effect only because UseShellExecute is False.
            Dim startInfo As New ProcessStartInfo With {
              .FileName = AhkExePath,
              .Arguments = $"""{scriptFile}""",
              .UseShellExecute = False,
              .CreateNoWindow = True,
              .WorkingDirectory = TempPath
          }

            Using scriptProcess = Process.Start(startInfo)
                ' The token also fires after timeoutMs. If it fires before Task.Run starts the
                ' delegate, the run is cancelled with an OperationCanceledException-derived
                ' exception and handled the same way.
                Using cts = New CancellationTokenSource(timeoutMs)
                    Try
                        ' The wait ends at the timeout too; the OperationCanceledException then
                        ' lands in the handler below, and the process is killed only if it is
                        ' still running.
                        Await Task.Run(Function()
                                           ' Blocks a thread-pool thread for up to timeoutMs. With
                                           ' the default, a script still running at 5000 ms makes
                                           ' WaitForExit return False and raises the cancellation.
                                           If Not scriptProcess.WaitForExit(timeoutMs) Then Throw New OperationCanceledException(cts.Token)
                                           Return True
                                       End Function, cts.Token)
                    Catch ex As OperationCanceledException
                        ' If the process exited just between the timeout and this check, the
                        ' exception is swallowed and execution carries on to delete the file as if
                        ' the run succeeded.
                        If Not scriptProcess.HasExited Then
                            scriptProcess.Kill()
                            ' Thrown inside the inner Try, so it passes to the outer handler,
                            ' which logs it and rethrows to the caller.
                            Throw New TimeoutException($"Script execution timed out after {timeoutMs}ms")
                        End If
                    End Try
                End Using
            End Using

            ' Reached only when nothing above threw. Otherwise the script file stays in the temp
            ' folder until Cleanup.
            If File.Exists(scriptFile) Then
                File.Delete(scriptFile)
            End If

        Catch ex As Exception
            ' Logs and rethrows, so a call through ExecuteScript records the same failure in the
            ' log twice.
            LogError($"Failed to execute script: {ex.Message}")
            Throw
        End Try
    End Function


End Class
