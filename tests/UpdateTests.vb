Imports System.Net.Sockets
Imports CYREBEX.CYREBEX

<Collection("stand-in")>
Public Class UpdateTests
    Private ReadOnly standIn As StandIn
    Private ReadOnly update As New CYREBEX.UPDATE

    Public Sub New(ByVal standIn As StandIn)
        Me.standIn = standIn
    End Sub

    ' Ids of the running updaters: PriveNia.exe by its name or, where Mono runs it, by its command line.
    Private Shared Function UpdaterIds() As Integer()
        Dim ids As New List(Of Integer)
        For Each running As Process In Process.GetProcesses()
            Try
                ' Under Mono the process name is mono, hence the look at /proc/ID/cmdline. A
                ' process without one, one that already ended or one that cannot be read throws
                ' and is skipped by the empty Catch.
                If running.ProcessName = "PriveNia" OrElse File.ReadAllText("/proc/" & running.Id & "/cmdline").Contains("PriveNia.exe") Then ids.Add(running.Id)
            Catch ex As Exception
            End Try
        Next
        Return ids.ToArray()
    End Function

    ' The updater that a call of UPDATE has started, found by the ids that were there before it.
    Private Shared Function StartedUpdater(ByVal before As Integer()) As Process
        ' Polls for up to 10 s for an id absent from before, returning the first found, or Nothing
        ' when none appears.
        For i As Integer = 1 To 100
            Dim started As Integer() = UpdaterIds().Except(before).ToArray()
            If started.Length > 0 Then Return Process.GetProcessById(started(0))
            Threading.Thread.Sleep(100)
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub UpdateInfoIsReadFromTheService()
        Assert.Equal({"1.1.0.0", "DEMOAPP[1.1.0.0].zip", StandIn.Url & "files/missing.zip", StandIn.Url & "files/DEMOAPP[1.1.0.0].zip", "修正若干问题", "1", "T"},
                     update.getUpdateInfo("C001", "DEMOAPP"))
        Assert.Equal("DEMOAPP[1.1.0.0].zip", update.getUpdateFileName("C001", "DEMOAPP"))
        ' Expected to equal the line's last field, T.
        Assert.Equal("T", update.getUpdateInfoFox("C001", "DEMOAPP"))
        Assert.Equal("1.1.0.0", update.getNewVersion("C001", "DEMOAPP"))
        Assert.Equal("1.1.0.0", update.getNewVersionFox("C001", "DEMOAPP"))
    End Sub

    <Fact>
    Public Sub AnApplicationTheServiceDoesNotKnowHasNoUpdateInfo()
        ' For an unknown application the service answers "", which these calls must turn into
        ' Nothing or "".
        Assert.Null(update.getUpdateInfo("C001", "NOSUCHAPP"))
        Assert.Equal("", update.getUpdateFileName("C001", "NOSUCHAPP"))
        Assert.Equal("", update.getUpdateInfoFox("C001", "NOSUCHAPP"))
        Assert.Null(update.getNewVersion("C001", "NOSUCHAPP"))
        Assert.Equal("", update.getNewVersionFox("C001", "NOSUCHAPP"))
    End Sub

    <Fact>
    Public Sub ClientVersionIsReportedAndFMeansFalse()
        Dim clients As String = Path.Combine(standIn.DataFolder, "clients.txt")
        Assert.True(update.uploadUpdateInfo("C042", "DEMOAPP", "1.0.0.0"))
        ' The remark is empty, so the appended line ends in "|"; the service's T must become True.
        Assert.Contains("C042|DEMOAPP|1.0.0.0|", File.ReadAllLines(clients))

        ' With a folder in place of clients.txt, the service's AppendAllText throws, it answers F,
        ' and that must become False.
        File.Delete(clients)
        Directory.CreateDirectory(clients)
        Try
            Assert.False(update.uploadUpdateInfo("C042", "DEMOAPP", "1.0.0.0"))
        Finally
            ' The folder is removed so later tests can append to clients.txt again.
            Directory.Delete(clients)
        End Try
    End Sub

    <Fact>
    Public Sub PublicityIsReadAndJoined()
        Assert.Equal({"标题", "正文", "落款"}, update.getPublicity("C001", "DEMOAPP"))
        ' The joined text puts field 1, then field 3, then a blank line, then field 2, with CRLF
        ' between.
        Assert.Equal("标题" & vbCrLf & "落款" & vbCrLf & vbCrLf & "正文", update.getPublicityFox("C001", "DEMOAPP"))
    End Sub

    <Fact>
    Public Sub AsyncCallDeliversItsResultAndCanBeCancelled()
        Dim service As New Service
        Dim version As New TaskCompletionSource(Of String)
        ' The event-based async call is bridged to a TaskCompletionSource so the test can wait at
        ' most 15 s for its result.
        AddHandler service.getNewVersionCompleted, Sub(sender, e) version.TrySetResult(e.Result)
        service.getNewVersionAsync("C001", "DEMOAPP")
        Assert.True(version.Task.Wait(15000))
        Assert.Equal("1.1.0.0", version.Task.Result)

        ' a server that takes the call and never answers
        Dim silent As New TcpListener(IPAddress.Loopback, 0)
        silent.Start()
        Try
            service.Url = "http://127.0.0.1:" & CType(silent.LocalEndpoint, IPEndPoint).Port & "/webservice/service.asmx"
            Dim cancelled As New TaskCompletionSource(Of Boolean)
            AddHandler service.getUpdateInfoCompleted, Sub(sender, e) cancelled.TrySetResult(e.Cancelled)
            Dim state As New Object
            service.getUpdateInfoAsync("C001", "DEMOAPP", state)
            service.CancelAsync(state)
            Assert.True(cancelled.Task.Wait(15000))
            Assert.True(cancelled.Task.Result)
        Finally
            silent.Stop()
        End Try
    End Sub

    ' The arguments that a started updater was given, as its command line holds them.
    Private Shared Function UpdaterArguments(ByVal updater As Process) As String()
        ' /proc cmdline separates words with NUL and ends in one. The arguments are the words
        ' after the one ending PriveNia.exe, whether or not mono comes first.
        Dim words As String() = File.ReadAllText("/proc/" & updater.Id & "/cmdline").TrimEnd(ControlChars.NullChar).Split(ControlChars.NullChar)
        Return words.Skip(Array.FindIndex(words, Function(word) word.EndsWith("PriveNia.exe")) + 1).ToArray()
    End Function

    ' Job 7: only an older version starts the updater, with the service's values, each one argument.
    <Fact>
    Public Sub UpdaterIsStartedForAnOlderVersionOnlyWithEachValueOneArgument()
        Dim before As Integer() = UpdaterIds()
        Assert.False(update.appUpdate("C001", "DEMOAPP", "1.1.0.0", "F", "", False))
        Assert.False(update.appUpdate("C001", "DEMOAPP", "2.0", "F", "", False))
        Assert.False(update.appUpdate("C001", "NOSUCHAPP", "1.0.0.0", "F", "", False))
        Assert.Equal(before, UpdaterIds())

        ' "1.0" is older than SPACEAPP's 1.1. The file name with a space must arrive as one
        ' argument, and the empty second URL arrives as 无.
        Assert.True(update.appUpdate("C001", "SPACEAPP", "1.0", "", "", False))
        Dim started As Process = StartedUpdater(before)
        Try
            Assert.Equal({"无", "无", "SPACE APP[1.1].zip", "F", "无"}, UpdaterArguments(started))
        Finally
            ' Killed so the updater does not linger and show up in later UpdaterIds comparisons.
            started.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub ManualUpdateStartsTheUpdater()
        Dim before As Integer() = UpdaterIds()
        ' If no updater appears, started is Nothing and NotNull fails before Kill.
        Assert.True(update.appManualUpdate("", ""))
        Dim started As Process = StartedUpdater(before)
        Assert.NotNull(started)
        started.Kill()
    End Sub

    ' Job 9: the updater beside CYREBEX.dll updates the folder it stands in.
    <Fact>
    Public Sub LanUpdateDownloadsAndCopiesTheUpdate()
        ' The test build folder, where CYREBEX.dll sits, receives the update's files, so Finally
        ' removes them.
        Dim folder As String = AppDomain.CurrentDomain.BaseDirectory
        Dim marker As String = Path.Combine(StandIn.NewFolder(), "started.txt")
        ' The marker goes in a separate folder so the check of the build folder is unaffected.
        standIn.MakeUpdate("LANAPP", "1.0.0.1", marker)
        Dim before As Integer() = UpdaterIds()
        Try
            Assert.True(update.appLanUpdate(StandIn.Url & "files/LANAPP[1.0.0.1].zip", "LANAPP[1.0.0.1].zip"))
            Assert.True(StandIn.EndsByItself(StartedUpdater(before)))
            Assert.Equal("LANAPP 1.0.0.1", File.ReadAllText(Path.Combine(folder, "doc", "LANAPP.txt")))
            Assert.False(File.Exists(Path.Combine(folder, "LANAPP[1.0.0.1].zip")))
            Assert.Equal("LANAPP", StandIn.WaitForFile(marker))
        Finally
            File.Delete(Path.Combine(folder, "LANAPP.exe"))
            If Directory.Exists(Path.Combine(folder, "doc")) Then Directory.Delete(Path.Combine(folder, "doc"), True)
            ' A LANAPPUpdate folder is removed if one was left behind.
            If Directory.Exists(Path.Combine(folder, "LANAPPUpdate")) Then Directory.Delete(Path.Combine(folder, "LANAPPUpdate"), True)
        End Try
    End Sub

    <Fact>
    Public Sub UploadTestFileArrivesOrFails()
        Assert.True(update.testUploadFile(StandIn.Url & "upload/"))
        Assert.True(File.Exists(Path.Combine(standIn.DataFolder, "upload", "UpTest.txt")))
        ' Nothing in these tests listens on port 8093, so the upload must fail and give False.
        Assert.False(update.testUploadFile("http://localhost:8093/upload/"))
    End Sub
End Class
