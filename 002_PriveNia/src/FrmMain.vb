Imports System.IO
Imports System.Net
Imports System.Text
Imports C1.C1Zip
Imports Microsoft.VisualBasic.ControlChars
''' <summary>
''' Form that drives an update: it obtains a zip package (by download from a remote URL with a
''' backup URL, or by a file the user picks), optionally PUTs it to a server, extracts it to a
''' scratch folder, kills matching processes, copies the extracted tree over the startup folder and
''' relaunches the application. The long work runs on the bgw background worker, and progress
''' reaches the labels and Pgb only through Me.Invoke with the delegates below.
''' </summary>
Public Class FrmMain

    ''' <summary>
    ''' Full path of the package inside the startup folder. updateApp sets it, downLoadFile writes
    ''' it, uploadFile and the extraction step read it, and it is deleted after extraction.
    ''' </summary>
    Private strLocalPath As String = String.Empty
    ''' <summary>
    ''' Scratch extraction folder: the startup folder plus the upper-cased application name plus
    ''' "Update". It is wiped and recreated on each run.
    ''' </summary>
    Private strUpdatePath As String = String.Empty
    ''' <summary>
    ''' Upper-case text before the first "[" of strFileName. It serves as the process name to kill
    ''' and as the executable name to relaunch.
    ''' </summary>
    Private strAppName As String = String.Empty

    ''' <summary>
    ''' Any attempt to close the window asks for confirmation. Yes ends the whole process at once
    ''' with End; No sets e.Cancel, so the form stays open and the update continues.
    ''' </summary>
    Private Sub FrmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If MsgBox("确定要取消升级吗?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "系统提示") = MsgBoxResult.Yes Then
            End
        Else
            e.Cancel = True
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' With an empty remote path or the literal "无", the form switches to manual mode so the user
    ''' picks a zip through btnSelect. Otherwise updating starts immediately.
    ''' </summary>
    Private Sub FrmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            '处理升级信息,判断服务器上文件路径,自动升级
            If (strRemotePath.Trim.Length = 0) Or (strRemotePath.Trim = "无") Then
                Call showControl(False)

                lblVersion.Text = "请选择升级文件所在路径进行升级"
            Else
                Call Me.updateApp()
            End If
        Catch ex As Exception
            ' This handler only covers setup on the UI thread, because failures inside the
            ' background worker are reported by bgw_DoWork itself.
            MsgBox("自动升级失败! 异常来自" + NewLine + ex.ToString.Trim, MsgBoxStyle.Critical, "系统提示")
            End
        End Try
    End Sub

    ''' <summary>
    ''' Toggles between progress mode (True: size, speed and status labels plus the progress bar)
    ''' and manual-selection mode (False: path box, caption and select button). The two groups are
    ''' always shown oppositely.
    ''' </summary>
    Private Sub showControl(ByVal IsVisible As Boolean)
        lblFileSize.Visible = IsVisible
        lblSpeed.Visible = IsVisible
        lblDownLoading.Visible = IsVisible
        lblInfo.Visible = IsVisible
        Pgb.Visible = IsVisible

        txtPath.Visible = Not IsVisible
        lblFile.Visible = Not IsVisible
        btnSelect.Visible = Not IsVisible
    End Sub

    Private Sub updateApp()
        ' Example: strFileName "ABC[1.0-2.0].zip" gives strAppName "ABC". With no "[" the whole
        ' name, extension included, is used.
        Me.strAppName = strFileName.Split("[")(0).ToUpper().Trim()

        '根据应用程序名称生成本地升级文件夹
        strUpdatePath = Application.StartupPath + "\" + strAppName + "Update" + "\"

        ' updateApp must run before the worker starts, because bgw_DoWork relies on the three
        ' fields it sets.
        Me.strLocalPath = Application.StartupPath + "\" + strFileName

        ' Shows the text between the last "[" and the last "]" as the version range, e.g.
        ' "1.0-2.0" for "ABC[1.0-2.0].zip". Math.Max holds the length at zero when a bracket is
        ' missing or they are out of order, so Substring never gets a negative length.
        lblVersion.Text = "从旧版本升级至新版本 (" + Me.strLocalPath.Substring(strLocalPath.LastIndexOf("[") + 1, Math.Max(strLocalPath.LastIndexOf("]") - strLocalPath.LastIndexOf("[") - 1, 0)) + ")"
        lblInfo.Text = "正在下载文件: " & strFileName + " ,请稍后..."

        ' Returns at once; the download, extraction, copy and relaunch steps all run in bgw_DoWork
        ' on a worker thread.
        bgw.RunWorkerAsync()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        If MsgBox("确定要取消升级吗?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "系统提示") = MsgBoxResult.Yes Then
            End
        End If
    End Sub

    ''' <summary>
    ''' Signatures for marshalling progress to the UI thread with Me.Invoke. The argument lists
    ''' match DownLoadText and the percent-only updaters below.
    ''' </summary>
    Public Delegate Sub DownLoadTextDg(ByVal length As Long, ByVal position As Integer, ByVal percent As Integer, ByVal speed As Double, ByVal IsDownLoad As Boolean)
    Public Delegate Sub UploadTextDg(ByVal percent As Integer)
    Public Delegate Sub DecompressionTextDg(ByVal percent As Integer)
    Public Delegate Sub CloseTextDg(ByVal percent As Integer)
    Public Delegate Sub CopyTextDg(ByVal percent As Integer)

    ''' <summary>
    ''' Runs the whole pipeline in a fixed order, and every failure shows a message and calls End,
    ''' so each step may assume the earlier ones succeeded. The package must exist before
    ''' extraction, the application must be killed before its files are overwritten, and copying
    ''' must finish before the relaunch.
    ''' </summary>
    Private Sub bgw_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgw.DoWork
        Try
            Dim delegateUpload As New UploadTextDg(AddressOf Me.UploadText)
            Dim delegateDecompression As New DecompressionTextDg(AddressOf Me.DecompressionText)
            Dim delegateClose As New CloseTextDg(AddressOf Me.CloseText)
            Dim delegateCopy As New CopyTextDg(AddressOf Me.CopyText)

            '旧版本升级路径
            Dim oldUpdatePath As String = Application.StartupPath + "\"

            '如果服务器地址为空或者为"无",则不从远程路径下载升级文件
            If (strRemotePath.Trim.Contains("http://")) AndAlso Not downLoadFile(strRemotePath) AndAlso ((strBackupRemotePath.Trim.Length = 0) OrElse (strBackupRemotePath.Trim = "无") OrElse (Not downLoadFile(strBackupRemotePath))) Then
                If MsgBox("自动下载升级文件失败! 是否转到网站手动下载升级文件?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "系统提示") = MsgBoxResult.Yes Then
                    ' Opens a download page in the default browser, with strAppName in its
                    ' address; the updater ends either way.
                    System.Diagnostics.Process.Start("http://www.softvendor.example/download" & Me.strAppName & ".aspx")
                End If
                End
            End If

            ' Upload happens only when strUploadToServer is exactly "T", because AndAlso skips
            ' uploadFile otherwise.
            If strUploadToServer = "T" AndAlso Not uploadFile() Then
                MsgBox("上传升级文件失败!", MsgBoxStyle.Critical, "系统提示")
                End
            End If

            Me.Invoke(delegateDecompression, 5)
            If Not System.IO.File.Exists(strLocalPath) Then
                MsgBox("未找到升级文件,无法解压!", MsgBoxStyle.Critical, "系统提示")
                End
            End If

            '如果本地已经存在升级文件列表文件夹,则先删除
            If Directory.Exists(strUpdatePath) Then Directory.Delete(strUpdatePath, True)
            ' Deleting the folder first means stale files from an earlier run cannot be copied
            ' over the application.
            Me.Invoke(delegateDecompression, 20)

            If Not Directory.Exists(strUpdatePath) Then Directory.CreateDirectory(strUpdatePath)
            Me.Invoke(delegateDecompression, 50)

            '解压文件至新建的升级文件包夹之下
            If Not DecompressionFolder(strLocalPath, strUpdatePath) Then
                MsgBox("升级文件解压失败!", MsgBoxStyle.Critical, "系统提示")
                End
            End If

            Me.Invoke(delegateDecompression, 80)
            ' The package is removed once extracted, so a later run fetches or copies it afresh,
            ' since btnSelect copies only when the file is absent.
            If System.IO.File.Exists(strLocalPath) Then System.IO.File.Delete(strLocalPath)
            Me.Invoke(delegateDecompression, 100)

            Me.Invoke(delegateClose, 10)
            ' Process names are compared upper-cased with strAppName, which carries no extension,
            ' the same way ProcessName reports names.
            Dim processList As System.Diagnostics.Process() = System.Diagnostics.Process.GetProcesses
            Me.Invoke(delegateClose, 30)

            For Each runningProcess As System.Diagnostics.Process In processList
                If runningProcess.ProcessName.ToUpper = strAppName Then
                    runningProcess.Kill()
                End If
            Next
            Me.Invoke(delegateClose, 50)
            ' The one-second pause lets killed processes exit before copying overwrites their
            ' executables.
            System.Threading.Thread.Sleep(1000)
            Me.Invoke(delegateClose, 100)

            '复制升级文件
            Me.Invoke(delegateCopy, 10)
            ' Copies the extracted tree into the startup folder and overwrites files of the same
            ' name. Destination files that are not in the package remain.
            If Not CopyDirectory(strUpdatePath, oldUpdatePath) Then
                MsgBox("复制升级文件失败!", MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, "系统提示")
                End
            End If
            Me.Invoke(delegateCopy, 80)

            '重新启动旧版本
            If File.Exists(oldUpdatePath + strAppName + ".exe") Then
                ' Relaunches the freshly copied executable. The End below terminates this updater
                ' whether or not the launch happened.
                System.Diagnostics.Process.Start(oldUpdatePath + strAppName + ".exe")
            Else
                MsgBox("未找到文件" + strAppName + ".exe,程序启动失败!")
            End If
            Me.Invoke(delegateCopy, 100)

            End
        Catch ex As Exception
            MsgBox("自动升级失败!" + ex.ToString.Trim, MsgBoxStyle.Critical, "系统提示")
            End
        End Try
    End Sub

    ''' <summary>
    ''' Streams strLocalPath to strServerPath plus the file name with an HTTP PUT using the current
    ''' Windows credentials. It returns True only for status Created or OK, and False for any other
    ''' status or for an exception, which is shown first.
    ''' </summary>
    Private Function uploadFile() As Boolean
        Try
            Me.Invoke(New MethodInvoker(Sub() lblInfo.Text = "正在上传文件: " & strFileName + " ,请稍后..."))
            Dim delegate1 As New DownLoadTextDg(AddressOf Me.DownLoadText)

            Dim uploadUri As New Uri(strServerPath + strFileName)
            Dim myWebReq As HttpWebRequest = CType(WebRequest.Create(uploadUri), HttpWebRequest)

            Dim fs As New FileStream(strLocalPath, FileMode.Open, FileAccess.Read)
            Dim intLocalLength As Long = fs.Length '本地文件长度
            Dim percent As Integer = 0 '辅助文件进度条的变量
            myWebReq.Timeout = 5 * 60 * 1000 '设置超时值为5分钟
            myWebReq.Method = "PUT"
            myWebReq.UseDefaultCredentials = True '使用系统默认的帐号信息
            myWebReq.KeepAlive = True '设置连接是否可以持续
            myWebReq.ContentLength = intLocalLength '把本地文件的长度赋给请求头

            ' Progress calls pass IsDownLoad False, so DownLoadText labels the text as an upload
            ' and hides the speed label; speed is always 0 here.
            Me.Invoke(delegate1, intLocalLength, 0, 0, 0, False)

            '写文件流
            Dim postStream As Stream = myWebReq.GetRequestStream
            Dim intLength As Long = 0
            ' The bound of 1024 makes a 1025-byte buffer per read.
            Dim bContent(1024) As Byte
            Dim n As Integer = fs.Read(bContent, 0, bContent.Length)
            While n > 0
                intLength = n + intLength
                postStream.Write(bContent, 0, n)
                n = fs.Read(bContent, 0, bContent.Length)

                ' Example: 51,250 of 102,500 bytes sent gives 50. A zero-length file never reaches
                ' this division, because the loop runs only after Read returns data.
                percent = CInt(intLength / intLocalLength * 100)
                Me.Invoke(delegate1, intLocalLength, CInt(intLength), percent, 0, False)
            End While

            fs.Close()
            postStream.Close()
            postStream.Dispose()

            Me.Invoke(delegate1, intLocalLength, CInt(intLength), 100, 0, True)

            ' GetResponse is called after the request stream is closed, so the server has the
            ' complete body before it answers.
            Dim webResp As HttpWebResponse = CType(myWebReq.GetResponse(), System.Net.HttpWebResponse)
            Dim strState As String = webResp.StatusCode.ToString().Trim().ToUpper
            webResp.Close()
            If (strState = "CREATED") Or (strState = "OK") Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            MsgBox(ex.ToString.Trim, MsgBoxStyle.Exclamation, "系统提示")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Downloads a URL into strLocalPath, overwriting it, and returns True on success. Errors are
    ''' appended to Error.txt through WriteErrorTextNew rather than shown, so the caller can fall
    ''' back to the backup URL without a dialog.
    ''' </summary>
    Private Function downLoadFile(ByVal strDownLoadUrl As String) As Boolean
        Dim myWebResp As HttpWebResponse = Nothing
        Dim localFileStream As Stream = Nothing
        Try
            Dim delegate1 As New DownLoadTextDg(AddressOf Me.DownLoadText)
            Dim myWebReq As HttpWebRequest = CType(WebRequest.Create(strDownLoadUrl), HttpWebRequest)
            myWebResp = CType(myWebReq.GetResponse(), System.Net.HttpWebResponse)

            Dim t As System.Diagnostics.Stopwatch = New System.Diagnostics.Stopwatch()
            Dim percent As Integer = 0 '保存进度条的变量
            ' The value -1 marks speed as not yet measured, and DownLoadText shows a "calculating"
            ' message for it.
            Dim speed As Double = -1 '保存速度
            ' ContentLength is -1 when the server sends no length.
            Dim intLength As Long = myWebResp.ContentLength '获取要下载的文件的大小
            Me.Invoke(delegate1, intLength, 0, 0, 0, True)

            Dim mystream As Stream = myWebResp.GetResponseStream()
            localFileStream = New FileStream(strLocalPath, FileMode.Create)

            Dim size As Long = 0 '保存长度
            Dim lastSize As Long = 0 '辅助长度

            Dim bContent(1024) As Byte
            Dim i As Integer = 0
            Dim n As Integer = mystream.Read(bContent, 0, bContent.Length)
            t.Start()
            While n > 0
                size = n + size
                localFileStream.Write(bContent, 0, n)
                i = i + 1

                ' Every 200 reads, speed and percent are recomputed, and resetting lastSize and
                ' the stopwatch makes each figure cover only the latest batch. Example: 200,000
                ' bytes in 0.5 s gives 400,000 bytes/s, shown as 390.63 KB/S.
                If i = 200 Then
                    t.Stop()
                    speed = (size - lastSize) / (t.ElapsedMilliseconds / 1000) '主要观察到下载速度的变动很快 
                    If intLength > 0 Then percent = CInt(size / intLength * 100) '服务器未给出长度(-1)时不计算进度
                    Me.Invoke(delegate1, intLength, CInt(size), percent, speed, True)
                    lastSize = size
                    i = 0
                    t.Reset()
                    t.Start()
                End If
                n = mystream.Read(bContent, 0, bContent.Length)
            End While

            ' The final update forces 100% and speed 0, even when no length was known.
            Me.Invoke(delegate1, intLength, CInt(size), 100, 0, True)
            localFileStream.Close()
            mystream.Close()
            Return True
        Catch ex As Exception
            WriteErrorTextNew("下载升级文件", ex.ToString.Trim)
            Return False
        Finally
            '下载中途出错时也关闭文件和响应, 备用路径才能重新写入同一文件
            If localFileStream IsNot Nothing Then localFileStream.Close()
            If myWebResp IsNot Nothing Then myWebResp.Close()
        End Try
    End Function

    ''' <summary>
    ''' Runs on the UI thread via Invoke. Byte counts are divided by 1024 and rounded to two
    ''' decimals, so a length of 102,500 shows as "100.1 KB".
    ''' </summary>
    Public Sub DownLoadText(ByVal length As Long, ByVal position As Integer, ByVal percent As Integer, ByVal speed As Double, Optional ByVal IsDownLoad As Boolean = True)
        Dim strText As String = "下载"
        If Not IsDownLoad Then
            strText = "上传"
            lblSpeed.Visible = False
        End If

        ' Setting Value outside Pgb's Minimum to Maximum range throws, so percent must stay inside
        ' it.
        Pgb.Value = percent
        lblFileSize.Text = "文件大小: " + CType(Math.Round(length / 1024, 2), String) + " KB"
        lblDownLoading.Text = "已" + strText + ": " + CType(Math.Round(position / 1024, 2), String) + " KB" + " / " + CType(Math.Round(length / 1024, 2), String) + "KB (" + CType(Pgb.Value, String) + "%)"

        ' Only the exact sentinel -1 shows the calculating text. Uploads pass 0, but they hide
        ' this label.
        If speed = -1 Then
            lblSpeed.Text = "下载速度: " + "正在计算..."
        Else
            lblSpeed.Text = "下载速度: " + CType(Math.Round(speed / 1024, 2), String) + " KB/S"
        End If
    End Sub

    ''' <summary>
    ''' This method and the three below share one pattern: set the bar, hide the speed and detail
    ''' labels, set the stage message, and at 100 reveal the detail label with a completion text.
    ''' </summary>
    Public Sub UploadText(ByVal percent As Integer)
        Pgb.Value = percent
        lblSpeed.Visible = False
        lblDownLoading.Visible = False
        lblInfo.Text = "正在上传文件: " & strFileName + " ,请稍后..."

        If percent = 100 Then
            lblDownLoading.Visible = True
            lblDownLoading.Text = "文件上传成功..."
        End If
    End Sub

    Public Sub DecompressionText(ByVal percent As Integer)
        Pgb.Value = percent
        lblSpeed.Visible = False
        lblDownLoading.Visible = False
        lblInfo.Text = "正在解压文件: " & strFileName + " ,请稍后..."

        If percent = 100 Then
            lblDownLoading.Visible = True
            lblDownLoading.Text = "文件解压成功..."
        End If
    End Sub

    ''' <summary>
    ''' The stage texts use strAppName, so updateApp must have set it before these are invoked.
    ''' </summary>
    Public Sub CloseText(ByVal percent As Integer)
        Pgb.Value = percent
        lblSpeed.Visible = False
        lblDownLoading.Visible = False
        lblInfo.Text = "正在关闭正在运行的 " + strAppName + " 程序,请稍后..."

        If percent = 100 Then
            lblDownLoading.Visible = True
            lblDownLoading.Text = strAppName + " 程序已关闭..."
        End If
    End Sub

    Public Sub CopyText(ByVal percent As Integer)
        Pgb.Value = percent
        lblSpeed.Visible = False
        lblDownLoading.Visible = False
        lblInfo.Text = "正在复制文件,请稍后..."

        If percent = 100 Then
            lblDownLoading.Visible = True
            lblDownLoading.Text = "文件复制成功,正在重新启动" + strAppName + "程序,请稍后..."
        End If
    End Sub

    '将文件夹strUpdatePath复制到当前程序启动文件夹Application.StartupPath + "\"之下
    Public Function CopyDirectory(ByVal sourcePath As String, ByVal desPath As String) As Boolean
        Try
            ' Trailing backslashes let the plain concatenations below build the child paths.
            If Not sourcePath.EndsWith("\") Then sourcePath = sourcePath + "\"
            If Not desPath.EndsWith("\") Then desPath = desPath + "\"
            Dim chldNames As String() = Directory.GetDirectories(sourcePath)
            Dim fileNames As String() = Directory.GetFiles(sourcePath)

            '首先对文件进行复制
            For Each fileName As String In fileNames
                ' The True argument overwrites existing files. Any copy that throws makes this
                ' call return False.
                File.Copy(fileName, desPath & Path.GetFileName(fileName), True)
            Next

            '然后遍历绝对路径,分别对其中的文件进行复制
            For Each chldName As String In chldNames
                ' Both branches recurse into the child folder; the only difference is creating the
                ' folder first when it is missing.
                If Directory.Exists(desPath & Path.GetFileName(chldName)) Then

                    '文件夹已经存在,直接复制
                    CopyDirectory(chldName, desPath & Path.GetFileName(chldName))

                Else

                    '文件夹不存在,先创建文件夹,再进行文件复制
                    Directory.CreateDirectory(desPath & Path.GetFileName(chldName))
                    CopyDirectory(chldName, desPath & Path.GetFileName(chldName))

                End If
            Next

            Return True
        Catch ex As Exception
            MsgBox(ex.ToString().Trim(), MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, "系统提示")
            Return False
        End Try
    End Function

    '解压缩单个文件.fullpath文件路径 strDestFolder文件存放目录
    Public Function DecompressionFolder(ByVal fullpath As String, ByVal strDestFolder As String) As Boolean
        Try
            ' Opens the package with C1Zip, sets the password so encrypted entries can be read,
            ' and extracts every entry into the destination with its folder structure.
            Dim mZip As New C1ZipFile
            mZip.Open(fullpath.Trim())
            mZip.Password = "YOUR_ZIP_PASSWORD"
            mZip.Entries.ExtractFolder(strDestFolder.Trim())
            mZip.Close()
            Return True
        Catch ex As Exception
            MsgBox(ex.ToString().Trim(), MsgBoxStyle.Critical, "系统提示")
            Return False
        End Try
    End Function

    '选择本地路径中的升级文件
    Private Sub btnSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelect.Click
        ' Manual mode: the chosen zip is placed in the startup folder, and the normal update path
        ' starts from there.
        Dim fileDialog As New OpenFileDialog

        fileDialog.Multiselect = False '不允许选择多文件
        fileDialog.Filter = "ZIP|*.ZIP"  '筛选文件
        fileDialog.ShowDialog() '打开文件选择框

        ' Cancelling the dialog leaves FileName empty, so nothing further happens.
        txtPath.Text = fileDialog.FileName
        If txtPath.Text.Trim.Length > 0 Then
            strFileName = Path.GetFileName(fileDialog.FileName.Trim)
            ' The copy is skipped when a file of the same name is already in the startup folder,
            ' and that existing file is the one extracted.
            If Not System.IO.File.Exists(Application.StartupPath + "\" + strFileName) Then
                System.IO.File.Copy(txtPath.Text.Trim, Application.StartupPath + "\" + strFileName, True)
            End If

            ' Switches to progress mode before the worker starts.
            showControl(True)
            Call Me.updateApp()
        End If
    End Sub

    '新写错误日志到相应文件
    Public Sub WriteErrorTextNew(ByVal Modu As String, ByVal ErrorText As String)
        ' Appends a delimited block with the module, time and error text to Error.txt in the
        ' startup folder. Any failure is swallowed, so logging never interrupts the caller.
        Try
            Dim FilePath As String = Application.StartupPath + "\"

            Dim FileName As String = "Error.txt"
            Dim errorFile As String = FilePath + FileName

            If Not System.IO.File.Exists(errorFile) Then
                ' Creates the file empty when it does not exist yet; the StreamWriter below then
                ' appends to it.
                System.IO.File.WriteAllText(errorFile, "", Encoding.GetEncoding("gb2312"))
            End If

            Using sw As New StreamWriter(errorFile, True)
                sw.WriteLine("*****************************************************************************************************")
                sw.WriteLine("Module      ：" & Modu + NewLine)
                sw.WriteLine("DateTime    ：" & Now & NewLine)
                sw.WriteLine("Error Reason：" & ErrorText)
                sw.WriteLine("*****************************************************************************************************")
                sw.WriteLine("")
                sw.Close()
            End Using
        Catch ex As Exception

        End Try
    End Sub
End Class
