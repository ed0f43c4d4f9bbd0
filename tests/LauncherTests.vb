''' <summary>
''' Drives the Launcher form as a user would and checks three kinds of effect: the settings.xml it
''' reads and writes, the URLs handed to the browser stub, and the requests the local login process
''' logs. The test framework creates a new instance for each test, so every test gets its own
''' Harness and temporary folder, which Dispose removes afterwards. Login tests call StartStore
''' before showing the form, so StoreOutput already holds the listening line and each later line
''' counts one request that reached the login process.
''' </summary>
Public Class LauncherTests
    Implements IDisposable

    Private ReadOnly run As New Harness()

    Public Sub Dispose() Implements IDisposable.Dispose
        run.Dispose()
    End Sub

    Private Shared Sub fill(ByVal form As Launcher, ByVal username As String, ByVal password As String)
        form.Controls("txtUsername").Text = username
        form.Controls("txtPassword").Text = password
        ' Ticking the box is what enables btnLogin, as Agree_EnablesAndDisablesLogin shows.
        CType(form.Controls("chkAgree"), CheckBox).Checked = True
    End Sub

    <Fact>
    Public Sub Start_OpensTheLoginWindowWithLoginDisabled()
        ' Builds the application object by reflection and runs OnCreateMainForm, so the form
        ' tested is the one the program itself would start with.
        Dim app As Object = Activator.CreateInstance(GetType(Launcher).Assembly.GetType("StoreLauncher.My.MyApplication"))
        Dim hidden As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        app.GetType().GetMethod("OnCreateMainForm", hidden).Invoke(app, Nothing)
        Dim form As Launcher = run.Show(CType(app.GetType().GetProperty("MainForm", hidden).GetValue(app), Launcher))

        Assert.Equal("Motorcade - Secure Login", form.Text)
        Assert.NotNull(CType(form.Controls("PictureBox1"), PictureBox).Image)
        Assert.Equal("I agree to the Terms and Conditions of use.", form.Controls("lblAgreeLink").Text)
        Assert.False(form.Controls("btnLogin").Enabled)
    End Sub

    <Fact>
    Public Sub RememberedLogin_CreatesTheSettingsFileThenFillsTheFieldsFromIt()
        Dim form As Launcher = run.Show()
        ' The first start writes an empty settings document before any field is filled.
        Assert.Equal("<userdata><username></username><password></password><agreed></agreed></userdata>", File.ReadAllText(run.SettingsFile))
        Assert.Equal("", form.Controls("txtUsername").Text)

        ' The stored &amp; has to come back as a plain &, and <agreed>set</agreed> alone is enough
        ' to enable login.
        File.WriteAllText(run.SettingsFile, "<userdata><username>alice</username><password>a&amp;b</password><agreed>set</agreed></userdata>")
        form = run.Show()
        Assert.Equal("alice", form.Controls("txtUsername").Text)
        Assert.Equal("a&b", form.Controls("txtPassword").Text)
        Assert.True(form.Controls("btnLogin").Enabled)
    End Sub

    <Fact>
    Public Sub Agree_EnablesAndDisablesLogin()
        Dim form As Launcher = run.Show()
        Dim agree As CheckBox = CType(form.Controls("chkAgree"), CheckBox)

        agree.Checked = True
        Assert.True(form.Controls("btnLogin").Enabled)
        agree.Checked = False
        Assert.False(form.Controls("btnLogin").Enabled)
    End Sub

    <Fact>
    Public Sub SaveOnClose_WritesTheFieldsEscapedAndTheNextStartShowsThem()
        Dim form As Launcher = run.Show()
        fill(form, "bob<1>", "p&q")
        form.Close()

        ' Closing the form saves the fields with XML escaping, for example < becomes &lt; and &
        ' becomes &amp;.
        Assert.Equal("<userdata><username>bob&lt;1&gt;</username><password>p&amp;q</password><agreed>set</agreed></userdata>", File.ReadAllText(run.SettingsFile))
        form = run.Show()
        Assert.Equal("bob<1>", form.Controls("txtUsername").Text)
        Assert.Equal("p&q", form.Controls("txtPassword").Text)
        Assert.True(CType(form.Controls("chkAgree"), CheckBox).Checked)
    End Sub

    <Fact>
    Public Sub VisitStore_ClickingTheLogoOpensTheStore()
        Dim form As Launcher = run.Show()
        ' Nothing here means no message box was shown.
        Assert.Null(run.Click(form.Controls("PictureBox1")))
        Assert.Equal({"http://www.shop.example/store/"}, run.BrowserOpened())
    End Sub

    <Fact>
    Public Sub ReadTerms_ClickingTheLinkOpensTheTerms()
        Dim form As Launcher = run.Show()
        Assert.Null(run.Click(form.Controls("lblAgreeLink")))
        Assert.Equal({"http://www.shop.example/store/pages/?id=User-Agreement"}, run.BrowserOpened())
    End Sub

    <Fact>
    Public Sub LogIn_SendsTheUserAndSerialAndOpensTheStoreWithTheToken()
        run.StartStore()
        Dim form As Launcher = run.Show()
        fill(form, "demo", "demo123")

        Assert.Null(run.Click(form.Controls("btnLogin")))
        Dim opened As String() = run.BrowserOpened()
        Assert.Single(opened)
        Assert.StartsWith("http://www.shop.example/store/login/LoginExternal.jsp?ltoken=LOGIN_", opened(0))
        ' The logged line gives method, path, the Developer header, the decoded user and the raw
        ' serial; the serial must equal what a new instance computes.
        Assert.Contains("POST /store/login/LoginExternal.jsp Developer=TorreNia u=demo s=" & New TorreNiaStoreLauncher().getSystemSerialKey(), run.StoreOutput)

        ' A non-ASCII password has to survive the round trip, and BrowserOpened(2) then waits
        ' until a second URL is logged.
        fill(form, "maria", "contraseña1")
        Assert.Null(run.Click(form.Controls("btnLogin")))
        Assert.Equal(2, run.BrowserOpened(2).Length)
    End Sub

    <Theory>
    <InlineData("", "demo123", "Please enter a username")>
    <InlineData("   ", "demo123", "Please enter a username")>
    <InlineData("abcdefghijklmnopqrstu", "demo123", "Username must be less than 20 characters")>
    <InlineData("de mo", "demo123", "Please enter an alphanumeric username only")>
    <InlineData("demo", "", "Please enter a password")>
    <InlineData("demo", "   ", "Please enter a password")>
    <InlineData("demo", "abcdefghijklmnopqrstu", "Password must be less than 20 characters")>
    Public Sub LogIn_ChecksStopBeforeAnythingIsSent(ByVal username As String, ByVal password As String, ByVal expected As String)
        run.StartStore()
        Dim form As Launcher = run.Show()
        fill(form, username, password)

        Assert.Contains(expected, run.Click(form.Controls("btnLogin")))
        ' Only the listening line, so no request reached the login process.
        Assert.Single(run.StoreOutput)
        Assert.Empty(run.BrowserOpened(0))
    End Sub

    <Fact>
    Public Sub LogIn_AWrongPasswordOrNoStoreLeavesTheBrowserUnopened()
        run.StartStore()
        Dim form As Launcher = run.Show()
        fill(form, "demo", "wrong")
        Assert.Contains("Communication Error: Unable to fetch Login Token", run.Click(form.Controls("btnLogin")))
        ' Two lines: the listening line plus the single rejected request.
        Assert.Equal(2, run.StoreOutput.Count)

        run.StopStore()
        ' With the process stopped, the proxy port refuses connections; the method returns "error"
        ' in lowercase, while the dialog shows "Error".
        Assert.StartsWith("Communication error: ", New TorreNiaStoreLauncher().getLoginTokenFromStore("demo", "demo123", ""))
        Assert.Contains("Communication Error: Unable to fetch Login Token", run.Click(form.Controls("btnLogin")))
        Assert.Empty(run.BrowserOpened(0))
    End Sub

End Class
