Imports System.Reflection
Imports System.Runtime.ExceptionServices
Imports System.Threading

''' <summary>
''' Runs the program's code as the program runs it: on an STA thread with the WinForms
''' synchronization context, with the stand-ins put in place as the start script puts them, and
''' with every message box answered (and its text kept).
''' </summary>
Public Module Support
    Public ReadOnly Home As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
    Public ReadOnly AppDir As String = Path.GetDirectoryName(GetType(DrataRel.MainForm).Assembly.Location)
    Public ReadOnly Messages As New List(Of String)
    Public Answer As DialogResult = DialogResult.OK

    Public ReadOnly Property HostsExe As String
        Get
            ' tests/bin/<configuration>/net48 -> stubs/Hosts/bin/<configuration>/net48
            Dim configuration = Path.GetFileName(Path.GetDirectoryName(AppDir))
            Return Path.GetFullPath(Path.Combine(AppDir, "..", "..", "..", "..", "stubs", "Hosts", "bin", configuration, "net48", "Hosts.exe"))
        End Get
    End Property

    ''' <summary>A new user's folders: the stand-ins copied in, then the program's own installation step.</summary>
    Public Sub FreshInstall(Optional install As Boolean = True)
        Dim ojTools = Path.Combine(Home, "OJTools")
        If Directory.Exists(ojTools) Then Directory.Delete(ojTools, True)
        Dim ahk = Path.Combine(ojTools, "DrataRel", "DrataRel", "Resources")
        Directory.CreateDirectory(ahk)
        File.Copy(HostsExe, Path.Combine(ahk, "AutoHotkey64.exe"))
        For Each library In {"Acc.ahk", "UIA.ahk"}
            File.Copy(Path.Combine(Path.GetDirectoryName(HostsExe), "..", "..", "..", library), Path.Combine(ahk, library))
        Next
        For Each name In {"qpdf", "syncSCnuipc", "syncSCnuipcF4", "syncSCreferencia"}
            File.Copy(HostsExe, Path.Combine(AppDir, "Resources", name & ".exe"), True)
        Next
        If install Then
            DrataRel.InstallationManager.CreateDirectories()
            DrataRel.InstallationManager.CopyResourceFiles()
        End If
        Messages.Clear()
        Answer = DialogResult.OK
        FileToOpen = Nothing
    End Sub

    Public Function OJPath(ParamArray parts As String()) As String
        Return Path.Combine({Home, "OJTools"}.Concat(parts).ToArray())
    End Function

    ''' <summary>
    ''' One UI thread for the whole run, as the program has one: Mono serves the clipboard from the
    ''' thread that first used it.
    ''' </summary>
    Private ReadOnly uiWork As New Concurrent.BlockingCollection(Of Action)
    Private ReadOnly uiThread As Thread = StartUiThread()

    Private Function StartUiThread() As Thread
        Dim ui As New Thread(Sub()
                                 SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
                                 Dim closer As New System.Windows.Forms.Timer With {.Interval = 50}
                                 AddHandler closer.Tick, AddressOf AnswerMessageBoxes
                                 closer.Start()
                                 For Each work In uiWork.GetConsumingEnumerable()
                                     work()
                                 Next
                             End Sub) With {.IsBackground = True}
        ui.SetApartmentState(ApartmentState.STA)
        ui.Start()
        Return ui
    End Function

    Public Sub RunUi(body As Action)
        Dim failure As ExceptionDispatchInfo = Nothing
        Using done As New ManualResetEventSlim()
            uiWork.Add(Sub()
                           Try
                               body()
                           Catch ex As Exception
                               failure = ExceptionDispatchInfo.Capture(ex)
                           Finally
                               For Each form In Application.OpenForms.Cast(Of Form).ToList()
                                   form.Dispose()
                               Next
                               done.Set()
                           End Try
                       End Sub)
            done.Wait()
        End Using
        failure?.Throw()
    End Sub

    ''' <summary>The file the next open-file dialog picks, as the user would type it.</summary>
    Public FileToOpen As String

    Private Sub AnswerMessageBoxes(sender As Object, e As EventArgs)
        For Each dialog In Application.OpenForms.Cast(Of Form).Where(Function(f) f.Visible AndAlso f.GetType().Name <> "MessageBoxForm").ToList()
            Dim controls = AllControls(dialog).ToList()
            Dim openButton = controls.OfType(Of Button).FirstOrDefault(Function(b) b.Text.Replace("&", "") = "Open")
            Dim nameBox = controls.OfType(Of ComboBox).FirstOrDefault(Function(c) c.GetType() Is GetType(ComboBox) AndAlso Not c.Text.Contains("*"))
            If openButton Is Nothing OrElse nameBox Is Nothing OrElse FileToOpen Is Nothing Then Continue For
            nameBox.Text = FileToOpen
            FileToOpen = Nothing
            openButton.PerformClick()
        Next
        For Each box In Application.OpenForms.Cast(Of Form).Where(Function(f) f.GetType().Name = "MessageBoxForm" AndAlso f.Visible).ToList()
            Dim textField = box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            Messages.Add(If(textField?.GetValue(box), box.Text).ToString())
            box.DialogResult = Answer
        Next
    End Sub

    Private Iterator Function AllControls(parent As Control) As IEnumerable(Of Control)
        For Each child As Control In parent.Controls
            Yield child
            For Each grandChild In AllControls(child)
                Yield grandChild
            Next
        Next
    End Function

    ''' <summary>Pumps the UI thread until the condition holds.</summary>
    Public Sub WaitFor(condition As Func(Of Boolean), Optional seconds As Integer = 30)
        Dim deadline = DateTime.Now.AddSeconds(seconds)
        While Not condition()
            If DateTime.Now > deadline Then Throw New TimeoutException("The expected state was not reached in time")
            Application.DoEvents()
            Thread.Sleep(20)
        End While
    End Sub

    Public Sub Pump(milliseconds As Integer)
        Dim deadline = DateTime.Now.AddMilliseconds(milliseconds)
        WaitFor(Function() DateTime.Now > deadline)
    End Sub

    ''' <summary>A private member of the form, such as a Private WithEvents control.</summary>
    Public Function Member(Of T)(target As Object, name As String) As T
        Dim flags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance
        Dim prop = target.GetType().GetProperty(name, flags)
        Return If(prop IsNot Nothing, prop.GetValue(target), target.GetType().GetField(name, flags).GetValue(target))
    End Function

    ''' <summary>Raises a control event as user input would, through its protected On... method.</summary>
    Public Sub Raise(control As Object, onMethod As String, args As EventArgs)
        control.GetType().GetMethod(onMethod, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {args.GetType()}, Nothing).Invoke(control, {args})
    End Sub

    ''' <summary>Brings a page of the form to the front, as the user does before using its buttons.</summary>
    Public Sub ShowTab(form As DrataRel.frmPesquisaN, page As TabPage)
        If page.Parent Is form.Tab2 Then
            form.TabControl1.SelectedTab = form.TabPage2
            form.Tab2.SelectedTab = page
        Else
            form.TabControl1.SelectedTab = page
        End If
        Application.DoEvents()
    End Sub

    ''' <summary>The export form as the main window opens it, shown and loaded.</summary>
    Public Function OpenForm() As DrataRel.frmPesquisaN
        Dim form As New DrataRel.frmPesquisaN()
        form.Show()
        Application.DoEvents()
        Return form
    End Function
End Module
