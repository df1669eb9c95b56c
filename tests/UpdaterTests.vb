' The updater's jobs, each through form1 as the program joins it; one class, so they run one at a time
' (the update tests change the working folder).
Public Class UpdaterTests

    ' Answers every HTTP request on 127.0.0.1:port with body, as a site or as a proxy would, until stopped.
    ' Given the site's certificate, it serves only requests tunnelled to www.toolsite.example:443, over TLS.
    Private Shared Function Serve(body As Byte(), ByRef port As Integer, Optional site As X509Certificate2 = Nothing) As Sockets.TcpListener
        ' Port 0 lets the system pick a free port; the line after reads it back so the caller gets
        ' it through the ByRef parameter.
        Dim listener As New Sockets.TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        port = CType(listener.LocalEndpoint, IPEndPoint).Port
        Dim serving As New Threading.Thread(
            Sub()
                ' Any exception ends serving without a trace. This includes the one
                ' AcceptTcpClient throws once the caller calls listener.Stop, which is how serving
                ' is meant to end, and also a failed TLS handshake.
                Try
                    Do
                        Using client = listener.AcceptTcpClient()
                            Dim stream As Stream = client.GetStream()
                            Dim request As New StreamReader(stream)
                            Dim tunnel = request.ReadLine().StartsWith("CONNECT www.toolsite.example:443 ")
                            ' Skips the headers up to the blank line. In VB a Nothing string
                            ' compares equal to "", so the loop also stops at the end of the
                            ' stream.
                            While request.ReadLine() <> ""
                            End While
                            If site IsNot Nothing Then
                                ' With a certificate, a request that is not a tunnel gets no
                                ' reply: Continue Do leaves the Using block, which closes the
                                ' connection.
                                If Not tunnel Then Continue Do
                                ' The proxy's answer to CONNECT; from here on the bytes on the
                                ' connection are the client's TLS.
                                Dim established = Text.Encoding.ASCII.GetBytes("HTTP/1.0 200 Connection established" & vbCrLf & vbCrLf)
                                stream.Write(established, 0, established.Length)
                                Dim tls As New Security.SslStream(stream)
                                tls.AuthenticateAsServer(site)
                                stream = tls
                                ' A new reader is needed because the first one reads the raw
                                ' socket, under the TLS layer.
                                request = New StreamReader(stream)
                                While request.ReadLine() <> ""
                                End While
                            End If
                            ' Content-Length tells the client where the body ends; for "version
                            ' 2.1" it is 11.
                            Dim head = Text.Encoding.ASCII.GetBytes("HTTP/1.0 200 OK" & vbCrLf & "Content-Length: " & body.Length & vbCrLf & vbCrLf)
                            stream.Write(head, 0, head.Length)
                            stream.Write(body, 0, body.Length)
                        End Using
                    Loop
                Catch
                End Try
            End Sub)
        ' A background thread does not keep the test process alive if the listener is never
        ' stopped.
        serving.IsBackground = True
        serving.Start()
        Return listener
    End Function

    <Fact>
    Public Sub StartOpensTheUpdateWindowAndKeepsRunning()
        Dim exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "gengxin.exe")
        Using updater = Process.Start(New ProcessStartInfo("mono", """" & exe & """") With {.UseShellExecute = False})
            Try
                ' WaitForExit(5000) returns False when the updater is still running after five
                ' seconds, which is what passes.
                Assert.False(updater.WaitForExit(5000), "the updater ended at once")
            Finally
                ' Kills the updater in Finally, so its window never outlives the test, whichever
                ' way the assertion went.
                If Not updater.HasExited Then updater.Kill()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub LobdotcnBReadsTheTextAtAnAddressOrSaysError()
        Dim port As Integer
        Dim listener = Serve(Text.Encoding.UTF8.GetBytes("version 2.1"), port)
        Try
            Using form As New gengxin.form1()
                Assert.Equal("version 2.1", form.lobdotcnB("http://127.0.0.1:" & port & "/ver.txt"))
                ' Once stopped, nothing listens on the port, so the same address fails and
                ' lobdotcnB must answer "错误" rather than throw.
                listener.Stop()
                Assert.Equal("错误", form.lobdotcnB("http://127.0.0.1:" & port & "/ver.txt"))
            End Using
        Finally
            ' Stops again so the listener also ends when the first assertion fails.
            listener.Stop()
        End Try
    End Sub

    Private Shared ReadOnly NewVersion As Byte() = Text.Encoding.ASCII.GetBytes("new version of the program")

    ' The name of the program being updated, from the form's title 【name】.
    Private Shared Function UpdatedProgram(form As Form) As String
        ' Splitting on both brackets turns "X【abc】" into {"X", "abc", ""}, so index 1 is the name;
        ' a title without 【 throws.
        Return form.Text.Split("【"c, "】"c)(1)
    End Function

    ' A new self-signed certificate for www.toolsite.example, with its key, made by openssl.
    Private Shared Function SiteCertificate() As X509Certificate2
        ' Each call uses its own random folder, so the key files of one call never meet another's.
        Dim folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
        Using openssl = Process.Start(New ProcessStartInfo("bash", "-c ""openssl req -x509 -newkey rsa:2048 -nodes -subj /CN=www.toolsite.example -days 1 -keyout key.pem -out site.pem" &
                " && openssl pkcs12 -export -in site.pem -inkey key.pem -out site.pfx -passout pass: -certpbe PBE-SHA1-3DES -keypbe PBE-SHA1-3DES -macalg SHA1""") With {
                .WorkingDirectory = folder, .UseShellExecute = False})
            ' The exit code is not checked, so an openssl failure only shows when site.pfx is
            ' loaded below with the same empty password.
            openssl.WaitForExit()
        End Using
        Return New X509Certificate2(Path.Combine(folder, "site.pfx"), "")
    End Function

    ' Clicks "开始更新" on a new form1 working in a new temp folder, with a local proxy serving newVersion as
    ' https://www.toolsite.example would (nothing answers when it is Nothing), and pumps messages until the
    ' updater closes itself or reports a failed download. When it closed, checks that the folder holds exactly
    ' that version. Returns the form's log, each text it showed.
    Private Shared Function RunUpdate(newVersion As Byte(), Optional beforeClick As Action(Of String) = Nothing) As String
        Dim folder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(folder)
        Dim site = SiteCertificate()
        ' The updater writes into the working folder, so the downloaded file lands in this fresh
        ' folder.
        Environment.CurrentDirectory = folder
        Dim port As Integer
        Dim proxy = Serve(newVersion, port, site)
        ' With the listener stopped, connections to the port are refused, so the download fails
        ' while the proxy setting still names that port.
        If newVersion Is Nothing Then proxy.Stop()
        Dim savedProxy = WebRequest.DefaultWebProxy
        WebRequest.DefaultWebProxy = New WebProxy("http://127.0.0.1:" & port)
        ' Accepts the self-signed certificate only when its hash matches the one just made,
        ' whatever errors the chain reports.
        ServicePointManager.ServerCertificateValidationCallback = Function(request, certificate, chain, errors) certificate.GetCertHashString() = site.GetCertHashString()
        Dim log As New Text.StringBuilder()
        Try
            Dim form As New gengxin.form1()
            Dim textBox = form.Controls.Find("TextBox1", True)(0)
            AddHandler textBox.TextChanged, Sub() log.AppendLine(textBox.Text)
            form.Show()
            ' Runs before the click, so the caller can start a process under the updated program's
            ' name.
            If beforeClick IsNot Nothing Then beforeClick(UpdatedProgram(form))
            CType(form.Controls.Find("Button2", True)(0), Button).PerformClick()
            Dim watch = Stopwatch.StartNew()
            ' Application.DoEvents lets the form's handlers run on this thread. The loop stops
            ' when the form has closed itself, when the failure text appears, or after 30 seconds.
            While Not form.IsDisposed AndAlso Not log.ToString().Contains("下载错误") AndAlso watch.ElapsedMilliseconds < 30000
                Application.DoEvents()
                Threading.Thread.Sleep(20)
            End While
            ' On failure the form stays open and there is no file to check; Finally still restores
            ' the settings on this Return.
            If newVersion Is Nothing Then
                form.Dispose()
                Return log.ToString()
            End If
            Assert.True(form.IsDisposed, "the updater did not close: " & log.ToString())
        Finally
            ' Restores the process-wide proxy and certificate callback, so later tests do not go
            ' through a stopped proxy.
            WebRequest.DefaultWebProxy = savedProxy
            ServicePointManager.ServerCertificateValidationCallback = Nothing
            proxy.Stop()
        End Try
        ' Single throws unless the folder holds exactly one file, and its bytes must equal
        ' newVersion.
        Assert.Equal(newVersion, File.ReadAllBytes(Directory.GetFiles(folder).Single()))
        Return log.ToString()
    End Function

    <Fact>
    Public Sub UpdateDownloadsTheNewVersionOverTlsAndCloses()
        Assert.Contains("下载数据完成..", RunUpdate(NewVersion))
    End Sub

    <Fact>
    Public Sub UpdateSaysSoWhenTheDownloadFails()
        Assert.Contains("下载错误", RunUpdate(Nothing))
    End Sub

    <Fact>
    Public Sub UpdateEndsTheOldProgramFirst()
        ' Four levels up from the test output folder.
        Dim stubs = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../stubs/bin"))
        Dim savedPath = Environment.GetEnvironmentVariable("PATH")
        ' Putting the folder first on PATH (":" as on Unix) makes programs found there win over
        ' the system's programs of the same name.
        Environment.SetEnvironmentVariable("PATH", stubs & ":" & savedPath)
        Dim oldProgram As Process = Nothing
        Try
            RunUpdate(NewVersion,
                Sub(name)
                    Dim copy = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName(), name & ".exe")
                    Directory.CreateDirectory(Path.GetDirectoryName(copy))
                    ' A copy of /bin/sleep run with "600" keeps running for ten minutes under the
                    ' program's name, so it has ended only if the updater ended it.
                    File.Copy("/bin/sleep", copy)
                    oldProgram = Process.Start(New ProcessStartInfo(copy, "600") With {.UseShellExecute = False})
                End Sub)
            Assert.True(oldProgram.HasExited, "the old program is still running")
        Finally
            Environment.SetEnvironmentVariable("PATH", savedPath)
            ' If the updater did not end it, it is killed here so it does not outlive the test.
            If oldProgram IsNot Nothing AndAlso Not oldProgram.HasExited Then oldProgram.Kill()
        End Try
    End Sub
End Class
