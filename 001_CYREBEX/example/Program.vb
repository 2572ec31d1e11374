' Plays the host program of CYREBEX.dll: reads the update information, reports its version and
' starts PriveNia.exe when the update service has a newer version.
Module Program
    Function Main(ByVal args As String()) As Integer
        If args.Length < 3 Then
            Console.WriteLine("usage: Example.exe CMPNO APPNAME VERSION")
            Return 2
        End If
        Dim update As New CYREBEX.UPDATE
        Console.WriteLine("new version: " & update.getNewVersion(args(0), args(1)))
        Console.WriteLine("update file: " & update.getUpdateFileName(args(0), args(1)))
        Console.WriteLine("publicity: " & update.getPublicityFox(args(0), args(1)))
        Console.WriteLine("version reported: " & update.uploadUpdateInfo(args(0), args(1), args(2)))
        Console.WriteLine("updater started: " & update.appUpdate(args(0), args(1), args(2), "F", "", False))
        Return 0
    End Function
End Module
