' Runs Launcher as the program does, in a temporary settings folder, with stubs/xdg-open as the browser
' and, when a test starts it, stubs/StoreLogin as the store's login page behind http_proxy.
Public Class Harness
    Implements IDisposable

    ''' <summary>
    ''' Chosen once per test process, because the shared constructor puts it into http_proxy before
    ''' any Harness exists, so every instance and every StartStore use the same port.
    ''' </summary>
    Private Shared ReadOnly storePort As Integer = freePort()
    ''' <summary>
    ''' A new random folder for each Harness; it becomes XDG_CONFIG_HOME, so the launcher's settings
    ''' end up under it, and Dispose deletes it.
    ''' </summary>
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    ''' <summary>
    ''' Holds the login process's stdout lines: first its listening line, then one line per request.
    ''' Lines are appended from the output-reading thread under SyncLock.
    ''' </summary>
    Public ReadOnly StoreOutput As New List(Of String)
    Private store As Process
    Private ReadOnly forms As New List(Of Launcher)

    Shared Sub New()
        Dim stubs As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(stubs, "stubs", "xdg-open"))
            ' TrimEnd is needed because GetDirectoryName of a path ending in "/" returns that same
            ' folder, so without it the walk up would not move.
            stubs = Path.GetDirectoryName(stubs.TrimEnd("/"c))
        Loop
        ' Puts the stubs folder first on PATH, so the launcher's xdg-open call finds the stub
        ' before any system one.
        Environment.SetEnvironmentVariable("PATH", Path.Combine(stubs, "stubs") & ":" & Environment.GetEnvironmentVariable("PATH"))
        ' Set for the whole process, so the launcher's HTTP requests go to storePort even in tests
        ' that never start the login process.
        Environment.SetEnvironmentVariable("http_proxy", "http://127.0.0.1:" & storePort)
    End Sub

    Public Sub New()
        Directory.CreateDirectory(Folder)
        ' These variables apply to the whole process, so only the most recently created Harness's
        ' folder is in effect.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Folder)
        Environment.SetEnvironmentVariable("XDG_OPEN_LOG", Path.Combine(Folder, "browser.log"))
    End Sub

    Public ReadOnly Property SettingsFile As String
        Get
            Return Path.Combine(Folder, "StoreLauncher", "settings.xml")
        End Get
    End Property

    ''' <summary>
    ''' Records the form so Dispose can release it, and DoEvents lets pending load handling run
    ''' before the test reads the controls.
    ''' </summary>
    Public Function Show(Optional ByVal form As Launcher = Nothing) As Launcher
        If form Is Nothing Then form = New Launcher()
        forms.Add(form)
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    ' Clicks the control as a user would and returns the text of the message box it showed, closing it, or Nothing.
    Public Function Click(ByVal control As Control) As String
        Dim message As String = Nothing
        ' The clicked control may open a modal box and block Invoke; this timer still ticks inside
        ' that box's message loop, reads the box and closes it.
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   For Each open As Form In Application.OpenForms
                                       If TypeOf open Is Launcher Then Continue For
                                       ' The box's text is taken as all its private String fields
                                       ' joined by spaces, so callers should match with Contains
                                       ' rather than Equal.
                                       message = String.Join(" ", From field In open.GetType().GetFields(Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                                                  Where field.FieldType Is GetType(String) Select field.GetValue(open))
                                       open.Close()
                                       Return
                                   Next
                               End Sub
        timer.Start()
        If TypeOf control Is LinkLabel Then
            ' LinkLabel only raises LinkClicked through OnLinkClicked with one of its links;
            ' OnClick alone would not reach the handler.
            GetType(LinkLabel).GetMethod("OnLinkClicked", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(control, {New LinkLabelLinkClickedEventArgs(CType(control, LinkLabel).Links(0))})
        Else
            GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(control, {EventArgs.Empty})
        End If
        timer.Dispose()
        Return message
    End Function

    ' The URLs that stubs/xdg-open was given, once it has had time to write them.
    Public Function BrowserOpened(Optional ByVal expected As Integer = 1) As String()
        Dim log As String = Path.Combine(Folder, "browser.log")
        ' Polls for up to 40 × 50 ms = 2 s; with expected = 0 and no log file the full 2 s pass,
        ' giving the launcher time to have wrongly opened a browser.
        For i As Integer = 1 To 40
            If File.Exists(log) AndAlso File.ReadAllLines(log).Length >= expected Then Exit For
            Threading.Thread.Sleep(50)
        Next
        Return If(File.Exists(log), File.ReadAllLines(log), New String() {})
    End Function

    Public Sub StartStore()
        store = New Process()
        ' No accounts argument is passed, so the login process reads accounts.txt beside its exe.
        store.StartInfo = New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "StoreLogin.exe") & """ " & storePort) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        AddHandler store.OutputDataReceived, Sub(sender, e)
                                                 If e.Data IsNot Nothing Then SyncLock StoreOutput : StoreOutput.Add(e.Data) : End SyncLock
                                             End Sub
        store.Start()
        store.BeginOutputReadLine()
        ' Waits up to 200 × 50 ms = 10 s for the first output line, the listening message, which
        ' marks the listener as started.
        For i As Integer = 1 To 200
            If StoreOutput.Count > 0 Then Return
            Threading.Thread.Sleep(50)
        Next
        Throw New TimeoutException("stubs/StoreLogin did not start")
    End Sub

    Public Sub StopStore()
        If store Is Nothing Then Return
        store.Kill()
        ' Waits for the killed process to end before clearing the field.
        store.WaitForExit()
        store = Nothing
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        StopStore()
        For Each form As Launcher In forms
            form.Dispose()
        Next
        Directory.Delete(Folder, True)
    End Sub

    Private Shared Function freePort() As Integer
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        ' Port 0 lets the OS pick a free port; it is released again at Stop, so it is only likely,
        ' not certain, to still be free later.
        freePort = CType(listener.LocalEndpoint, Net.IPEndPoint).Port
        listener.Stop()
    End Function

End Class
