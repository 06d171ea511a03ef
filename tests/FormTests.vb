' Runs frmMain as the program does, from the folder of this exe, which stubs/build fills with the stand-ins.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' xUnit builds a new instance for each test, so the constructor and Dispose run around every test;
''' parallel runs are disabled because the tests share the working folder, the default proxy and the
''' installed exe.
''' </summary>
Public Class FormTests
    Implements IDisposable
    Private ReadOnly installed As String = Path.Combine(Application.StartupPath, "brisavex.exe")
    ''' <summary>
    ''' Holds the installed exe as it was before the test, so Dispose can undo an upgrade that
    ''' overwrote it.
    ''' </summary>
    Private ReadOnly installedBytes() As Byte
    Private ReadOnly site As Process

    Public Sub New()
        ' Relative paths used below, such as standin.log, site, Update and extra.txt, resolve
        ' against the program's folder.
        Environment.CurrentDirectory = Application.StartupPath
        installedBytes = File.ReadAllBytes(installed)
        ' Clears the log so StandInLog shows only the launches made by this test.
        File.Delete("standin.log")
        Dim port As Integer = FreePort()
        site = Process.Start(New ProcessStartInfo("mono", "updatesite.exe " & port & " site") With {.UseShellExecute = False})
        ' Every WebRequest in this process now goes through the local site as its proxy, so the
        ' site answers whatever host the form asks for and routes only by path.
        WebRequest.DefaultWebProxy = New WebProxy("127.0.0.1", port)
        ' Blocks until the site process accepts a TCP connection, because it needs time to start
        ' listening.
        WaitFor(Function() SiteAnswers(port))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        site.Kill()
        File.WriteAllBytes(installed, installedBytes)
    End Sub

    ' A port on this machine that nothing listens on.
    Private Shared Function FreePort() As Integer
        ' Port 0 lets the system pick an unused port; stopping the listener frees it again.
        Dim free As New TcpListener(IPAddress.Loopback, 0)
        free.Start()
        Dim port As Integer = CType(free.LocalEndpoint, IPEndPoint).Port
        free.Stop()
        Return port
    End Function

    Private Shared Function SiteAnswers(ByVal port As Integer) As Boolean
        Try
            Using client As New TcpClient("127.0.0.1", port)
                Return True
            End Using
        Catch ex As SocketException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Polls every 20 ms for up to 30 seconds and throws TimeoutException after that. DoEvents
    ''' pumps the form's messages meanwhile, so its UI-thread handlers keep running during the wait.
    ''' </summary>
    Private Shared Sub WaitFor(ByVal done As Func(Of Boolean))
        Dim deadline As Date = Now.AddSeconds(30)
        While Not done()
            If Now > deadline Then Throw New TimeoutException()
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
    End Sub

    Private Shared Function StandInLog() As String
        Return If(File.Exists("standin.log"), File.ReadAllText("standin.log"), "")
    End Function

    ' Clicks the button and returns the text of the message box that the click shows (Mono's MessageBoxForm keeps it in msgbox_text).
    Private Shared Function MessageOfClick(ByVal button As Button) As String
        Dim message As String = Nothing
        ' A WinForms Timer ticks on the UI thread, and the message box's modal loop keeps pumping
        ' messages, so the tick fires while PerformClick is blocked inside the box. Closing the
        ' box lets PerformClick return. If the click shows no box, message stays Nothing.
        Using closer As New Timer With {.Interval = 100}
            AddHandler closer.Tick, Sub()
                                        ' Any open form other than frmMain is taken to be the
                                        ' message box.
                                        Dim box As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(shown) TypeOf shown IsNot frmMain)
                                        If box Is Nothing Then Return
                                        message = box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box)
                                        box.Close()
                                    End Sub
            closer.Start()
            button.PerformClick()
        End Using
        Return message
    End Function

    Private Shared Function ShowForm() As frmMain
        Dim form As New frmMain()
        form.Show()
        Return form
    End Function

    <Fact>
    Public Sub VersionCheckShowsInstalledAndNewestVersion()
        Using form As frmMain = ShowForm()
            Assert.Equal("1.0.0.1", form.Label_AssemblyVersion.Text)
            Assert.Equal("1.0.0.2", form.Label_NewVersion.Text)
        End Using
    End Sub

    <Fact>
    Public Sub UpgradeSaysSoWhenTheSiteCannotBeReached()
        ' Nothing listens on a fresh free port, so every request made through this proxy fails to
        ' connect.
        WebRequest.DefaultWebProxy = New WebProxy("127.0.0.1", FreePort())
        Using form As frmMain = ShowForm()
            Assert.Equal("服务器无法访问，请稍后再试！", MessageOfClick(form.Button1))
            Assert.Equal("升级", form.Button1.Text)
        End Using
    End Sub

    <Fact>
    Public Sub UpgradeReplacesTheProgramAndLaunchStartsIt()
        Using form As frmMain = ShowForm()
            form.Button1.PerformClick()
            ' The upgrade finishes asynchronously, and its end shows as the button text changing
            ' to 启动程序.
            WaitFor(Function() form.Button1.Text = "启动程序")
            Assert.Equal("1.0.0.2", FileVersionInfo.GetVersionInfo(installed).FileVersion)
            Assert.Equal("1.0.0.2", form.Label_AssemblyVersion.Text)
            Assert.Equal("更新完成！", form.StatusStrip1.Items(0).Text)
            Assert.Equal(100, form.ProgressBar1.Value)

            form.Button1.PerformClick()
            Assert.True(form.IsDisposed)
            WaitFor(Function() StandInLog().StartsWith("brisavex.exe 1.0.0.2"))
        End Using
    End Sub

    <Fact>
    Public Sub UpgradeFailsWhenTheSiteLacksAListedFile()
        Dim served As String = Path.Combine("site", "brisavex.exe")
        Using form As frmMain = ShowForm()
            ' The file is moved only after the form has shown, because the version check on show
            ' needs the site's brisavex.exe; a later request for that file gets a 404.
            File.Move(served, served & ".away")
            Try
                form.Button1.PerformClick()
                WaitFor(Function() form.StatusStrip1.Items(0).Text = "下载更新失败，请稍后再试！")
            Finally
                ' Puts the file back even if the wait times out, so later tests still find it on
                ' the site.
                File.Move(served & ".away", served)
            End Try
            Assert.Equal("1.0.0.1", FileVersionInfo.GetVersionInfo(installed).FileVersion)
            Assert.Equal("升级", form.Button1.Text)
        End Using
    End Sub

    <Fact>
    Public Sub UpgradeSaysSoWhenAFileCannotBeSwappedIn()
        Dim served As String = Path.Combine("site", "extra.txt")
        File.WriteAllText(served, "extra")
        ' A folder named extra.txt in the program folder stands in the way of the downloaded file
        ' of the same name.
        Directory.CreateDirectory("extra.txt")
        Try
            Using form As frmMain = ShowForm()
                form.Button1.PerformClick()
                WaitFor(Function() form.Button1.Text = "启动程序")
                Assert.Equal("更新文件失败！", form.StatusStrip1.Items(0).Text)
            End Using
        Finally
            File.Delete(served)
            ' Downloaded files are left in the Update folder.
            File.Delete(Path.Combine("Update", "extra.txt"))
            Directory.Delete("extra.txt")
        End Try
    End Sub

    <Fact>
    Public Sub ExitClosesTheForm()
        Using form As frmMain = ShowForm()
            form.Button2.PerformClick()
            Assert.True(form.IsDisposed)
        End Using
    End Sub

    <Fact>
    Public Sub WebsiteLinkOpensTheSiteInTheBrowser()
        Using form As frmMain = ShowForm()
            ' OnLinkClicked is protected, so it is invoked through reflection to raise LinkClicked
            ' as a real click would.
            Dim onLinkClicked = GetType(LinkLabel).GetMethod("OnLinkClicked", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            onLinkClicked.Invoke(form.LinkLabel1, {New LinkLabelLinkClickedEventArgs(form.LinkLabel1.Links(0))})
            WaitFor(Function() StandInLog().StartsWith("IEXPLORE.EXE 1.0.0.1 http://www.brisavex.com"))
        End Using
    End Sub
End Class
