Imports System.Net
Imports System.IO
Imports System.Threading.Thread
Public Class frmMain
    ''' <summary>
    ''' Holds the reason for the last failed download. DownLoadFile clears it at the start of each
    ''' call. Nothing in this form displays it.
    ''' </summary>
    Private ErrStr As String = ""
    ''' <summary>
    ''' Scratch text shared by the download and update steps. It is rebuilt before each BeginInvoke
    ''' that passes it to a label or the status strip.
    ''' </summary>
    Private LabelMemoText As String = ""
    ''' <summary>
    ''' Worker thread created by Button1_Click to run UpdateSoft, so the form stays responsive while
    ''' files download.
    ''' </summary>
    Private t As System.Threading.Thread
    ''' <summary>
    ''' UpdateSoft sets this just before each DownLoadFile call, so the speed shown on the status
    ''' strip is measured per file.
    ''' </summary>
    Private DownLoadTime As Date
    Private AssemblyVersion As String = ""
    ''' <summary>
    ''' First line of the server's update list. It stays empty if the check at load failed, and
    ''' Button1_Click treats empty as "server unreachable".
    ''' </summary>
    Private NewVersion As String = ""
    '线程 StatusStrip1 事件
    Private Sub SetStatusText(ByVal sender As Object, _
   ByVal e As EventArgs)
        ' These handlers run on the UI thread through BeginInvoke from the worker thread. The
        ' value to show arrives in sender, so only its ToString is used.
        Me.StatusStrip1.Items(0).Text = sender.ToString()
    End Sub
    '线程 Label_AssemblyVersion 事件
    Private Sub SetLabel_AssemblyVersionText(ByVal sender As Object, _
   ByVal e As EventArgs)
        Me.Label_AssemblyVersion.Text = sender.ToString()
    End Sub
    '线程 Label_Message 事件
    Private Sub SetMessageText(ByVal sender As Object, _
  ByVal e As EventArgs)
        Me.Label_Message.Text = sender.ToString()
    End Sub
    '线程 ProgressBar 事件
    Private Sub SetProgressBar(ByVal sender As Object, _
   ByVal e As EventArgs)
        ' Receives the percentage as a string already rounded to a whole number by FormatNumber,
        ' for example "25". CInt can therefore parse it.
        Me.ProgressBar1.Value = CInt(sender.ToString())
    End Sub
    '线程 Button1 设置为可选
    Private Sub Set_Button1_Enable(ByVal sender As Object, _
   ByVal e As EventArgs)
        ' Changing the caption is what makes the next Button1_Click launch the program instead of
        ' starting another update.
        Me.Button1.Text = "启动程序"
        Me.Button1.Enabled = True
    End Sub
    '线程 Button1 设置为不可选
    Private Sub Set_Button1_Disable(ByVal sender As Object, _
 ByVal e As EventArgs)
        Me.Button1.Enabled = False
    End Sub
    Public Function DownLoadFile(ByVal DownLoadUrl As String, ByVal Filename As String) As Boolean
        ' Streams DownLoadUrl into Filename in 1024-byte chunks and reports progress and speed to
        ' the UI as it goes. Returns False on any exception, an unknown or zero length, or a
        ' stalled transfer.
        Dim oRequest As HttpWebRequest = WebRequest.Create(DownLoadUrl)
        Dim oResponse As HttpWebResponse = Nothing
        Dim rv As Boolean = True        '默认返回成功
        ' Start of this call. The slow-speed check averages over the whole time since here, not
        ' over a sliding window.
        Dim pre As DateTime = Now
        Dim preD As Long = 0
        Dim bytesPerSecond As Long = 0
        Dim iFileSize As Long = 0
        ErrStr = ""
        '1. 取文件名
        LabelMemoText = "正在下载" & Path.GetFileName(Filename)
        Me.Label_Message.BeginInvoke(New System.EventHandler(AddressOf SetMessageText), LabelMemoText, EventArgs.Empty)

        Dim fs As FileStream = Nothing     '声明类
        Dim buf() As Byte
        Dim s As Stream
        Dim size As Integer
        Try
            oResponse = oRequest.GetResponse()
            '2.打开
            fs = New FileStream(Filename, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.ReadWrite)
            iFileSize = oResponse.ContentLength
            ' ContentLength is -1 when the server sends no length. Both that and zero count as
            ' failure here, because the progress percentage needs a positive total.
            If iFileSize > 0 Then
                ReDim buf(1023)
                '3.写文件
                '*****************************************************************
                s = oResponse.GetResponseStream
                '下载过程
                '  *****************************************************************
                While True
                    size = s.Read(buf, 0, buf.Length)
                    If size > 0 Then
                        preD = preD + size
                        '>30秒
                        If Now.Subtract(pre).TotalSeconds > 30 Then
                            bytesPerSecond = preD / Now.Subtract(pre).TotalSeconds
                            '速度小于1k
                            If bytesPerSecond < 1024 Then
                                rv = False
                                ErrStr = "下载速度小于1KB "
                                Exit While
                            End If
                        End If
                        fs.Write(buf, 0, size)
                        ' DateDiff truncates to whole seconds. During the first second iSeconds is
                        ' 0, so the speed is left out rather than dividing by zero.
                        Dim iSeconds As Integer = DateDiff(DateInterval.Second, DownLoadTime, Now)    '用Integer取整 （单位：秒）
                        Dim kbPerSecond As Decimal = 0
                        Dim stext As String = ""
                        If iSeconds > 0 Then
                            kbPerSecond = (preD / iSeconds / 1024)        '速度（K/秒） 
                            stext = FormatNumber(kbPerSecond, 2) & "K/秒"
                        End If

                        ' Shows bytes so far against the total, plus the total in megabytes. For
                        ' example, 3145728 bytes shows as 3.00M.
                        Me.LabelMemoText = preD & "/" & iFileSize & "字节(" & FormatNumber(iFileSize / 1024 / 1024, 2) & "M" & ")"
                        If stext <> "" Then
                            Me.LabelMemoText = Me.LabelMemoText & " 下载速度：" & stext
                        End If
                        Me.StatusStrip1.BeginInvoke(New System.EventHandler(AddressOf SetStatusText), LabelMemoText, EventArgs.Empty)
                        ' For example, 512 of 2048 bytes gives preD / iFileSize * 100 = 25, sent
                        ' as "25".
                        Me.ProgressBar1.BeginInvoke(New System.EventHandler(AddressOf SetProgressBar), FormatNumber(preD / iFileSize * 100, 0), EventArgs.Empty)
                    Else
                        Exit While
                    End If
                End While
            Else
                ErrStr = "服务器无法访问，请稍后再试！"
                rv = False
            End If

            fs.Close()
        Catch ex As Exception
            ErrStr = ex.ToString()
            ErrStr = "服务器无法访问，请稍后再试！"
            rv = False
        Finally
            If fs IsNot Nothing Then fs.Close()
            If oResponse IsNot Nothing Then oResponse.Close()
        End Try
        If rv = True Then '下载成功
            LabelMemoText = Path.GetFileName(Filename) & "下载完成"
            Me.StatusStrip1.BeginInvoke(New System.EventHandler(AddressOf SetStatusText), LabelMemoText, EventArgs.Empty)
            Me.Label_Message.BeginInvoke(New System.EventHandler(AddressOf SetMessageText), LabelMemoText, EventArgs.Empty)
        Else
            LabelMemoText = Path.GetFileName(Filename) & "下载失败"
            Me.StatusStrip1.BeginInvoke(New System.EventHandler(AddressOf SetStatusText), LabelMemoText, EventArgs.Empty)
        End If
        Return rv
    End Function
    Dim UpdateList() As String
    ''' <summary>
    ''' Both paths are made absolute, so ".." segments are resolved. The base gets a trailing
    ''' separator so that "C:\App\Update2\x" does not count as inside "C:\App\Update". Paths that
    ''' cannot be resolved return False.
    ''' </summary>
    Private Function IsInsideFolder(ByVal baseFolder As String, ByVal candidate As String) As Boolean
        Try
            Dim basePath As String = Path.GetFullPath(baseFolder)
            If Not basePath.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
                basePath &= Path.DirectorySeparatorChar
            End If
            Dim fullPath As String = Path.GetFullPath(candidate)
            Return fullPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Runs on the worker thread. Update-list entries from index 1 onward are "remote,local" pairs.
    ''' All of them are downloaded into the Update subfolder first, and the program files are
    ''' replaced only if every download succeeded. With a one-line list the loop does not run and
    ''' downOK stays False.
    ''' </summary>
    Public Sub UpdateSoft()
        Me.Button1.BeginInvoke(New System.EventHandler(AddressOf Set_Button1_Disable), "", EventArgs.Empty)
        Dim url As String = ""   '下载;url地址
        Dim updateFolder As String = Application.StartupPath & "\Update\"

        Dim updatefile As String = ""
        If Not (Directory.Exists(updateFolder)) Then
            My.Computer.FileSystem.CreateDirectory(updateFolder)
        End If

        Dim downOK As Boolean = False
        Dim i As Integer

        For i = 1 To UBound(UpdateList)
            Dim updatestr() As String = Split(UpdateList(i), ",")

            url = "http://www.brisavex.com/Update/UpdateFile/" & updatestr(0)
            updatefile = updateFolder & updatestr(1)

            ' A local name that resolves outside the Update folder stops the whole download phase,
            ' as if the download had failed.
            If Not IsInsideFolder(updateFolder, updatefile) Then
                downOK = False
                LabelMemoText = "下载更新失败，请稍后再试！"
                Me.StatusStrip1.BeginInvoke(New System.EventHandler(AddressOf SetStatusText), LabelMemoText, EventArgs.Empty)
                Exit For
            End If

            ' The download opens its file with OpenOrCreate, which does not truncate. A leftover
            ' longer file would otherwise keep stale trailing bytes.
            If File.Exists(updatefile) Then
                File.Delete(updatefile)
            End If

            DownLoadTime = Now     '下载速度算法
            downOK = DownLoadFile(url, updatefile)
            If downOK = False Then
                LabelMemoText = "下载更新失败，请稍后再试！"
                Me.StatusStrip1.BeginInvoke(New System.EventHandler(AddressOf SetStatusText), LabelMemoText, EventArgs.Empty)
                Exit For
            End If
        Next i
        If downOK Then '下载成功，替换文件
            LabelMemoText = "正在更新文件..."
            Me.StatusStrip1.BeginInvoke(New System.EventHandler(AddressOf SetStatusText), LabelMemoText, EventArgs.Empty)
            For i = 1 To UBound(UpdateList)
                Dim updatestr() As String = Split(UpdateList(i), ",")

                Dim updateFilePath = Application.StartupPath & "\" & updatestr(1)
                Dim downloadedFilePath = updateFolder & updatestr(1)
                ' Entries whose paths resolve outside either folder are skipped silently and do
                ' not clear downOK.
                If Not IsInsideFolder(updateFolder, downloadedFilePath) OrElse Not IsInsideFolder(Application.StartupPath, updateFilePath) Then
                    Continue For
                End If
                Try
                    If File.Exists(updateFilePath) Then
                        File.Delete(updateFilePath)
                    End If
                Catch ex As Exception
                    ' If the old file cannot be deleted, for example because it is in use, it is
                    ' renamed aside instead. "a.dll" becomes "a_dll.old1", or "a_dll.old2" if that
                    ' name is taken, and so on.
                    If File.Exists(downloadedFilePath) Then
                        Dim ifile As Integer = 1
                        Dim oldFilePath As String = Application.StartupPath & "\" & Replace(updatestr(1), ".", "_") & ".old"
                        While True
                            If File.Exists(oldFilePath & ifile) Then
                                ifile = ifile + 1
                            Else
                                File.Move(updateFilePath, oldFilePath & ifile)
                                Exit While
                            End If
                        End While
                    End If
                End Try
                Try
                    If File.Exists(downloadedFilePath) Then
                        File.Move(downloadedFilePath, updateFilePath)
                    End If
                Catch ex As Exception
                    ' A failed move marks the update as failed but the loop still goes on with the
                    ' remaining files.
                    downOK = False
                End Try

            Next i
            LabelMemoText = IIf(downOK, "更新完成！", "更新文件失败！")
            Me.StatusStrip1.BeginInvoke(New System.EventHandler(AddressOf SetStatusText), LabelMemoText, EventArgs.Empty)

            ' The version is read again from the main executable so the label reflects whatever
            ' file was just put in place.
            AssemblyVersion = FileVersionInfo.GetVersionInfo(Application.StartupPath + "\brisavex.exe").FileVersion   '获取、更新系统版本号
            Me.Label_AssemblyVersion.BeginInvoke(New System.EventHandler(AddressOf SetLabel_AssemblyVersionText), AssemblyVersion, EventArgs.Empty)
            Me.Button1.BeginInvoke(New System.EventHandler(AddressOf Set_Button1_Enable), "", EventArgs.Empty)   '更新完成，更新按钮设置为可选，启动刚升级的软件

        End If

    End Sub

    ''' <summary>
    ''' Reads the installed executable's version and sends it to the server. The CRLF-separated
    ''' reply fills UpdateList, and its first line is taken as the newest version. Any failure is
    ''' swallowed, leaving NewVersion empty.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '获取本地系统版本号 
        AssemblyVersion = FileVersionInfo.GetVersionInfo(Application.StartupPath + "\brisavex.exe").FileVersion
        Me.Label_AssemblyVersion.Text = AssemblyVersion

        Dim Url As String = ""
        Dim oHttpProcClass As comm.HttpProc
        Dim httpPageText As String = ""
        Try
            Url = "http://www.brisavex.com/Update/Update.aspx?SoftVerson=" & AssemblyVersion
            oHttpProcClass = New comm.HttpProc(Url)
            oHttpProcClass.encoding = System.Text.Encoding.UTF8
            oHttpProcClass.strRefUrl = Url
            httpPageText = oHttpProcClass.Proc()
            If httpPageText <> "" Then
                UpdateList = Split(httpPageText, vbCrLf)

                NewVersion = UpdateList(0)
                Me.Label_NewVersion.Text = NewVersion

            End If
        Catch ex As Exception

        End Try

    End Sub


    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub


    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If Me.Button1.Text <> "启动程序" Then
            ' A plain string comparison: any difference from a non-empty server version starts an
            ' update, even one that is not newer.
            If AssemblyVersion <> NewVersion And NewVersion <> "" Then
                Me.t = New System.Threading.Thread(AddressOf UpdateSoft)
                t.Start()
            ElseIf NewVersion = "" Then
                MsgBox("服务器无法访问，请稍后再试！")
            Else
                MsgBox("您现在已经是最新版本，无需更新！")
            End If
        Else
            ' Reached only after Set_Button1_Enable has set the launch caption, that is, after an
            ' update has finished.
            System.Diagnostics.Process.Start("brisavex.exe", "")
            Me.Close()
        End If
    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        System.Diagnostics.Process.Start("IEXPLORE.EXE", "http://www.brisavex.com")
    End Sub
End Class
