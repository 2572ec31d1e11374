<Collection("stand-in")>
Public Class PriveNiaTests
    Private ReadOnly standIn As StandIn

    Public Sub New(ByVal standIn As StandIn)
        Me.standIn = standIn
    End Sub

    ' A copy of PriveNia's build folder, so that the update's files land in a folder of the test's.
    Private Shared Function UpdaterCopy() As String
        Dim folder As String = StandIn.NewFolder()
        For Each file As String In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory)
            If file.EndsWith(".dll") OrElse Path.GetFileName(file).StartsWith("PriveNia.exe") Then IO.File.Copy(file, Path.Combine(folder, Path.GetFileName(file)))
        Next
        Return folder
    End Function

    ' Runs xdotool on the test's display for at most 20 seconds and gives the first line it printed.
    Private Shared Function XDoTool(ByVal args As String) As String
        Dim start As New ProcessStartInfo("xdotool", args)
        start.UseShellExecute = False
        start.RedirectStandardOutput = True
        start.RedirectStandardError = True
        Using tool As Process = Process.Start(start)
            Dim output As Task(Of String) = tool.StandardOutput.ReadToEndAsync()
            If Not tool.WaitForExit(20000) Then tool.Kill()
            Return output.Result.Split(ControlChars.Lf)(0).Trim()
        End Using
    End Function

    ' A server on a free port that answers one request with the start of a chunked file and then drops the connection.
    Private Shared Function DroppingServer() As Sockets.TcpListener
        Dim server As New Sockets.TcpListener(IPAddress.Loopback, 0)
        server.Start()
        server.BeginAcceptTcpClient(Sub(result)
                                        Using client As Sockets.TcpClient = server.EndAcceptTcpClient(result)
                                            Dim request As New StreamReader(client.GetStream())
                                            While request.ReadLine() <> ""
                                            End While
                                            Dim answer As Byte() = System.Text.Encoding.ASCII.GetBytes("HTTP/1.1 200 OK" & vbCrLf &
                                                "Transfer-Encoding: chunked" & vbCrLf & vbCrLf & "800" & vbCrLf & New String("x"c, 1024))
                                            client.GetStream().Write(answer, 0, answer.Length)
                                        End Using
                                    End Sub, Nothing)
        Return server
    End Function

    ' Job 11 with 12 and 15: the first URL breaks off in the middle of the download and is logged, the
    ' second serves the update, which is uploaded, unpacked, copied over the program and started again.
    <Fact>
    Public Sub UpdateFromSecondUrlIsUploadedUnpackedCopiedAndStarted()
        Dim folder As String = UpdaterCopy()
        Dim marker As String = Path.Combine(folder, "started.txt")
        standIn.MakeUpdate("DEMOAPP", "1.1.0.0", marker)

        Dim first As Sockets.TcpListener = DroppingServer()
        Dim start As New ProcessStartInfo(Path.Combine(folder, "PriveNia.exe"), "http://127.0.0.1:" & CType(first.LocalEndpoint, IPEndPoint).Port &
                                          "/DEMOAPP[1.1.0.0].zip " & StandIn.Url & "files/DEMOAPP[1.1.0.0].zip DEMOAPP[1.1.0.0].zip T " & StandIn.Url & "upload/")
        start.UseShellExecute = False
        Try
            Assert.True(StandIn.EndsByItself(Process.Start(start)))
        Finally
            first.Stop()
        End Try

        Assert.True(File.Exists(Path.Combine(folder, "DEMOAPP.exe")))
        Assert.Equal("DEMOAPP 1.1.0.0", File.ReadAllText(Path.Combine(folder, "doc", "DEMOAPP.txt")))
        Assert.False(File.Exists(Path.Combine(folder, "DEMOAPP[1.1.0.0].zip")))
        Assert.Equal(File.ReadAllBytes(Path.Combine(standIn.DataFolder, "files", "DEMOAPP[1.1.0.0].zip")),
                     File.ReadAllBytes(Path.Combine(standIn.DataFolder, "upload", "DEMOAPP[1.1.0.0].zip")))
        Assert.Contains("下载升级文件", File.ReadAllText(Path.Combine(folder, "Error.txt")))
        Assert.Equal("DEMOAPP", StandIn.WaitForFile(marker))
    End Sub

    ' Job 13: started as appManualUpdate starts it, 选择 picks a local update file. The file's name is
    ' typed in lower case, since xdotool types into a window without the shift key. It has no version
    ' in brackets, so its whole name, upper-cased, names the program that is started again.
    <Fact>
    Public Sub ManualUpdateFromAPickedFile()
        Dim folder As String = UpdaterCopy()
        Dim marker As String = Path.Combine(folder, "started.txt")
        standIn.MakeUpdate("MANUALAPP.ZIP", "1.3", marker)
        Dim picked As String = Path.Combine(StandIn.NewFolder(), "manualapp.zip")
        File.Move(Path.Combine(standIn.DataFolder, "files", "MANUALAPP.ZIP[1.3].zip"), picked)

        Dim start As New ProcessStartInfo(Path.Combine(folder, "PriveNia.exe"), "无 无 无 F 无")
        start.UseShellExecute = False
        Dim updater As Process = Process.Start(start)
        Dim ended As Boolean
        Try
            Dim form As String = XDoTool("search --sync --onlyvisible --name RLEIS")
            Threading.Thread.Sleep(1000)
            XDoTool("key --window " & form & " Tab Tab space")
            Dim dialog As String = XDoTool("search --sync --onlyvisible --name ^Open$")
            XDoTool("type --window " & dialog & " " & picked)
            XDoTool("key --window " & dialog & " Return")
        Finally
            ended = StandIn.EndsByItself(updater)
        End Try
        Assert.True(ended)

        Assert.Equal("MANUALAPP.ZIP 1.3", File.ReadAllText(Path.Combine(folder, "doc", "MANUALAPP.ZIP.txt")))
        Assert.False(File.Exists(Path.Combine(folder, "manualapp.zip")))
        Assert.Equal("MANUALAPP.ZIP", StandIn.WaitForFile(marker))
    End Sub
End Class
