' Stand-in for the vendor's update web service (srvSpanky.asmx), for runs and tests here.
' Usage: SpankyService.exe <port> <datadir>   (port 0 takes a free one). It prints its URL,
' http://127.0.0.1:<port>/srvSpanky.asmx, and serves until stdin closes or the process is ended.
' The .asmx runs in Mono's System.Web hosted in-process behind an HttpListener on 127.0.0.1;
' GET /files/<name> serves the files in <datadir>/files. Service.vb answers the web methods.

Public Module Program

    Public Function Main(args() As String) As Integer
        If args.Length < 2 Then
            Console.Error.WriteLine("usage: SpankyService.exe <port> <datadir>")
            Return 2
        End If
        Dim port As Integer = CInt(args(0))
        If port = 0 Then
            Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
            probe.Start()
            port = CType(probe.LocalEndpoint, IPEndPoint).Port
            probe.Stop()
        End If
        Dim dataDir As String = Path.GetFullPath(args(1))
        Dim baseUrl As String = "http://127.0.0.1:" & port & "/"
        ' ASP.NET loads the application's assemblies from its bin folder only: a fresh application
        ' folder holds the .asmx and a copy of these assemblies, all named .dll as it wants.
        Dim appDir As String = Path.Combine(Path.GetTempPath(), "SpankyService-" & Process.GetCurrentProcess().Id)
        Directory.CreateDirectory(Path.Combine(appDir, "bin"))
        File.WriteAllText(Path.Combine(appDir, "srvSpanky.asmx"), "<%@ WebService Language=""VB"" Class=""SpankyService.Service"" %>")
        For Each dll As String In {GetType(Program).Assembly.Location, GetType(srvSpanky).Assembly.Location}
            File.Copy(dll, Path.Combine(appDir, "bin", Path.GetFileNameWithoutExtension(dll) & ".dll"), True)
        Next
        Dim host As AsmxHost = CType(ApplicationHost.CreateApplicationHost(GetType(AsmxHost), "/", appDir), AsmxHost)
        host.Configure(dataDir, baseUrl)
        Dim listener As New HttpListener()
        listener.Prefixes.Add(baseUrl)
        listener.Start()
        Console.WriteLine(baseUrl & "srvSpanky.asmx")
        Console.Out.Flush()
        Dim t As New Threading.Thread(Sub()
                                          While listener.IsListening
                                              Dim ctx As HttpListenerContext = listener.GetContext()
                                              Threading.ThreadPool.QueueUserWorkItem(Sub() Serve(ctx, host, dataDir))
                                          End While
                                      End Sub)
        t.IsBackground = True
        t.Start()
        Console.In.ReadToEnd()
        listener.Stop()
        Try
            Directory.Delete(appDir, True)
        Catch ex As IOException
        End Try
        Return 0
    End Function

    Private Sub Serve(ctx As HttpListenerContext, host As AsmxHost, dataDir As String)
        Dim req As HttpListenerRequest = ctx.Request
        Dim res As HttpListenerResponse = ctx.Response
        Try
            Dim urlPath As String = Uri.UnescapeDataString(req.Url.AbsolutePath)
            If urlPath.StartsWith("/files/", StringComparison.OrdinalIgnoreCase) Then
                Dim file As String = Path.Combine(dataDir, "files", Path.GetFileName(urlPath))
                If Not IO.File.Exists(file) Then
                    res.StatusCode = 404
                Else
                    Dim bytes() As Byte = IO.File.ReadAllBytes(file)
                    res.ContentType = "application/octet-stream"
                    res.ContentLength64 = bytes.Length
                    If req.HttpMethod <> "HEAD" Then res.OutputStream.Write(bytes, 0, bytes.Length)
                End If
            Else
                Dim body As New MemoryStream()
                req.InputStream.CopyTo(body)
                Dim answer As AsmxAnswer = host.Process(req.HttpMethod, urlPath.TrimStart("/"c), req.Url.Query.TrimStart("?"c),
                                                         body.ToArray(), req.ContentType, req.Headers("SOAPAction"))
                res.StatusCode = answer.Status
                If answer.ContentType IsNot Nothing Then res.ContentType = answer.ContentType
                res.ContentLength64 = answer.Body.Length
                res.OutputStream.Write(answer.Body, 0, answer.Body.Length)
            End If
        Catch ex As Exception
            Console.Error.WriteLine(ex.ToString())
            res.StatusCode = 500
        Finally
            res.Close()
        End Try
    End Sub

End Module

<Serializable()>
Public Class AsmxAnswer
    Public Status As Integer = 200
    Public ContentType As String
    Public Body() As Byte
End Class

''' <summary>Lives in the ASP.NET application domain and runs one request through HttpRuntime.</summary>
Public Class AsmxHost
    Inherits MarshalByRefObject

    Public Sub Configure(dataDir As String, baseUrl As String)
        Service.DataDir = dataDir
        Service.BaseUrl = baseUrl
    End Sub

    Public Function Process(verb As String, page As String, query As String, body() As Byte, contentType As String, soapAction As String) As AsmxAnswer
        Dim wr As New WorkerRequest(page, query, verb, body, contentType, soapAction)
        HttpRuntime.ProcessRequest(wr)
        wr.Done.WaitOne()
        Return New AsmxAnswer With {.Status = wr.Status, .ContentType = wr.ContentType, .Body = wr.Output.ToArray()}
    End Function

    Public Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function

End Class

Friend Class WorkerRequest
    Inherits SimpleWorkerRequest

    Private ReadOnly _Verb As String, _Body() As Byte, _ContentType As String, _SoapAction As String
    Public ReadOnly Output As New MemoryStream()
    Public ReadOnly Done As New Threading.ManualResetEvent(False)
    Public Status As Integer = 200
    Public ContentType As String

    Public Sub New(page As String, query As String, verb As String, body() As Byte, contentType As String, soapAction As String)
        MyBase.New(page, query, TextWriter.Null)
        _Verb = verb : _Body = body : _ContentType = contentType : _SoapAction = soapAction
    End Sub

    Public Overrides Function GetHttpVerbName() As String
        Return _Verb
    End Function

    Public Overrides Function GetKnownRequestHeader(index As Integer) As String
        If index = HeaderContentType Then Return _ContentType
        If index = HeaderContentLength Then Return _Body.Length.ToString()
        Return Nothing
    End Function

    Public Overrides Function GetUnknownRequestHeader(name As String) As String
        Return If(String.Equals(name, "SOAPAction", StringComparison.OrdinalIgnoreCase), _SoapAction, Nothing)
    End Function

    Public Overrides Function GetUnknownRequestHeaders() As String()()
        If _SoapAction Is Nothing Then Return Nothing
        Return {New String() {"SOAPAction", _SoapAction}}
    End Function

    Public Overrides Function GetPreloadedEntityBody() As Byte()
        Return _Body
    End Function

    Public Overrides Function IsEntireEntityBodyIsPreloaded() As Boolean
        Return True
    End Function

    Public Overrides Sub SendStatus(statusCode As Integer, statusDescription As String)
        Status = statusCode
    End Sub

    Public Overrides Sub SendKnownResponseHeader(index As Integer, value As String)
        If index = HeaderContentType Then ContentType = value
    End Sub

    Public Overrides Sub SendResponseFromMemory(data() As Byte, length As Integer)
        Output.Write(data, 0, length)
    End Sub

    Public Overrides Sub EndOfRequest()
        Done.Set()
    End Sub

End Class
