Imports System.Reflection
Imports System.Reflection.Emit
Imports ICSharpCode.SharpZipLib.Zip

<CollectionDefinition("stand-in")>
Public Class StandInCollection
    Implements ICollectionFixture(Of StandIn)
End Class

' Runs stubs/UpdateService on the port of App.config, on a data folder of its own, for the tests of one collection.
Public Class StandIn
    Implements IDisposable

    ''' <summary>
    ''' The port must equal the 8091 handed to the service in New.
    ''' </summary>
    Public Const Url As String = "http://localhost:8091/"
    ''' <summary>
    ''' Shared, so one temp folder per test run; every NewFolder folder lies beneath it, and Dispose
    ''' removes them all with one recursive delete.
    ''' </summary>
    Private Shared ReadOnly root As String = Path.Combine(Path.GetTempPath(), "security-tests-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' A field initializer runs before the constructor body, so New can already write into this
    ''' folder.
    ''' </summary>
    Public ReadOnly DataFolder As String = NewFolder()
    Private ReadOnly service As Process

    Public Sub New()
        Directory.CreateDirectory(Path.Combine(DataFolder, "files"))
        ' DEMOAPP's first URL names files/missing.zip, which is never made, so a download from it
        ' gets 404. SPACEAPP has a space in its file name, 无 as its first URL and an empty second
        ' URL.
        File.WriteAllLines(Path.Combine(DataFolder, "updates.txt"), {
            "DEMOAPP|1.1.0.0|DEMOAPP[1.1.0.0].zip|" & Url & "files/missing.zip|" & Url & "files/DEMOAPP[1.1.0.0].zip|修正若干问题|1|T",
            "SPACEAPP|1.1|SPACE APP[1.1].zip|无||修正若干问题|1|F"})
        File.WriteAllLines(Path.Combine(DataFolder, "publicity.txt"), {"DEMOAPP|标题|正文|落款"})
        ' The data folder is quoted because a temp path may hold spaces.
        Dim start As New ProcessStartInfo(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "UpdateService.exe"), "8091 """ & DataFolder & """")
        start.UseShellExecute = False
        ' The service prints a line per request; reading its output asynchronously keeps the pipe
        ' from filling and stalling it.
        start.RedirectStandardOutput = True
        service = Process.Start(start)
        service.BeginOutputReadLine()
        ' The wait for the service lasts up to 100 tries 100 ms apart. Any HTTP answer, even the
        ' 404 it gives for "/", carries a Response and ends the wait. A WebException without one,
        ' such as a refused connection, means it is not listening yet. If it never answers, the
        ' loop just ends and the tests fail later.
        For i As Integer = 1 To 100
            Try
                Using client As New WebClient
                    client.DownloadString(Url)
                End Using
            Catch ex As WebException When ex.Response IsNot Nothing
                Exit For
            Catch ex As WebException
                Threading.Thread.Sleep(100)
            End Try
        Next
    End Sub

    Public Shared Function NewFolder() As String
        Dim folder As String = Path.Combine(root, Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    ' Puts files/NAME[version].zip, zipped with PriveNia's password: NAME.exe, which writes the marker
    ' file when it runs, and doc/NAME.txt.
    Public Sub MakeUpdate(ByVal name As String, ByVal version As String, ByVal marker As String)
        Dim work As String = NewFolder()
        ' The emitted Main pushes marker and name and calls File.WriteAllText(marker, name). For
        ' example, name DEMOAPP writes "DEMOAPP" into started.txt.
        Dim builder As AssemblyBuilder = AppDomain.CurrentDomain.DefineDynamicAssembly(New AssemblyName(name), AssemblyBuilderAccess.Save, work)
        Dim program As TypeBuilder = builder.DefineDynamicModule(name, name & ".exe").DefineType("Program")
        Dim main As MethodBuilder = program.DefineMethod("Main", MethodAttributes.Public Or MethodAttributes.Static)
        Dim il As ILGenerator = main.GetILGenerator()
        il.Emit(OpCodes.Ldstr, marker)
        il.Emit(OpCodes.Ldstr, name)
        il.Emit(OpCodes.Call, GetType(File).GetMethod("WriteAllText", {GetType(String), GetType(String)}))
        il.Emit(OpCodes.Ret)
        program.CreateType()
        ' The entry point must be set before Save so the saved file is a console executable
        ' starting at Main.
        builder.SetEntryPoint(main, PEFileKinds.ConsoleApplication)
        builder.Save(name & ".exe")

        Using zip As New ZipOutputStream(File.Create(Path.Combine(DataFolder, "files", name & "[" & version & "].zip")))
            ' Entries written after this are encrypted with it, so extraction needs the same
            ' password.
            zip.Password = "YOUR_ZIP_PASSWORD"
            zip.PutNextEntry(New ZipEntry(name & ".exe"))
            Dim exe As Byte() = File.ReadAllBytes(Path.Combine(work, name & ".exe"))
            zip.Write(exe, 0, exe.Length)
            zip.PutNextEntry(New ZipEntry("doc/" & name & ".txt"))
            Dim text As Byte() = System.Text.Encoding.UTF8.GetBytes(name & " " & version)
            zip.Write(text, 0, text.Length)
        End Using
    End Sub

    ' Waits at most a minute for a process to end by itself, then ends it; True when it ended by itself.
    Public Shared Function EndsByItself(ByVal started As Process) As Boolean
        Try
            ' Finally kills the process even when waiting throws; True only if it ended within 60
            ' s.
            Return started.WaitForExit(60000)
        Finally
            If Not started.HasExited Then started.Kill()
        End Try
    End Function

    ' The text of a file that another process writes, after waiting at most ten seconds for it.
    Public Shared Function WaitForFile(ByVal file As String) As String
        ' Polls for up to 100 × 100 ms; if the file is still absent, ReadAllText throws and fails
        ' the test.
        For i As Integer = 1 To 100
            If IO.File.Exists(file) Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Return IO.File.ReadAllText(file)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The service is killed first, then root is deleted with DataFolder and every folder from
        ' NewFolder.
        service.Kill()
        Directory.Delete(root, True)
    End Sub
End Class
