Imports DrataRel

''' <summary>The court-application side: AutoHotkey scripts, sync programs and qpdf, through their stand-ins.</summary>
<Collection("ui")>
Public Class CourtTests
    ''' <summary>
    ''' The court window's fields, one key=value line each. Tests write this file before they run
    ''' and read it back afterwards to see what the scripts set.
    ''' </summary>
    Private ReadOnly fieldsPath As String = OJPath("SecCentral", "fields.txt")

    ''' <summary>
    ''' xUnit builds a new instance for every test, so each test starts from FreshInstall.
    ''' </summary>
    Public Sub New()
        FreshInstall()
    End Sub

    ''' <summary>
    ''' The folder is created first, because WriteAllLines does not create missing folders. A test
    ''' that never calls this leaves no fields file, which is how a missing court window is shown.
    ''' </summary>
    Private Sub CourtApplicationWith(ParamArray fields As String())
        Directory.CreateDirectory(Path.GetDirectoryName(fieldsPath))
        File.WriteAllLines(fieldsPath, fields)
    End Sub

    ''' <summary>
    ''' Matching on key &amp; "=" keeps similar keys apart. For example, with the line
    ''' "4,1,4,3,4=Alerta F7", Field("4,1,4,3,4") gives "Alerta F7", while a line "4,1,4,3,4,1=..."
    ''' is not matched. A key with no line gives Nothing.
    ''' </summary>
    Private Function Field(key As String) As String
        Return File.ReadAllLines(fieldsPath).FirstOrDefault(Function(l) l.StartsWith(key & "="))?.Substring(key.Length + 1)
    End Function

    ''' <summary>
    ''' The click must disable btnExecute at once. The sync is over when the button is enabled
    ''' again, and WaitFor polls for that with a limit of 90.
    ''' </summary>
    Private Shared Sub SyncAndWait(form As frmPesquisaN)
        form.btnsync.PerformClick()
        Assert.False(form.btnExecute.Enabled)
        WaitFor(Function() form.btnExecute.Enabled, 90)
    End Sub

    <Fact>
    Public Sub Sincronizar_sets_the_paper_type_and_reads_every_field_into_its_box()
        ' The empty "4,1,4,4,4,1=" field is what leaves txtObservacoes empty. The other values are
        ' chosen so that each one can be told apart in its box.
        CourtApplicationWith("4,3,4,9,2=123456789", "4,1,4,11,2=1234/24.5PBLSB", "4,1,4,4,4,1=",
                             "4,1,4,5,4,1=Dra. Ana Lopes", "4,1,4,12,4,1=DIAP - Loures - Secção Central",
                             "4,3,4,6,4,1=Crime", "4,3,4,2,4,1,4,1,4,1,4=PSP Loures", "4,1,4,3,4=Alerta F7")
        RunUi(Sub()
                  Dim form = OpenForm()
                  form.cboTipoPapel.SelectedItem = "E-Mail - Recibos"
                  SyncAndWait(form)
                  ' The paper type chosen in the form comes back as the ThunderRT6ComboBox10
                  ' field, so the sync first wrote it into the court window.
                  Assert.Equal("E-Mail - Recibos", Field("ThunderRT6ComboBox10"))
                  Assert.Equal("123456789", form.txtnstrHeaderText.Text)
                  Assert.Equal("1234/24.5PBLSB", form.txtResultDetails.Text)
                  Assert.Equal("1234/24.5PBLSB", form.txtResultDetails1.Text)
                  Assert.Equal("Dra. Ana Lopes", form.txtMagistrado.Text)
                  ' The box does not hold the raw field "DIAP - Loures - Secção Central" but the
                  ' shortened "Loures S".
                  Assert.Equal("Loures S", form.txtUnidadeOrganica.Text)
                  Assert.Equal("Crime", form.txtAreaProcessual.Text)
                  Assert.Equal("PSP Loures", form.txtApresentante.Text)
                  Assert.Equal("", form.txtObservacoes.Text)
                  Assert.Equal("Alerta F7", form.txtF7.Text)
                  ' No status_ file may be left in the temp folder once the sync is over.
                  Assert.Empty(Directory.GetFiles(OJPath("ExportarEmails", "temp"), "status_*"))
              End Sub)
    End Sub

    <Fact>
    Public Sub Without_the_court_window_the_paper_type_script_fails_and_the_boxes_stay_empty()
        RunUi(Sub()
                  Dim form = OpenForm()
                  ' Old text is put in a box to check that a failed sync clears it rather than
                  ' leaving it.
                  form.txtMagistrado.Text = "antigo"
                  SyncAndWait(form)
                  ' No fields file was written for this test, so no court window exists to read
                  ' from.
                  Assert.False(File.Exists(fieldsPath))
                  Assert.Equal("", form.txtnstrHeaderText.Text)
                  Assert.Equal("", form.txtMagistrado.Text)
                  Assert.Equal("", form.txtF7.Text)
              End Sub)
    End Sub

    <Fact>
    Public Sub Exportar_e_Anexar_exports_then_uploads_the_merged_pdf()
        CourtApplicationWith("4,1,4,3,4=")
        RunUi(Sub()
                  Dim main As New MainForm()
                  main.Show()
                  Dim form = OpenForm()
                  form.txtStrHeaderOutput.Text = Path.Combine(Home, "HabilusMail")
                  ' The PDF is placed in the form's export folder. Exportar e Anexar must merge it
                  ' into a file named after the number in txtnstrHeaderText.
                  File.WriteAllBytes(Path.Combine(form.txtStrHeaderExport.Text, "auto.pdf"), MakePdf("Auto"))
                  form.txtnstrHeaderText.Text = "123456789"
                  form.btnExecutefull.PerformClick()
                  Assert.True(File.Exists(Path.Combine(Home, "HabilusMail", "123456789.pdf")))
                  ' The upload happens after the click returns, so the test waits for uploads.txt.
                  ' That file must list only the merged file's name.
                  WaitFor(Function() File.Exists(OJPath("SecCentral", "uploads.txt")), 60)
                  Assert.Equal({"123456789.pdf"}, File.ReadAllLines(OJPath("SecCentral", "uploads.txt")))
              End Sub)
    End Sub

    <Fact>
    Public Sub Sync_buttons_hand_the_text_to_their_sync_program()
        CourtApplicationWith("4,1,4,3,4=")
        RunUi(Sub()
                  Dim form = OpenForm()
                  form.txtResultDetails.Text = "1234/24.5PBLSB"
                  form.txtResultDetailsRef.Text = "123456789"
                  form.btnCopyResultDetails.PerformClick()
                  WaitFor(Function() Field("syncSCnuipc") IsNot Nothing)
                  form.btnCopyResultDetailsf4.PerformClick()
                  WaitFor(Function() Field("syncSCnuipcF4") IsNot Nothing)
                  form.Button2.PerformClick()
                  WaitFor(Function() Field("syncSCreferencia") IsNot Nothing)
                  Assert.Equal("1234/24.5PBLSB", Field("syncSCnuipc"))
                  Assert.Equal("1234/24.5PBLSB", Field("syncSCnuipcF4"))
                  Assert.Equal("123456789", Field("syncSCreferencia"))
              End Sub)
    End Sub

    <Fact>
    Public Sub A_script_that_overruns_its_timeout_is_killed()
        CourtApplicationWith("4,1,4,3,4=")
        ' Wait wraps a failure in an AggregateException. A limit of 1000 is too short for
        ' UploadPdf, so the inner exception must be the TimeoutException.
        Dim failure = Assert.Throws(Of AggregateException)(Sub() AhkScripts.ExecuteScriptAsync(AhkScripts.UploadPdf, 1000).Wait())
        Assert.IsType(Of TimeoutException)(failure.InnerException)
        ' After the wait, the upload must still be absent, which shows the script process was
        ' killed and not merely abandoned.
        Threading.Thread.Sleep(8000)
        Assert.False(File.Exists(OJPath("SecCentral", "uploads.txt")))
    End Sub

    <Fact>
    Public Sub A_script_that_ends_without_its_status_file_leaves_its_box_empty()
        ' The bundled AutoHotkey executable is replaced by a shell script that exits with code 2
        ' without writing any status file. chmod makes that script runnable.
        Dim failing = OJPath("DrataRel", "DrataRel", "Resources", "AutoHotkey64.exe")
        File.WriteAllText(failing, "#!/bin/sh" & vbLf & "exit 2" & vbLf)
        Process.Start("chmod", $"+x ""{failing}""").WaitForExit()
        RunUi(Sub()
                  Dim form = OpenForm()
                  form.txtF7.Text = "antigo"
                  ' AutoTask is private, so it is reached through reflection. Its arguments are
                  ' the script, the status file it expects, and the box to fill.
                  Dim autoTask = form.GetType().GetMethod("AutoTask", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                  Dim run = DirectCast(autoTask.Invoke(form, {AhkScripts.ScF7, "status_SCf7.txt", form.txtF7}), Task)
                  WaitFor(Function() run.IsCompleted, 20)
                  Assert.Equal("", form.txtF7.Text)
              End Sub)
    End Sub

    <Fact>
    Public Sub Required_files_are_checked_and_Cleanup_removes_the_script_folder()
        Dim resources = OJPath("DrataRel", "DrataRel", "Resources")
        ' An empty message means every required file is present.
        Assert.Equal("", AhkScripts.VerifyRequiredFiles())
        Assert.True(AhkScripts.Initialize())
        Dim scripts = Path.Combine(Path.GetTempPath(), "OJTools_AHK_Scripts")
        ' Initialize copies the scripts into the OJTools_AHK_Scripts folder under the temp path,
        ' and Cleanup must delete that whole folder.
        Assert.True(File.Exists(Path.Combine(scripts, "Acc.ahk")))
        AhkScripts.Cleanup()
        Assert.False(Directory.Exists(scripts))

        ' After two resources are deleted, the message must name both of them but not Acc.ahk,
        ' which is still there. Initialize must then fail.
        File.Delete(Path.Combine(resources, "UIA.ahk"))
        File.Delete(Path.Combine(resources, "AutoHotkey64.exe"))
        Dim message = AhkScripts.VerifyRequiredFiles()
        Assert.Contains("AutoHotkey64.exe", message)
        Assert.Contains("UIA.ahk", message)
        Assert.DoesNotContain("Acc.ahk", message)
        Assert.False(AhkScripts.Initialize())
    End Sub

    <Fact>
    Public Sub Custas_scripts_set_their_fields_through_the_clipboard()
        CourtApplicationWith("4,1,4,3,4=")
        RunUi(Sub()
                  ' Each Custas script takes its value from the clipboard, so the clipboard is set
                  ' before the script that reads it is run.
                  Clipboard.SetText("DUC 7021")
                  Dim run = AhkScripts.ExecuteScriptAsync(AhkScripts.CustasCheck)
                  WaitFor(Function() run.IsCompleted)
                  Clipboard.SetText("Banco X")
                  run = AhkScripts.ExecuteScriptAsync(AhkScripts.CustasApresentante)
                  WaitFor(Function() run.IsCompleted)
                  run = AhkScripts.ExecuteScriptAsync(AhkScripts.CustasScTipoPapel)
                  WaitFor(Function() run.IsCompleted)
              End Sub)
        Assert.Equal("DUC 7021", Field("ThunderRT6TextBox4"))
        Assert.Equal("1", Field("ThunderRT6CheckBox2"))
        Assert.Equal("Banco X", Field("ThunderRT6TextBox6"))
        Assert.Equal("Outros", Field("ThunderRT6ComboBox10"))
    End Sub

    <Fact>
    Public Sub Installation_copies_only_newer_bundled_files()
        Dim installed = OJPath("ExportarEmails", "config", "regex_nuipc.txt")
        ' The installed copy is made one hour newer than now, so CopyResourceFiles must keep it.
        ' Once its time is set far back, the bundled file must overwrite it.
        File.WriteAllText(installed, "padrão local")
        File.SetLastWriteTime(installed, DateTime.Now.AddHours(1))
        InstallationManager.CopyResourceFiles()
        Assert.Equal("padrão local", File.ReadAllText(installed))
        File.SetLastWriteTime(installed, New DateTime(2000, 1, 1))
        InstallationManager.CopyResourceFiles()
        Assert.Equal(File.ReadAllText(Path.Combine(AppDir, "Resources", "regex_nuipc.txt")), File.ReadAllText(installed))
    End Sub

    <Fact>
    Public Sub A_protected_pdf_sends_the_merge_through_qpdf()
        RunUi(Sub()
                  Dim form = OpenForm()
                  form.txtStrHeaderOutput.Text = Path.Combine(Home, "HabilusMail")
                  Dim export = form.txtStrHeaderExport.Text
                  File.WriteAllBytes(Path.Combine(export, "a.pdf"), MakePdf("Um", "Dois"))
                  File.WriteAllBytes(Path.Combine(export, "plain.pdf"), MakePdf("Confidencial"))
                  ' qpdf encrypts plain.pdf into b.pdf with an empty user password, an owner
                  ' password and a 256-bit key. The file opens without a password but is
                  ' protected.
                  Using qpdf = Process.Start(New ProcessStartInfo("qpdf", $"--encrypt """" dono 256 -- ""{OJPath("ExportarEmails", "temp", "plain.pdf")}"" ""{OJPath("ExportarEmails", "temp", "b.pdf")}""") With {.UseShellExecute = False})
                      qpdf.WaitForExit()
                  End Using
                  ' The unencrypted copy is removed, so only a.pdf and b.pdf are merged. The
                  ' expected page order puts a.pdf's pages before b.pdf's.
                  File.Delete(Path.Combine(export, "plain.pdf"))
                  form.txtnstrHeaderText.Text = "555"
                  Dim merged = form.GetType().GetMethod("SaveAndMergeEmails", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                  merged.Invoke(form, Nothing)
                  Assert.Equal({"Um", "Dois", "Confidencial"}, PageTexts(Path.Combine(Home, "HabilusMail", "555.pdf")))

                  ' Keeping only the first 200 bytes damages the file. The second merge must then
                  ' leave no 555.pdf, not even the one made by the first merge.
                  File.WriteAllBytes(Path.Combine(export, "c.pdf"), MakePdf("Danificado").Take(200).ToArray())
                  merged.Invoke(form, Nothing)
                  Assert.False(File.Exists(Path.Combine(Home, "HabilusMail", "555.pdf")))
              End Sub)
    End Sub
End Class
