''' <summary>
''' The update check through Frm_UpDate as the program creates it, with its settings file pointed at a local
''' update server that serves the stand-in in stubs/update-server.
''' </summary>
Public Class UpdateTests
    Implements IDisposable

    Private Const Newer As String = "Current Version:V1.0.0.0" & vbCrLf & "Latest  Version:V1.0.0.1"
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own server, port and
    ''' request count.
    ''' </summary>
    Private ReadOnly Server As New UpdateServer
    ''' <summary>
    ''' Read from the test output folder once per instance. Serve makes its variants by replacing
    ''' text in it.
    ''' </summary>
    Private ReadOnly Stub As String = IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "update.xml"))
    ''' <summary>
    ''' Set only by the "no answer" outcome. It accepts connections but never replies.
    ''' </summary>
    Private Silent As TcpListener

    ''' <summary>
    ''' Common's fields are shared across tests, so the settings file is rewritten and read back
    ''' into them before every test. It points the ping host and XML address at the local server,
    ''' turns the start-up check on and selects English.
    ''' </summary>
    Public Sub New()
        Common.SaveSetting("httpIP_Ping", "127.0.0.1")
        Common.SaveSetting("httpURL_XML", Server.Url & "update.xml")
        Common.SaveSetting("StartUpdate", "True")
        Common.SaveSetting("Language", "English")
        Common.ReadInitValue()
        Server.Files("/update.xml") = Stub
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' ToList copies the open forms first, because closing a form changes Application.OpenForms
        ' during the loop.
        For Each Frm As Form In Application.OpenForms.Cast(Of Form).ToList()
            Frm.Close()
        Next
        Server.Dispose()
        If Silent IsNot Nothing Then Silent.Stop()
    End Sub

    ''' <summary>
    ''' Sets the server up for one outcome of the check.
    ''' </summary>
    Private Sub Serve(ByVal Outcome As String)
        Select Case Outcome
            Case "latest"
                ' The served version then equals the program's current version.
                Server.Files("/update.xml") = Stub.Replace("<VersionNumber>V1.0.0.1", "<VersionNumber>V1.0.0.0")
            Case "server version malformed"
                ' "V1.0.10" has three dot-separated parts instead of four.
                Server.Files("/update.xml") = Stub.Replace("<VersionNumber>V1.0.0.1", "<VersionNumber>V1.0.10")
            Case "request failing"
                ' Nothing listens on a freshly freed port, so the connection is refused.
                Common.SaveSetting("httpURL_XML", "http://127.0.0.1:" & UpdateServer.FreePort() & "/update.xml")
            Case "missing"
                ' The server then answers 404.
                Server.Files.Remove("/update.xml")
            Case "not XML"
                Server.Files("/update.xml") = "V1.0.0.1"
            Case "no language section"
                ' There is a Chinese section but no English one, yet the theory still expects the
                ' newer-version text with Upgrade enabled.
                Server.Files("/update.xml") = "<Controller><VersionNumber>V1.0.0.1</VersionNumber><Chinese><V1.0.0.1/></Chinese></Controller>"
            Case "no answer"
                ' The socket is listening but nothing ever reads from it or replies, so the
                ' request waits until the program's time-out.
                Silent = New TcpListener(IPAddress.Loopback, 0)
                Silent.Start()
                Common.SaveSetting("httpURL_XML", "http://127.0.0.1:" & CType(Silent.LocalEndpoint, IPEndPoint).Port & "/update.xml")
        End Select
    End Sub

    Private Function Check(ByVal OnLine As Boolean) As Frm_UpDate
        ' The form reads this shared flag, so it is set before the form is built.
        Click_OnLineUpdate = OnLine
        Check = New Frm_UpDate
        ' Show, not ShowDialog, so the test goes on. The assertions expect the check to have
        ' finished by the time Show returns.
        Check.Show()
    End Function

    Private Shared Function MainWindowOpened() As Boolean
        ' Only a visible FrmMain counts.
        Return Application.OpenForms.OfType(Of FrmMain).Any(Function(Frm) Frm.Visible)
    End Function

    <Fact>
    Public Sub StartUpCheckOffOpensTheMainWindowWithoutTheNetwork()
        ' Only the file changes here. The test expects the form to close at once without any
        ' request to the server.
        Common.SaveSetting("StartUpdate", "False")
        Dim Frm As Frm_UpDate = Check(False)
        Assert.True(Frm.IsDisposed)
        Assert.True(MainWindowOpened())
        Assert.Equal(0, Server.Requests)
    End Sub

    <Fact>
    Public Sub TickingTheBoxIsSavedAndReadBack()
        ' The box means "don't remind", so it shows the opposite of StartUpdate: False here gives
        ' a ticked box. Each change is saved at once, and ReadInitValue reads it back.
        Common.StartUpdate = False
        Dim Frm As Frm_UpDate = Check(True)
        Assert.True(Frm.CheckBox1.Checked)
        Frm.CheckBox1.Checked = False
        Common.ReadInitValue()
        Assert.True(Common.StartUpdate)
        Frm.CheckBox1.Checked = True
        ' The field is reset to True so that the following False can only have come from the file.
        Common.StartUpdate = True
        Common.ReadInitValue()
        Assert.False(Common.StartUpdate)
    End Sub

    <Fact>
    Public Sub StartUpCheckOffersTheNewerVersion()
        ' Twelve version sections, V1.0.1 to V1.0.12, each with a time attribute and one note.
        Server.Files("/update.xml") = "<Controller><VersionNumber>V1.0.0.1</VersionNumber><English>" &
            String.Concat(Enumerable.Range(1, 12).Select(Function(i) "<V1.0." & i & " time=""2026-" & i & """><Note>N" & i & "</Note></V1.0." & i & ">")) &
            "</English></Controller>"
        Dim Frm As Frm_UpDate = Check(False)
        Assert.False(Frm.IsDisposed)
        Assert.Equal(Newer, Frm.Label1.Text)
        ' Only ten of the twelve versions become nodes.
        Assert.Equal(10, Frm.TreeView1.Nodes.Count)
        ' A node's text is the version, two spaces, then its time.
        Assert.Equal("V1.0.1  2026-1", Frm.TreeView1.Nodes(0).Text)
        Assert.Equal("N1", Frm.TreeView1.Nodes(0).Nodes(0).Text)
        ' Only the first version is expanded.
        Assert.True(Frm.TreeView1.Nodes(0).IsExpanded)
        Assert.False(Frm.TreeView1.Nodes(1).IsExpanded)

        ' Button2 ("Later") closes the check and opens the main window.
        Frm.Button2.PerformClick()
        Assert.True(Frm.IsDisposed)
        Assert.True(MainWindowOpened())
    End Sub

    <Theory>
    <InlineData("latest")>
    <InlineData("request failing")>
    <InlineData("missing")>
    <InlineData("not XML")>
    Public Sub StartUpCheckWithNothingToOfferOpensTheMainWindow(ByVal Outcome As String)
        ' On a start-up check these outcomes close the form quietly and open the main window, with
        ' no message left to read.
        Serve(Outcome)
        Dim Frm As Frm_UpDate = Check(False)
        Assert.True(Frm.IsDisposed)
        Assert.True(MainWindowOpened())
    End Sub

    <Theory>
    <InlineData("newer", Newer, True)>
    <InlineData("latest", "Current Version:V1.0.0.0" & vbCrLf & "Your test software is the latest version!", False)>
    <InlineData("server version malformed", "The version is wrong,inform the manufacturer  please!", False)>
    <InlineData("request failing", "Network check failed!", False)>
    <InlineData("missing", "The test software of this controller model is not uploaded yet!", False)>
    <InlineData("not XML", "File error, please contact the manufacturer!", False)>
    <InlineData("no language section", Newer, True)>
    <InlineData("no answer", "Network connection timed out!", False)>
    Public Sub CheckFromTheMainWindowShowsEachOutcome(ByVal Outcome As String, ByVal Shown As String, ByVal CanUpgrade As Boolean)
        ' From the main window every outcome stays on screen in Label1. Upgrade is enabled only
        ' when something newer is offered, and no second main window opens.
        Serve(Outcome)
        Dim Frm As Frm_UpDate = Check(True)
        Assert.Equal(Shown, Frm.Label1.Text)
        Assert.Equal(CanUpgrade, Frm.Button1.Enabled)
        Assert.False(MainWindowOpened())
    End Sub

    <Fact>
    Public Sub ChkVersionTypeRules()
        Dim Frm As New Frm_UpDate
        Assert.Equal(0, Frm.ChkVersionType("1.0.0.0", "v1.0.0.1"))
        Assert.Equal(0, Frm.ChkVersionType("V1.9.9.9", "2.0.0.0"))
        Assert.Equal(1, Frm.ChkVersionType("2.0.0.0", "V1.9.9.9"))
        Assert.Equal(1, Frm.ChkVersionType("v1.0.0.1", "V1.0.0.1"))
        Assert.Equal(2, Frm.ChkVersionType("1.0.0", "1.0.0.1"))
        Assert.Equal(3, Frm.ChkVersionType("1.0.0.0", "1.0.0.10"))
    End Sub

    <Theory>
    <InlineData("Chinese", "升级", "暂不升级", "以后不再提醒", "检测更新", "新增在线检测更新。", "网络连接超时！")>
    <InlineData("Taiwanese", "升級", "暫不升級", "以後不再提醒", "檢測更新", "新增在線檢測更新。", "網絡連接超時！")>
    <InlineData("English", "Upgrade", "Later", "Don't remind anymore.", "Check for Updates", "Added the online update check.", "Network connection timed out!")>
    Public Sub TextsAndNotesFollowTheLanguage(ByVal Language As String, ByVal Upgrade As String, ByVal Later As String,
                                              ByVal DontRemind As String, ByVal Title As String, ByVal FirstNote As String, ByVal TimedOut As String)
        ' Only the file changes here, yet Common.Info is expected to follow the new language
        ' afterwards, so the form's start-up must reload the settings.
        Common.SaveSetting("Language", Language)
        Dim Frm As Frm_UpDate = Check(False)
        Assert.Equal(Upgrade, Frm.Button1.Text)
        Assert.Equal(Later, Frm.Button2.Text)
        Assert.Equal(DontRemind, Frm.CheckBox1.Text)
        Assert.Equal(Title, Frm.Text)
        ' This is the first note of the first version node in the served file, in the chosen
        ' language.
        Assert.Equal(FirstNote, Frm.TreeView1.Nodes(0).Nodes(0).Text)
        Assert.Equal(TimedOut, Common.Info(ParaSet.info_Text.网络连接超时))
    End Sub
End Class
