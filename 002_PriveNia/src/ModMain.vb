''' <summary>
''' Starts the updater's window after copying the first five command-line arguments into shared
''' module fields. Five empty strings are appended first, so missing arguments read as "": two
''' arguments leave the last three fields empty, and any past the fifth are ignored. An
''' AssemblyResolve handler is then registered before FrmMain runs; it loads the requested
''' assembly's simple name plus .dll from the startup folder, or returns Nothing so the load fails
''' as usual.
''' </summary>
Module ModMain
    '升级信息,按 CYREBEX.UPDATE 传入的顺序: 下载路径 备用下载路径 升级文件名 是否上传(T/F) 服务器路径
    Public strRemotePath As String = String.Empty
    Public strBackupRemotePath As String = String.Empty
    Public strFileName As String = String.Empty
    Public strUploadToServer As String = String.Empty
    Public strServerPath As String = String.Empty

    Public Sub Main(ByVal args As String())
        Dim values As New List(Of String)(args)
        values.AddRange(New String() {"", "", "", "", ""})
        strRemotePath = values(0)
        strBackupRemotePath = values(1)
        strFileName = values(2)
        strUploadToServer = values(3)
        strServerPath = values(4)

        '由 CYREBEX 以 "目录\PriveNia.exe" 启动时, Mono 不在程序所在目录中查找程序集
        AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf ResolveBesideProgram
        Application.EnableVisualStyles()
        Application.Run(New FrmMain)
    End Sub

    Private Function ResolveBesideProgram(ByVal sender As Object, ByVal e As ResolveEventArgs) As Reflection.Assembly
        Dim file As String = IO.Path.Combine(Application.StartupPath, New Reflection.AssemblyName(e.Name).Name + ".dll")
        If IO.File.Exists(file) Then Return Reflection.Assembly.LoadFrom(file)
        Return Nothing
    End Function
End Module
