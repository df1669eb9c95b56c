Imports System.Net
Imports System.IO
Public Class form1
    ''' <summary>
    ''' Byte count seen at the previous Timer1 tick, so the difference from ReceiveBytes is what
    ''' arrived during one tick interval.
    ''' </summary>
    Dim LastReceiveBytes As Long
    ''' <summary>
    ''' ReceiveBytes, TotalBytes and Progress are written by the download progress handler and only
    ''' read by Timer1, which turns them into the status label.
    ''' </summary>
    Dim ReceiveBytes As Long
    Dim TotalBytes As Long = 0
    Dim Progress As Integer
    Dim bian As Integer = 0

    ''' <summary>
    ''' Reads the whole response at url as text in the system default encoding; any exception
    ''' returns the fixed error text instead of throwing.
    ''' </summary>
    Public Function lobdotcnB(ByVal url As String)
        Try
            Using WebClientB As New Net.WebClient
                Using obj As New IO.StreamReader(WebClientB.OpenRead(url), System.Text.Encoding.Default)
                    lobdotcnB = obj.ReadToEnd
                    obj.Close()
                End Using
            End Using
        Catch
            Return "错误"
        End Try
    End Function

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ' Size is shown in megabytes and speed in kilobytes per tick, e.g. 5242880 total bytes
        ' shows 5 M, and 51200 bytes since the last tick shows 50.
        labexiazai.Text = "大小:" & Math.Round(TotalBytes / 1024 / 1024, 2) & "M 进度:" & Progress & "% 速度:" & Math.Round((ReceiveBytes - LastReceiveBytes) / 1024, 2) & "kb/s"
        Button2.Enabled = False
        ' Saved so the next tick measures only new bytes.
        LastReceiveBytes = ReceiveBytes
        If Progress > 10 Then
            Button2.Enabled = False
        End If

        If Progress = 100 Then
            Timer1.Enabled = False

        End If
        ' Completion is detected here from the percentage, not from the completed event; Timer2
        ' then relaunches the program after its own interval.
        If Progress = 100 Then

            TextBox1.Text = "下载数据完成.." & vbNewLine & TextBox1.Text
            TextBox1.Text = "3秒后！软件将【更新完成】，谢谢合作！" & vbNewLine & TextBox1.Text
            Timer1.Enabled = False
            Timer2.Enabled = True
        End If
 
    End Sub
    Private Sub myWebclient_DownloadProgressChanged(ByVal sender As Object, ByVal e As System.Net.DownloadProgressChangedEventArgs) Handles myWebclient.DownloadProgressChanged

        ' TotalBytesToReceive is -1 when the server sends no length, so the bar is only updated
        ' once a real size is known.
        If e.TotalBytesToReceive > 0 Then
            ProgressBar1.Maximum = e.TotalBytesToReceive
            ProgressBar1.Value = e.BytesReceived
        End If
        ReceiveBytes = e.BytesReceived
        TotalBytes = e.TotalBytesToReceive
        Progress = e.ProgressPercentage
        ' Restarts Timer1 in case it was switched off, once the download has visibly started.
        If (Progress > 1) Then
            Timer1.Enabled = True
        End If

    End Sub
 
    Private Sub Button2_Click_1(sender As Object, e As EventArgs) Handles Button2.Click
        TextBox1.Text = "启动更新模块开始..."

        ' The running program is killed first because the download overwrites its executable;
        ' xiazai1 checks again and refuses if it is still running.
        If panduanyunxing() = 1 Then
            Shell("cmd.exe /c taskkill /im 草根域名抢注工具.exe /f")

        End If
        ' The download starts on a later Timer4 tick rather than directly in the click handler.
        Timer4.Enabled = True
    End Sub

    Private Sub Timer4_Tick(sender As Object, e As EventArgs) Handles Timer4.Tick
        ' One-shot: disabled at once so the download is started a single time.
        Timer4.Enabled = False

        Try

            TextBox1.Text = "更新前检查开始..." & vbNewLine & TextBox1.Text
            TextBox1.Text = "更新前检查结束..." & vbNewLine & TextBox1.Text

            TextBox1.Text = "开始获取远程数据..." & vbNewLine & TextBox1.Text
            TextBox1.Text = "下载数据开始.." & vbNewLine & TextBox1.Text

            ' The relative file name saves into the current working directory, replacing any
            ' existing copy.
            xiazai1("https://www.toolsite.example/rjht/qiangzhu/qiangzhu.exe", "草根域名抢注工具.exe")

        Catch
            TextBox1.Text = "b获取远程失败，请重启软件，再次测试【一般是您网络速度问题或官网www.toolsite.example打开错误】.."
        End Try
    End Sub
    ''' <summary>
    ''' Declared WithEvents so the Handles clauses bind to whichever instance xiazai1 creates.
    ''' </summary>
    Private WithEvents myWebclient As WebClient

    Private Sub myWebclient_DownloadFileCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs) Handles myWebclient.DownloadFileCompleted
        ' Only failures are reported here; success is handled by Timer1.
        If e.Error IsNot Nothing Then
            TextBox1.Text = "下载错误，请重启软件【再次测试，一般是网络速度问题或官网www.toolsite.example打开错误】.."
        End If
    End Sub

    Private Sub xiazai1(ByVal url As String, ByVal weizhi As String)
        Try
            If panduanyunxing() = 0 Then

                TextBox1.Text = "下载中，请稍等.." & vbNewLine & TextBox1.Text


                myWebclient = New WebClient
                ' Returns immediately; progress arrives through the handlers above.
                myWebclient.DownloadFileAsync(New Uri(url), weizhi)

                Timer1.Enabled = True
            Else
                TextBox1.Text = "更新失败！检测到【草根域名抢注工具.exe】还在运行，请关闭（或者到进程中关闭）后，再重启软件！"
            End If
        Catch
            TextBox1.Text = "下载错误，请重启软件【再次测试，一般是网络速度问题或官网www.toolsite.example打开错误】.."
        End Try
    End Sub

    Public Function panduanyunxing()
        Dim zhuangtai As Integer = 0
        ' GetProcessesByName takes the name without the .exe extension.
        Dim programslist() As Process = Process.GetProcessesByName("草根域名抢注工具")
        If programslist.Length > 0 Then
            zhuangtai = 1
        Else
            zhuangtai = 0
        End If
        ' Returns 1 when at least one matching process runs, otherwise 0.
        panduanyunxing = zhuangtai

    End Function
    Private Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick
        Timer2.Enabled = False

        ' Launches the program only if the downloaded file exists in the current directory.
        If Dir("草根域名抢注工具.exe", FileAttribute.Normal) <> "" Then
            Shell("草根域名抢注工具.exe")
        End If


        TopMost = True
        ' Disposing the form closes the updater window.
        Me.Dispose()
    End Sub
    Private Sub form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.ShowInTaskbar = True
        Me.Show()
        Me.WindowState = FormWindowState.Normal
    End Sub
End Class
