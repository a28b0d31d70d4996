Imports Microsoft.Win32

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test gets a fresh copy of the stand-in machine (stubs/machine) and a Form1 shown as the
''' program shows it. Mono keeps one registry per process, so the registry copy is shared and
''' RPSessionInterval is set back to 1 for every test.
''' </summary>
Public MustInherit Class MachineTest
    Implements IDisposable

    Protected Const SystemRestoreKey As String = "HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows NT\CurrentVersion\SystemRestore"
    Protected Shared ReadOnly Root As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", ".."))
    Protected ReadOnly Machine As String = Path.Combine(Path.GetTempPath(), "standin-" & Guid.NewGuid().ToString("N"))
    Private form As Form1
    Private timer As Timer
    Private answered As Form
    Private ReadOnly answers As New Queue(Of Tuple(Of String, String))
    Protected ReadOnly DialogCaptions As New List(Of String)

    Shared Sub New()
        Dim registryCopy As String = Path.Combine(Path.GetTempPath(), "standin-registry-" & Guid.NewGuid().ToString("N"))
        FileIO.FileSystem.CopyDirectory(Path.Combine(Root, "stubs", "machine", "registry"), registryCopy)
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", registryCopy)
        Environment.SetEnvironmentVariable("PATH", Path.Combine(Root, "stubs", "bin") & ":" & Environment.GetEnvironmentVariable("PATH"))
        ' As start.sh does: Mono looks for C:\Windows\System32\RunDll32.exe at /Windows/System32.
        Directory.CreateDirectory("/Windows/System32")
        Process.Start("ln", "-sf " & Path.Combine(Root, "stubs", "bin", "RunDll32.exe") & " /Windows/System32/RunDll32.exe").WaitForExit()
    End Sub

    Protected Sub New()
        FileIO.FileSystem.CopyDirectory(Path.Combine(Root, "stubs", "machine"), Machine)
        Environment.SetEnvironmentVariable("STANDIN_MACHINE", Machine)
        Environment.SetEnvironmentVariable("SystemDrive", Path.Combine(Machine, "C"))
        Registry.SetValue(SystemRestoreKey, "RPSessionInterval", 1)
    End Sub

    ' Form1 as the program starts it: shown, so that Load runs.
    Protected Function Start() As Form1
        form = New Form1()
        form.Show()
        Return form
    End Function

    Protected Function Ctl(Of T As Control)(ByVal name As String) As T
        Return CType(form.Controls(name), T)
    End Function

    Protected Function Rows() As String()
        Return Ctl(Of ListView)("lvRestorePoints").Items.Cast(Of ListViewItem)().
            Select(Function(item) String.Join("|", item.SubItems.Cast(Of ListViewItem.ListViewSubItem)().Skip(1).Select(Function(s) s.Text))).ToArray()
    End Function

    Protected Sub Click(ByVal button As String)
        Ctl(Of Button)(button).PerformClick()
    End Sub

    Protected Sub SelectRow(ByVal index As Integer)
        Ctl(Of ListView)("lvRestorePoints").Items(index).Selected = True
    End Sub

    ' Names of the buttons that are enabled.
    Protected Function EnabledButtons() As String
        Return String.Join(" ", form.Controls.OfType(Of Button)().Where(Function(b) b.Enabled AndAlso b.Visible).Select(Function(b) b.Text).OrderBy(Function(t) t))
    End Function

    ' Queues the answer to the next dialog (message box or InputBox): the button labelled
    ' buttonText is clicked, after typed is put into its text box when given. The captions of
    ' the dialogs answered are kept in DialogCaptions.
    Protected Sub AnswerNextDialog(ByVal buttonText As String, Optional ByVal typed As String = Nothing)
        answers.Enqueue(Tuple.Create(buttonText, typed))
        If timer IsNot Nothing Then Return
        timer = New Timer With {.Interval = 100}
        AddHandler timer.Tick, AddressOf AnswerDialog
        timer.Start()
    End Sub

    Private Sub AnswerDialog(ByVal sender As Object, ByVal e As EventArgs)
        Dim dialog As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f IsNot form AndAlso f IsNot answered AndAlso f.Visible)
        If dialog Is Nothing OrElse answers.Count = 0 Then Return
        answered = dialog
        Dim answer As Tuple(Of String, String) = answers.Dequeue()
        DialogCaptions.Add(dialog.Text)
        For Each box As TextBox In dialog.Controls.OfType(Of TextBox)()
            If answer.Item2 IsNot Nothing Then box.Text = answer.Item2
        Next
        dialog.Controls.OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = answer.Item1).PerformClick()
    End Sub

    ' What the explorer, RunDll32 and shutdown stand-ins were asked, waiting for processes
    ' started a moment ago.
    Protected Function StandInLog(ByVal expected As String) As String
        Dim log As String = Path.Combine(Machine, "stand-in.log")
        For attempt As Integer = 1 To 50
            If File.Exists(log) AndAlso File.ReadAllText(log).Contains(expected) Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Return If(File.Exists(log), File.ReadAllText(log), "")
    End Function

    Protected Sub WriteInstance(ByVal relativePath As String, ParamArray lines As String())
        Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(Machine, relativePath)))
        File.WriteAllLines(Path.Combine(Machine, relativePath), lines)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If timer IsNot Nothing Then timer.Dispose()
        If form IsNot Nothing Then form.Dispose()
        Directory.Delete(Machine, True)
    End Sub
End Class
