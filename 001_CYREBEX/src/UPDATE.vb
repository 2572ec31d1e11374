Imports System.IO
Imports System.Net

''' <summary>
''' Client for an auto-update service. Every method that queries it builds a new CYREBEX.Service
''' with Timeout 15000, fetches a "|"-delimited reply from getUpdateInfo or getPublicity, and reads
''' fields by position, while uploadUpdateInfo reports a version back. appUpdate takes the update
''' record, compares its first field with the local version, optionally asks the user, and then
''' starts PriveNia.exe beside this assembly with five quoted arguments built by ArgumentList.
''' appManualUpdate and appLanUpdate start the same program with placeholder values. Failures become
''' Nothing, an empty string or False, and the launching methods can also show a message box;
''' testUploadFile probes a server path with a PUT upload.
''' </summary>
Public Class UPDATE
    ''' <summary>
    ''' 获取RLIS自动升级程序升级信息，格式为最新版本|更新URL|更新文件名称
    ''' </summary>
    ''' <param name="strCmpNo">公司计算机编号</param>
    ''' <param name="strAppName">要升级的程序名称</param>
    Public Function getUpdateInfo(ByVal strCmpNo As String, ByVal strAppName As String) As String()
        Try
            Dim wsds As New CYREBEX.Service
            wsds.Timeout = 15000
            Dim strNewInfo As String = wsds.getUpdateInfo(strCmpNo, strAppName)
            ' Nothing and whitespace-only replies both mean there is no update information.
            If strNewInfo Is Nothing Then
                Return Nothing
            ElseIf strNewInfo.Trim.Length = 0 Then
                Return Nothing
            End If

            ' Fields come back by position, and appUpdate reads indexes 0 to 6, so a complete
            ' reply splits into seven elements.
            Return strNewInfo.Split(New Char() {"|"})
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' 2015.7.31
    ''' 获取RLIS自动升级程序升级文件名
    ''' </summary>
    ''' <param name="strCmpNo">公司计算机编号</param>
    ''' <param name="strAppName">要升级的程序名称</param>
    Public Function getUpdateFileName(ByVal strCmpNo As String, ByVal strAppName As String) As String
        Try
            Dim wsds As New CYREBEX.Service
            wsds.Timeout = 15000
            ' The whole record is fetched again instead of reusing getUpdateInfo. A reply without
            ' a "|" has no index 1, so it throws and returns an empty string.
            Dim strNewInfo As String = wsds.getUpdateInfo(strCmpNo, strAppName)
            If strNewInfo Is Nothing Then
                Return ""
            ElseIf strNewInfo.Trim.Length = 0 Then
                Return ""
            End If

            Dim strTemp() As String = strNewInfo.Split(New Char() {"|"})

            Return strTemp(1)
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' 获取RLIS自动升级程序升级信息(新增数据库更新信息), 6
    ''' </summary>
    ''' <param name="strCmpNo">公司计算机编号</param>
    ''' <param name="strAppName">要升级的程序名称</param>
    Public Function getUpdateInfoFox(ByVal strCmpNo As String, ByVal strAppName As String) As String
        Try
            Dim wsds As New CYREBEX.Service
            wsds.Timeout = 15000
            Dim strNewInfo As String = wsds.getUpdateInfo(strCmpNo, strAppName)
            ' Nothing is returned only when the service itself returns Nothing. Blank replies,
            ' replies with fewer than seven fields and call failures all give an empty string.
            If strNewInfo Is Nothing Then
                Return Nothing
            ElseIf strNewInfo.Trim.Length = 0 Then
                Return ""
            End If

            Dim strTemp() As String = strNewInfo.Split(New Char() {"|"})

            Return strTemp(6)
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' 获取程序最新版本号
    ''' </summary>
    ''' <param name="strCmpNo">公司计算机编号</param>
    ''' <param name="strAppName">要升级的程序名称</param>
    Public Function getNewVersion(ByVal strCmpNo As String, ByVal strAppName As String) As String
        Try
            Dim wsds As New CYREBEX.Service
            wsds.Timeout = 15000
            Dim strNewInfo As String = wsds.getUpdateInfo(strCmpNo, strAppName)
            ' Unlike getNewVersionFox, which reads the same field, a blank reply or a failure here
            ' gives Nothing rather than an empty string.
            If strNewInfo Is Nothing Then
                Return Nothing
            ElseIf strNewInfo.Trim.Length = 0 Then
                Return Nothing
            End If

            Dim strTemp() As String = strNewInfo.Split(New Char() {"|"})

            Return strTemp(0)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' 获取新的版本号
    ''' </summary>
    Public Function getNewVersionFox(ByVal strCmpNo As String, ByVal strAppName As String) As String
        Try
            Dim wsds As New CYREBEX.Service
            wsds.Timeout = 15000
            Dim strNewInfo As String = wsds.getUpdateInfo(strCmpNo, strAppName)
            If strNewInfo Is Nothing Then
                Return Nothing
            ElseIf strNewInfo.Trim.Length = 0 Then
                Return ""
            End If

            Dim strTemp() As String = strNewInfo.Split(New Char() {"|"})

            Return strTemp(0)
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' 上传客户机信息到服务器
    ''' </summary>
    Public Function uploadUpdateInfo(ByVal strCmpNo As String, ByVal strAppName As String, ByVal strVersion As String) As Boolean
        Try
            Dim wsds As New CYREBEX.Service
            wsds.Timeout = 15000
            Dim strNewInfo As String = wsds.uploadUpdateInfo(strCmpNo, strAppName, strVersion, "")
            ' Only the exact reply "F" counts as failure; any other reply, including Nothing,
            ' returns True.
            If strNewInfo = "F" Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' 读取宣传语
    ''' </summary>
    ''' <param name="strCmpNo">公司计算机编号</param>
    ''' <param name="strAppName">要升级的程序名称</param>
    Public Function getPublicity(ByVal strCmpNo As String, ByVal strAppName As String) As String()
        Try
            Dim wsds As New CYREBEX.Service
            wsds.Timeout = 15000
            Dim strRes As String = wsds.getPublicity(strCmpNo, strAppName)
            ' There is no blank check here, so an empty reply splits into a one-element array
            ' holding an empty string.
            If strRes Is Nothing Then
                Return Nothing
            End If

            Return strRes.Split(New Char() {"|"})
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' 读取宣传语
    ''' </summary>
    ''' <param name="strCmpNo">公司计算机编号</param>
    ''' <param name="strAppName">要升级的程序名称</param>
    Public Function getPublicityFox(ByVal strCmpNo As String, ByVal strAppName As String) As String
        Try
            Dim wsds As New CYREBEX.Service
            wsds.Timeout = 15000
            Dim strRes As String = wsds.getPublicity(strCmpNo, strAppName)
            If strRes Is Nothing Then
                Return ""
            End If

            Dim strTemp() As String = strRes.Split(New Char() {"|"})
            ' Fields are reordered as 0, then 2, then a blank line, then 1. A reply with fewer
            ' than three fields throws and returns an empty string.
            Return strTemp(0) + vbCrLf + strTemp(2) + vbCrLf + vbCrLf + strTemp(1)
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' 网络更新
    ''' </summary>
    ''' <param name="strCmpNo">本地计算机编号</param>
    ''' <param name="strAppName">要升级的程序名称</param>
    ''' <param name="strAppVersion">本地程序版本号</param>
    ''' <param name="strUploadToServer">是否上传信息</param>
    ''' <param name="strServerPath">服务器目录</param>
    Public Function appUpdate(ByVal strCmpNo As String, ByVal strAppName As String, ByVal strAppVersion As String, ByVal strUploadToServer As String, ByVal strServerPath As String, Optional ByVal ShowQuestion As Boolean = True) As Boolean
        Try
            Dim strInfo() As String
            ' getUpdateInfo hides service errors, so Nothing here covers both "no update" and
            ' "unreachable service".
            strInfo = getUpdateInfo(strCmpNo, strAppName)
            If strInfo Is Nothing Then
                Return False
            End If

            Dim strNewVersion As String = strInfo(0)
            Dim strUpdateFileName As String = strInfo(1) '更新文件名
            Dim strPath As String = strInfo(2)
            Dim strBackupPath As String = strInfo(3)
            Dim strFileContent As String = strInfo(4)
            Dim strRegime As String = strInfo(5)
            ' All seven fields are read up front, so a reply with fewer than seven fields throws
            ' before any version check and ends in the failure message box. Only indexes 0 to 3
            ' are used below.
            Dim ifUpdateFox As String = strInfo(6)

            Dim versionServer As Version = New System.Version(strNewVersion)
            Dim versionLocal As Version = New System.Version(strAppVersion)
            If versionLocal >= versionServer Then Return False

            If (ShowQuestion) Then
                ' DefaultButton2 makes No the default, so pressing Enter declines the update.
                If MsgBox("程序检测到有新版本，是否立即升级?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "系统提示") = vbNo Then
                    Return False
                End If
            End If

            ' The updater is looked for beside the assembly holding this class, which may differ
            ' from the host program's folder.
            Dim strDirectory As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
            If File.Exists(strDirectory & "\PriveNia.exe") Then
                ' Blank values are replaced with the placeholders "F" and "无" so that no quoted
                ' argument is empty. A Nothing value makes Trim throw into the Catch.
                If strUploadToServer.Trim().Length = 0 Then strUploadToServer = "F"
                If strServerPath.Trim().Length = 0 Then strServerPath = "无"
                If strBackupPath.Trim().Length = 0 Then strBackupPath = "无"
                ' Process.Start does not wait, so True means the updater was launched, not that it
                ' finished.
                Process.Start(strDirectory & "\PriveNia.exe", ArgumentList(strPath, strBackupPath, strUpdateFileName, strUploadToServer, strServerPath))
                Return True
            Else
                MsgBox("未找到文件 PriveNia.exe,不能进行自动升级!", MsgBoxStyle.Critical, "系统提示")
                Return False
            End If
        Catch ex As Exception
            MsgBox("程序新版本检测失败!" & ex.ToString.Trim(), MsgBoxStyle.Exclamation, "系统提示")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' 手动升级
    ''' </summary>
    Public Function appManualUpdate(ByVal strUploadToServer As String, ByVal strServerPath As String) As Boolean
        Try
            If strUploadToServer.Trim().Length = 0 Then strUploadToServer = "F"
            If strServerPath.Trim().Length = 0 Then strServerPath = "无"
            Dim strDirectory As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
            If File.Exists(strDirectory & "\PriveNia.exe") Then
                ' Argument order is path, backup path, file name, upload flag, server path,
                ' matching appUpdate; the first three get the placeholder "无".
                Process.Start(strDirectory & "\PriveNia.exe", ArgumentList("无", "无", "无", strUploadToServer, strServerPath))
                Return True
            Else
                MsgBox("未找到文件 PriveNia.exe,不能进行自动升级!", MsgBoxStyle.Critical, "系统提示")
                Return False
            End If
        Catch ex As Exception
            MsgBox("启动自动升级程序失败!" & ex.ToString.Trim(), MsgBoxStyle.Exclamation, "系统提示")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' 局域网更新
    ''' </summary>
    Public Function appLanUpdate(ByVal strDownloadurl As String, ByVal strFileName As String) As Boolean
        Try
            Dim strDirectory As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
            If File.Exists(strDirectory & "\PriveNia.exe") Then
                ' The download URL takes the path slot and the upload flag is fixed to "F". No
                ' blank substitution is done here.
                Process.Start(strDirectory & "\PriveNia.exe", ArgumentList(strDownloadurl, "无", strFileName, "F", "无"))
                Return True
            Else
                MsgBox("未找到文件 PriveNia.exe,不能进行自动升级!", MsgBoxStyle.Critical, "系统提示")
                Return False
            End If
        Catch ex As Exception
            MsgBox("启动自动升级程序失败!" & ex.ToString.Trim(), MsgBoxStyle.Exclamation, "系统提示")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' 测试上传文件成功否?
    ''' </summary>
    ''' <param name="strServerPath">服务器路径</param>
    Public Function testUploadFile(ByVal strServerPath As String) As Boolean
        Dim strDirectory As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
        Dim strFileName As String = "UpTest.txt"
        Dim strFilePath As String = strDirectory & "\" & strFileName
        Try
            ' The test file is created once, gb2312-encoded, and reused on later calls.
            If Not File.Exists(strFilePath) Then
                File.WriteAllText(strFilePath, "测试上传", System.Text.Encoding.GetEncoding("gb2312"))
            End If

            Dim wc As WebClient = New WebClient
            ' The URL is strServerPath plus the file name with nothing between them, so
            ' strServerPath needs its own trailing separator. Success only means UploadFile raised
            ' no exception.
            wc.UploadFile(strServerPath & strFileName, "put", strFilePath)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' PriveNia.exe 的启动参数: 每个值加引号(按命令行规则转义其中的引号和反斜杠), 含空格或引号的值仍是一个参数
    ''' </summary>
    Private Shared Function ArgumentList(ByVal ParamArray values() As String) As String
        ' The inner Replace doubles the backslashes before each quote and escapes the quote, so
        ' a\"b becomes a\\\"b. The outer Replace doubles a trailing backslash run so it cannot
        ' escape the closing quote, turning C:\dir\ into "C:\dir\\". A Nothing value makes
        ' Regex.Replace throw.
        Return String.Join(" ", values.Select(Function(v) """" & System.Text.RegularExpressions.Regex.Replace(
            System.Text.RegularExpressions.Regex.Replace(v, "(\\*)""", "$1$1\"""), "(\\+)$", "$1$1") & """"))
    End Function
End Class
