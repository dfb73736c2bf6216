Imports System.IO
Imports System.Threading
Imports MimeKit

''' <summary>
''' The main window: a tab control whose tab holds the button that opens the export form with an
''' e-mail. It also keeps the settings that frmPesquisaN saves.
''' </summary>
Public Class MainForm
    Inherits Form

    ' Settings as last saved by frmPesquisaN, which reads and writes them unqualified.
    Public Shared configFilePath As String
    Public Shared strHeaderUnidadeComarca As String
    Public Shared strHeaderUnidadeNucleo As String
    Public Shared strHeaderUnidadeseccao As String
    Public Shared strHeaderExport As String
    Public Shared strHeaderLog As String
    Public Shared strHeaderQpdf As String
    Public Shared strHeaderAdmin As String
    Public Shared strHeaderErrorReport As String
    Public Shared strHeaderOutput As String
    Public Shared strGroupEmail As String

    Public Shared Property Instance As MainForm
    Public ReadOnly Property TabControl As New TabControl With {.Dock = DockStyle.Fill}
    Private WithEvents btnExportarEmail As New Button With {.Text = "Exportar Email para PDF", .AutoSize = True, .Location = New Point(20, 20)}

    Public Sub New()
        Instance = Me
        Text = "DrataRel"
        Size = New Size(480, 320)
        Dim page As New TabPage("Exportar Email")
        page.Controls.Add(btnExportarEmail)
        TabControl.TabPages.Add(page)
        Controls.Add(TabControl)
    End Sub

    ''' <summary>
    ''' Opens the export form; with an e-mail chosen, it is taken into the export folder first.
    ''' Cancelling the choice opens the form as it is.
    ''' </summary>
    Private Sub btnExportarEmail_Click(sender As Object, e As EventArgs) Handles btnExportarEmail.Click
        Dim form As New frmPesquisaN()
        Using dialog As New OpenFileDialog With {.Filter = "E-mail (*.eml)|*.eml", .Title = "Selecionar um e-mail"}
            If dialog.ShowDialog(Me) = DialogResult.OK Then OpenEmail(form, dialog.FileName)
        End Using
        form.Show()
    End Sub

    ''' <summary>
    ''' Empties the form's export folder of files, copies the e-mail there and extracts its
    ''' content, attachments and references into the form.
    ''' </summary>
    Public Shared Sub OpenEmail(form As frmPesquisaN, emlPath As String)
        Dim exportFolder As String = form.txtStrHeaderExport.Text
        Directory.CreateDirectory(exportFolder)
        For Each oldFile In Directory.GetFiles(exportFolder)
            File.Delete(oldFile)
        Next
        Dim copy As String = Path.Combine(exportFolder, Path.GetFileName(emlPath))
        File.Copy(emlPath, copy, True)
        Call New EmailContentProcessor(form).ProcessEmailContent(MimeMessage.Load(copy), exportFolder, copy)
    End Sub

    ''' <summary>
    ''' Called from a worker thread: after the delay, selects the tab named tabName and sends it
    ''' Ctrl+Shift+9, the shortcut that marks a tab as done.
    ''' </summary>
    Public Sub SendControlShift9ToTabAfterDelay(tabName As String, delayMs As Integer)
        Thread.Sleep(delayMs)
        Invoke(Sub()
                   Dim page = TabControl.TabPages.Cast(Of TabPage).FirstOrDefault(Function(p) p.Text = tabName)
                   If page Is Nothing Then Return
                   TabControl.SelectedTab = page
                   ' The key goes straight to the shortcut handling, so it does not depend on which
                   ' window has the keyboard focus at that moment.
                   Dim keyDown = Message.Create(page.Handle, &H100, New IntPtr(Keys.D9), IntPtr.Zero)
                   ProcessCmdKey(keyDown, Keys.Control Or Keys.Shift Or Keys.D9)
               End Sub)
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        If keyData = (Keys.Control Or Keys.Shift Or Keys.D9) AndAlso TabControl.SelectedTab IsNot Nothing Then
            TabControl.SelectedTab.BackColor = Color.LightGreen
            Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function
End Class

Module Program
    <STAThread>
    Sub Main()
        InstallationManager.CreateDirectories()
        InstallationManager.CopyResourceFiles()
        Application.EnableVisualStyles()
        Application.Run(New MainForm())
    End Sub
End Module
