Imports System.Reflection
Imports System.Runtime.ExceptionServices
Imports System.Threading
Imports WelroLia

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the program's forms on a UI thread of the test's own, with the device stand-in started in
''' a registry folder of the test run's own.
''' </summary>
Friend Module Harness

    Public ReadOnly WorkFolder As String = Path.Combine(Path.GetTempPath(), "WelroLia.Tests." & Process.GetCurrentProcess().Id)
    Public ReadOnly PortPath As String = Path.Combine(WorkFolder, "ttyDWL0")
    Public ReadOnly PackageFolder As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Package")

    Sub New()
        Directory.CreateDirectory(WorkFolder)
        ' Set before the first registry look-up, so the program and the stand-in share this folder.
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(WorkFolder, "registry"))
    End Sub

    ''' <summary>
    ''' Runs Body on a new STA thread, as the program's UI thread, and rethrows what it throws.
    ''' </summary>
    Public Sub OnUiThread(Body As Action)
        Dim Failure As ExceptionDispatchInfo = Nothing
        Dim UiThread As New Thread(Sub()
                                       Try
                                           Body()
                                       Catch ex As Exception
                                           Failure = ExceptionDispatchInfo.Capture(ex)
                                       End Try
                                   End Sub)
        UiThread.SetApartmentState(ApartmentState.STA)
        UiThread.Start()
        UiThread.Join()
        If Failure IsNot Nothing Then Failure.Throw()
    End Sub

    ''' <summary>
    ''' Runs Body on the UI thread with the main window open, as the program's start opens it, in a
    ''' fresh working folder, and its dialogs answered.
    ''' </summary>
    Public Sub WithMain(Body As Action(Of Main_Renamed, DialogAnswers), Optional Answer As DialogResult = DialogResult.Yes)
        OnUiThread(Sub()
                       Dim Folder As String = Path.Combine(WorkFolder, Guid.NewGuid.ToString("N"))
                       Directory.CreateDirectory(Folder)
                       Directory.SetCurrentDirectory(Folder)
                       DebugMode = False
                       Using Dialogs As New DialogAnswers With {.Answer = Answer}
                           Dim Main As Main_Renamed = WelroLia.My.MyProject.Forms.Main_Renamed
                           Main.Show()
                           Body(Main, Dialogs)
                           Main.Close()
                       End Using
                   End Sub)
    End Sub

    ''' <summary>
    ''' Chooses Folder with Folder Select, answering the folder dialog with OK.
    ''' </summary>
    Public Sub SelectFolder(Main As Main_Renamed, Folder As String)
        Main.FolderBrowserDialog1.SelectedPath = Folder
        Main.ButtonFolder.PerformClick()
    End Sub

    ''' <summary>
    ''' Drops Folder on the main window, as Explorer does.
    ''' </summary>
    Public Sub DropFolder(Main As Main_Renamed, Folder As String)
        Dim Data As New DataObject(DataFormats.FileDrop, New String() {Folder})
        Dim Args As New DragEventArgs(Data, 0, 0, 0, DragDropEffects.Move, DragDropEffects.Move)
        GetType(Control).GetMethod("OnDragDrop", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Main, {Args})
    End Sub

    ''' <summary>
    ''' A copy of the test package without the files whose names contain Leave.
    ''' </summary>
    Public Function CopyPackage(ParamArray Leave() As String) As String
        Dim Folder As String = Path.Combine(WorkFolder, Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Folder)
        For Each FileName As String In Directory.GetFiles(PackageFolder)
            If Not Leave.Any(Function(Part) FileName.Contains(Part)) Then File.Copy(FileName, Path.Combine(Folder, Path.GetFileName(FileName)))
        Next
        Return Folder
    End Function

End Module

''' <summary>
''' Answers every dialog the program opens on this thread: message boxes with OK, or Answer where
''' they ask Yes or No, the file dialog with FileToOpen, the folder dialog with OK.
''' </summary>
Friend Class DialogAnswers
    Implements IDisposable

    Public ReadOnly Messages As New List(Of String)
    Public Answer As DialogResult = DialogResult.Yes
    Public FileToOpen As String
    Private ReadOnly Answered As New HashSet(Of Form)
    Private WithEvents Poll As New Windows.Forms.Timer With {.Interval = 50}

    Public Sub New()
        Poll.Start()
    End Sub

    Private Sub Poll_Tick(sender As Object, e As EventArgs) Handles Poll.Tick
        For Each Dialog As Form In Application.OpenForms.Cast(Of Form).ToList
            If Not Dialog.Visible OrElse Answered.Contains(Dialog) OrElse TypeOf Dialog Is Main_Renamed OrElse TypeOf Dialog Is baseHex Then Continue For
            Answered.Add(Dialog)
            If Dialog.GetType.Name = "MessageBoxForm" Then
                Messages.Add(CStr(Field(Dialog, "msgbox_text")))
                Dialog.DialogResult = If(CType(Field(Dialog, "msgbox_buttons"), MessageBoxButtons) = MessageBoxButtons.YesNo, Answer, DialogResult.OK)
            ElseIf Dialog.Controls.OfType(Of Button).Any(Function(B) B.Text = "Open") Then
                Dialog.Controls.OfType(Of ComboBox).First(Function(C) C.DropDownStyle = ComboBoxStyle.DropDown).Text = FileToOpen
                Dialog.Controls.OfType(Of Button).First(Function(B) B.Text = "Open").PerformClick()
            Else
                Dialog.Controls.OfType(Of Button).First(Function(B) B.Text = "OK").PerformClick()
            End If
        Next
    End Sub

    Private Shared Function Field(Dialog As Form, Name As String) As Object
        Return Dialog.GetType.GetField(Name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Dialog)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Poll.Dispose()
    End Sub
End Class

''' <summary>
''' The device stand-in stubs/dwl_device.py, started for one test.
''' </summary>
Friend Class Device
    Implements IDisposable

    Private ReadOnly Stub As Process
    Private ReadOnly DumpPath As String = Path.Combine(WorkFolder, Guid.NewGuid.ToString("N") & ".dump")

    Public Sub New(Optional Pid As String = "PID_6015")
        Dim Script As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "stubs", "dwl_device.py"))
        Stub = Process.Start(New ProcessStartInfo("python3", String.Format("""{0}"" --pid {1} --port ""{2}"" --dump ""{3}""", Script, Pid, PortPath, DumpPath)) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Stub.StandardOutput.ReadLine()
    End Sub

    Public Sub Signal(Name As String)
        Process.Start("kill", "-" & Name & " " & Stub.Id).WaitForExit()
    End Sub

    ''' <summary>
    ''' Ends the stand-in and returns its dump: "memory address bytes" lines.
    ''' </summary>
    Public Function Dump() As String()
        Dispose()
        Return File.ReadAllLines(DumpPath)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Stub.HasExited Then Return
        Signal("CONT")
        Signal("TERM")
        Stub.WaitForExit()
    End Sub
End Class
