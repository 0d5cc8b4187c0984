Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports Remote_Control_Server_Updater
Imports Xunit

''' <summary>
''' Runs the stand-in update server from stubs/ for the tests.
''' </summary>
Public Class UpdateServerFixture
    Implements IDisposable

    Public ReadOnly Stubs As String = AppDomain.CurrentDomain.BaseDirectory
    Public ReadOnly Port As Integer = FreePort()
    Private ReadOnly server As Process

    Public Sub New()
        ' Walks up from the test binary folder until a parent holds "stubs"; the trailing slash is
        ' trimmed first because GetDirectoryName of "/repo/tests/bin/" gives "/repo/tests/bin", so
        ' without the trim the first step would not move up.
        Do Until Directory.Exists(Path.Combine(Stubs, "stubs"))
            Stubs = Path.GetDirectoryName(Stubs.TrimEnd("/"c))
        Loop
        Stubs = Path.Combine(Stubs, "stubs")
        ' Runs the update server under mono, serving the stubs www folder on the chosen port; the
        ' paths are quoted so spaces in them stay one argument.
        Dim start As New ProcessStartInfo("mono", $"""{Stubs}/UpdateServer/bin/Debug/net48/UpdateServer.exe"" {Port} ""{Stubs}/www""")
        start.UseShellExecute = False
        start.RedirectStandardOutput = True
        server = Process.Start(start)
        ' The server prints its first line only after its listener has started, so waiting for
        ' that line means requests sent after the constructor are accepted.
        server.StandardOutput.ReadLine()
    End Sub

    ''' <summary>
    ''' Binding port 0 lets the system pick an unused port; the listener is stopped at once so the
    ''' port is released for the caller.
    ''' </summary>
    Public Shared Function FreePort() As Integer
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        FreePort = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The server loops forever, so it has to be killed.
        server.Kill()
    End Sub
End Class

''' <summary>
''' xUnit builds this class anew for each test, so the constructor gives every test its own proxy
''' and install folder, while the fixture's server is shared.
''' </summary>
Public Class UpdaterTests
    Implements IClassFixture(Of UpdateServerFixture), IDisposable

    Private ReadOnly served As String
    Private ReadOnly installed As String
    Private updater As Thread
    Private form As Form_Main

    Public Sub New(fixture As UpdateServerFixture)
        ' Sends every WebRequest through the local server, which answers by URL path alone.
        WebRequest.DefaultWebProxy = New WebProxy("http://127.0.0.1:" & fixture.Port)
        served = Path.Combine(fixture.Stubs, "www", "files", "server")
        Dim appData = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        ' A fresh random config folder per test; the expected install path is seeded with "old
        ' server" text so a test can tell whether it was replaced.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", appData)
        installed = Path.Combine(appData, "Remote Control Server", "Remote Control Server.exe")
        Directory.CreateDirectory(Path.GetDirectoryName(installed))
        File.WriteAllText(installed, "old server")
    End Sub

    ''' <summary>
    ''' Starts the updater as the program does, and waits until its update check is shown.
    ''' </summary>
    Private Sub StartUpdater()
        updater = New Thread(AddressOf Form_Main.Main)
        ' Windows Forms needs a single-threaded apartment on the thread that runs the form.
        updater.SetApartmentState(ApartmentState.STA)
        updater.Start()
        WaitFor(Function() Application.OpenForms.OfType(Of Form_Main).Any())
        form = Application.OpenForms.OfType(Of Form_Main).First()
        ' The changelog line is treated as the sign that the update check has finished and filled
        ' the log label.
        WaitFor(Function() LogText().Contains("Changelog: "))
    End Sub

    Private Function LogText() As String
        ' The controls belong to the updater thread, so they are read through Invoke on that
        ' thread.
        Return CStr(form.Invoke(New Func(Of String)(Function() form.Controls("Label_log").Text)))
    End Function

    Private Sub ClickUpdateLabel()
        ' Label has no PerformClick, so the protected OnClick is called by reflection.
        Dim onClick = GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance)
        form.Invoke(New Action(Sub() onClick.Invoke(form.Controls("Label_Update"), {EventArgs.Empty})))
    End Sub

    Private Shared Sub WaitFor(condition As Func(Of Boolean))
        Dim deadline = Date.Now.AddSeconds(30)
        Do Until condition()
            ' Fails the test once 30 seconds pass, polling every 100 ms.
            Assert.True(Date.Now < deadline, "timed out")
            Thread.Sleep(100)
        Loop
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If updater IsNot Nothing AndAlso updater.IsAlive Then
            ' Closing the form on its own thread lets Main return, so Join can end the thread.
            form.Invoke(New Action(AddressOf form.Close))
            updater.Join()
        End If
    End Sub

    <Fact>
    Public Sub UpdateCheckShowsTheServedVersion()
        StartUpdater()
        Assert.Equal("Latest version: 2.4.0" & vbCrLf & "Release date: 2026-12-01" & vbCrLf &
                     "Changelog: Faster screen sharing. Fixed reconnects." & vbCrLf, LogText())
    End Sub

    <Fact>
    Public Sub DownloadButtonInstallsAndStartsTheStableBuildAndCloses()
        StartUpdater()
        form.Invoke(New Action(AddressOf DirectCast(form.Controls("btn_download"), Button).PerformClick))
        ' The thread ends only when the form closes.
        Assert.True(updater.Join(30000))
        Assert.Equal(File.ReadAllBytes(Path.Combine(served, "RemoteControlServer.exe")), File.ReadAllBytes(installed))
        Dim started = Path.ChangeExtension(installed, "log")
        ' The log is written by the installed program when it starts, beside the installed file.
        WaitFor(Function() File.Exists(started))
        Assert.Contains("stable build", File.ReadAllText(started))
    End Sub

    <Fact>
    Public Sub FifthClickOnUpdateInstallsTheBetaBuild()
        StartUpdater()
        ' Four clicks leave the download button enabled and the installed file untouched.
        For i = 1 To 4
            ClickUpdateLabel()
        Next
        Assert.True(CBool(form.Invoke(New Func(Of Boolean)(Function() form.Controls("btn_download").Enabled))))
        Assert.Equal("old server", File.ReadAllText(installed))
        ClickUpdateLabel()
        Assert.True(updater.Join(30000))
        Assert.Equal(File.ReadAllBytes(Path.Combine(served, "RemoteControlServerBeta.exe")), File.ReadAllBytes(installed))
    End Sub

    <Fact>
    Public Sub GetValueGivesTheTagTextOrEmpty()
        Dim source = File.ReadAllText(Path.Combine(served, "update.xml"))
        Using form As New Form_Main
            Assert.Equal("2026-12-01", form.getValue("releasedate", source))
            Assert.Equal("", form.getValue("downloadurl", source))
        End Using
    End Sub

    <Fact>
    Public Sub WithoutUpdateServerValuesAreEmptyAndDownloadShowsTheErrorDialogAndKeepsTheServer()
        ' Nothing listens on this fresh port, so every request through the proxy fails.
        WebRequest.DefaultWebProxy = New WebProxy("http://127.0.0.1:" & UpdateServerFixture.FreePort())
        StartUpdater()
        Dim shown = LogText()
        Assert.StartsWith("Checking for updates failed: ", shown)
        Assert.EndsWith(vbCrLf & "Latest version: " & vbCrLf & "Release date: " & vbCrLf & "Changelog: " & vbCrLf, shown)
        Assert.Equal("", form.getWebRequest(Form_Main.url_update))
        form.Invoke(New Action(AddressOf DirectCast(form.Controls("btn_download"), Button).PerformClick))
        ' The error dialog is the open form that is not the main form.
        WaitFor(Function() form.dialogActive)
        Dim dialog = Application.OpenForms.Cast(Of Form).First(Function(f) f IsNot form)
        Assert.Equal("Error", dialog.Text)
        dialog.Invoke(New Action(AddressOf dialog.Close))
        WaitFor(Function() Not form.dialogActive)
        Assert.Equal("old server", File.ReadAllText(installed))
        Assert.True(updater.IsAlive)
    End Sub
End Class
