' Stand-in for the Windows programs DrataRel starts: AutoHotkey64.exe driving the court application
' ("Secção Central", SecCentral.exe), qpdf.exe and the compiled sync programs. Copied under each of
' those names, it acts by its own name. The court application's state is
' Documents/OJTools/SecCentral/fields.txt (key=value); without that folder its window is absent.
' The clipboard is Debian's xsel; qpdf is handed on to Debian's qpdf.
Imports System.Text.RegularExpressions

Module Hosts
    ReadOnly Documents As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
    ReadOnly SecCentral As String = Path.Combine(Documents, "OJTools", "SecCentral")
    ReadOnly FieldsPath As String = Path.Combine(SecCentral, "fields.txt")

    Function Main(args As String()) As Integer
        Dim name = Path.GetFileNameWithoutExtension(Reflection.Assembly.GetEntryAssembly().Location)
        Select Case name.ToLowerInvariant()
            Case "autohotkey64" : Return RunScript(File.ReadAllText(args(0)))
            Case "qpdf" : Return RunQpdf(args)
            Case Else
                ' syncSCnuipc, syncSCnuipcF4, syncSCreferencia: the clipboard into their field.
                If Not WindowExists() Then Return 1
                SetField(name, GetClipboard())
                Return 0
        End Select
    End Function

    Function WindowExists() As Boolean
        Return Directory.Exists(SecCentral)
    End Function

    Function ReadFields() As Dictionary(Of String, String)
        Dim fields As New Dictionary(Of String, String)
        If File.Exists(FieldsPath) Then
            For Each line In File.ReadAllLines(FieldsPath).Where(Function(l) l.Contains("="))
                fields(line.Substring(0, line.IndexOf("="c))) = line.Substring(line.IndexOf("="c) + 1)
            Next
        End If
        Return fields
    End Function

    Function GetField(key As String) As String
        Dim value As String = Nothing
        Return If(ReadFields().TryGetValue(key, value), value, "")
    End Function

    Sub SetField(key As String, value As String)
        Dim fields = ReadFields()
        fields(key) = value.Replace(vbCr, "").Replace(vbLf, " ")
        File.WriteAllLines(FieldsPath, fields.Select(Function(kv) $"{kv.Key}={kv.Value}"))
    End Sub

    Function Xsel(arguments As String, Optional input As String = Nothing) As String
        Dim info As New ProcessStartInfo("xsel", arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardInput = input IsNot Nothing}
        Using p = Process.Start(info)
            If input IsNot Nothing Then
                p.StandardInput.Write(input)
                p.StandardInput.Close()
            End If
            Dim output = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return output
        End Using
    End Function

    Function GetClipboard() As String
        Return Xsel("--clipboard --output")
    End Function

    Sub SetClipboard(text As String)
        If text = "" Then Xsel("--clipboard --clear") Else Xsel("--clipboard --input", text)
    End Sub

    ''' <summary>
    ''' Carries out what a DrataRel AutoHotkey script does to the court application, read from the
    ''' script itself: the fields it reads (accessibility paths), the control it sets, the status
    ''' file it appends to, or the upload.
    ''' </summary>
    Function RunScript(script As String) As Integer
        ' The script's pauses come first, so a script stopped before its end has done nothing.
        Threading.Thread.Sleep(Regex.Matches(script, "Sleep\((\d+)\)").Cast(Of Match).Sum(Function(m) Integer.Parse(m.Groups(1).Value)))
        Dim statusFile = Regex.Match(script, "FileAppend\([^,]+, A_MyDocuments \. ""([^""]+)""\)")
        Dim paths = Regex.Matches(script, "GetTextFromControl1?\(""Secção Central"", ""([\d,]+)""\)").Cast(Of Match).Select(Function(m) m.Groups(1).Value).ToList()
        Dim setControl = Regex.Match(script, "ControlGetHwnd\(""(\w+)""")
        Dim pasteControl = Regex.Match(script, "ControlFocus\(""(ThunderRT6TextBox\d+)"", ""ahk_id")

        If setControl.Success Then
            ' Tipo Papel: the script's window checks end it with exit code 1.
            If Not WindowExists() Then
                Console.Error.WriteLine("Por favor abra o Modulo da Secção Central.")
                Return 1
            End If
            Dim literal = Regex.Match(script, "SecCentralEl\.Value := ""([^""]*)""")
            SetField(setControl.Groups(1).Value, If(literal.Success, literal.Groups(1).Value, GetClipboard()))
            Return 0
        End If

        If paths.Count > 0 Then
            ' A missing window reads as an empty field.
            Dim value = If(WindowExists(), GetField(paths(0)), "")
            Dim status = "Completed"
            If script.Contains("StrSplit(controlText, "" - "")") Then
                Dim parts = value.Split({" - "}, StringSplitOptions.None)
                If value <> "" AndAlso parts.Length >= 3 Then SetClipboard(parts(1) & " " & parts(2).Substring(0, Math.Min(1, parts(2).Length)))
            ElseIf paths.Count > 1 AndAlso value <> "" Then
                SetClipboard(value)
                status = value
            Else
                If paths.Count > 1 Then value = If(WindowExists(), GetField(paths(1)), "")
                SetClipboard(value)
            End If
            Dim statusPath = Path.Combine(Documents, statusFile.Groups(1).Value.Replace("\", "/").TrimStart("/"c))
            File.AppendAllText(statusPath, status)
            Return 0
        End If

        If script.Contains("FindAndClickValue(A_Clipboard)") Then
            ' UploadPdf: WinActivate of an absent window is an error in AutoHotkey.
            If Not WindowExists() Then Return 2
            File.AppendAllText(Path.Combine(SecCentral, "uploads.txt"), GetClipboard().Trim() & Environment.NewLine)
            Return 0
        End If

        If pasteControl.Success Then
            ' Custas scripts act only when the window exists.
            If Not WindowExists() Then Return 0
            If script.Contains("ThunderRT6CheckBox2") Then SetField("ThunderRT6CheckBox2", "1")
            SetField(pasteControl.Groups(1).Value, GetClipboard())
            Return 0
        End If

        Console.Error.WriteLine("Script not understood by the AutoHotkey stand-in")
        Return 2
    End Function

    ''' <summary>Turns the Windows-style arguments into paths, expands *.pdf and runs Debian's qpdf.</summary>
    Function RunQpdf(args As String()) As Integer
        Dim arguments As New List(Of String)
        For Each arg In args
            Dim unixPath = arg.Replace("\", "/")
            If unixPath.Contains("*") Then
                arguments.AddRange(Directory.GetFiles(Path.GetDirectoryName(unixPath), Path.GetFileName(unixPath)).OrderBy(Function(f) f, StringComparer.Ordinal))
            Else
                arguments.Add(unixPath)
            End If
        Next
        Dim info As New ProcessStartInfo("qpdf", String.Join(" ", arguments.Select(Function(a) """" & a.Replace("""", "\""") & """"))) With {.UseShellExecute = False}
        Using p = Process.Start(info)
            p.WaitForExit()
            Return p.ExitCode
        End Using
    End Function
End Module
