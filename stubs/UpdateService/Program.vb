' Stand-in for the update web service (webservice/service.asmx) and for the web server that serves
' and takes update files, on this machine. It works from the files of its data folder:
'   updates.txt    app|version|update file name|download URL|second URL|content|regime|database flag
'   publicity.txt  app|publicity text fields
'   clients.txt    cmpno|app|version|remark, appended by uploadUpdateInfo
'   files/         served under GET /files/NAME
'   upload/        written by PUT /upload/NAME
' Start: UpdateService.exe PORT DATAFOLDER, listening on http://localhost:PORT/
Module Program
    Private ReadOnly soap As XNamespace = "http://schemas.xmlsoap.org/soap/envelope/"
    Private ReadOnly tempuri As XNamespace = "http://tempuri.org/"
    Private dataFolder As String

    Function Main(ByVal args As String()) As Integer
        If args.Length < 2 Then
            Console.Error.WriteLine("usage: UpdateService.exe PORT DATAFOLDER")
            Return 2
        End If
        dataFolder = Path.GetFullPath(args(1))
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://localhost:" & args(0) & "/")
        listener.Start()
        Console.WriteLine("listening on http://localhost:" & args(0) & "/")
        Do
            Dim context As HttpListenerContext = listener.GetContext()
            Try
                Handle(context)
            Catch ex As Exception
                Console.Error.WriteLine(ex.Message)
                context.Response.StatusCode = 500
            End Try
            context.Response.Close()
        Loop
    End Function

    Private Sub Handle(ByVal context As HttpListenerContext)
        Dim request As HttpListenerRequest = context.Request
        Dim response As HttpListenerResponse = context.Response
        Dim target As String = Uri.UnescapeDataString(request.Url.AbsolutePath)
        Dim name As String = Path.GetFileName(target)
        Console.WriteLine(request.HttpMethod & " " & target)
        If request.HttpMethod = "POST" AndAlso target.EndsWith("/service.asmx", StringComparison.OrdinalIgnoreCase) Then
            Dim body As XElement
            Using reader As New StreamReader(request.InputStream)
                body = XElement.Parse(reader.ReadToEnd()).Element(soap + "Body").Elements().First()
            End Using
            Dim answer As XElement = Operate(body)
            If answer Is Nothing Then
                response.StatusCode = 500
                answer = New XElement(soap + "Fault", New XElement("faultcode", "soap:Client"),
                                      New XElement("faultstring", "Unknown operation " & body.Name.LocalName))
            End If
            Dim xml As Byte() = Text.Encoding.UTF8.GetBytes(New XElement(soap + "Envelope",
                New XAttribute(XNamespace.Xmlns + "soap", soap), New XElement(soap + "Body", answer)).ToString())
            response.ContentType = "text/xml; charset=utf-8"
            response.ContentLength64 = xml.Length
            response.OutputStream.Write(xml, 0, xml.Length)
        ElseIf request.HttpMethod = "GET" AndAlso target.StartsWith("/files/") Then
            Dim file As String = Path.Combine(dataFolder, "files", name)
            If Not IO.File.Exists(file) Then
                response.StatusCode = 404
                Return
            End If
            Dim bytes As Byte() = IO.File.ReadAllBytes(file)
            response.ContentLength64 = bytes.Length
            response.OutputStream.Write(bytes, 0, bytes.Length)
        ElseIf request.HttpMethod = "PUT" AndAlso target.StartsWith("/upload/") Then
            Directory.CreateDirectory(Path.Combine(dataFolder, "upload"))
            Using stored As FileStream = IO.File.Create(Path.Combine(dataFolder, "upload", name))
                request.InputStream.CopyTo(stored)
            End Using
            response.StatusCode = 201
        Else
            response.StatusCode = 404
        End If
    End Sub

    ' The answer element of a SOAP operation, or Nothing for an operation the service does not have.
    Private Function Operate(ByVal body As XElement) As XElement
        Dim op As String = body.Name.LocalName
        Dim arg = Function(param As String) CStr(body.Element(tempuri + param))
        Dim result As String
        Select Case op
            Case "getUpdateInfo"
                result = LineOf("updates.txt", arg("strAppName"))
            Case "getNewVersion"
                result = LineOf("updates.txt", arg("strAppName")).Split("|"c)(0)
            Case "getPublicity"
                result = LineOf("publicity.txt", arg("strAppName"))
            Case "uploadUpdateInfo"
                Try
                    IO.File.AppendAllText(Path.Combine(dataFolder, "clients.txt"), String.Join("|", arg("strCmpno"),
                        arg("strAppName"), arg("strVersion"), arg("strRemark")) & Environment.NewLine)
                    result = "T"
                Catch ex As Exception
                    result = "F"
                End Try
            Case Else
                Return Nothing
        End Select
        Return New XElement(tempuri + (op & "Response"), New XElement(tempuri + (op & "Result"), result))
    End Function

    ' The line of a data file whose first field is the application's name, less that field; "" when there is none.
    Private Function LineOf(ByVal fileName As String, ByVal appName As String) As String
        Dim file As String = Path.Combine(dataFolder, fileName)
        If Not IO.File.Exists(file) Then Return ""
        For Each line As String In IO.File.ReadAllLines(file)
            If line.Split("|"c)(0) = appName Then Return line.Substring(line.IndexOf("|"c) + 1)
        Next
        Return ""
    End Function
End Module
