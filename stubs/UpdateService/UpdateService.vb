' Stand-in for the update web service that src/EWS/Reference.vb is the client of; not the real
' service. It listens on 127.0.0.1 only and answers the two SOAP 1.1 calls the updater makes:
' GetUpdateUrl (the URL of the update folder it serves, taken from its own address) and IniFileOku
' (the values of its settings file in order, "|" between them). It serves the files of its update
' folder under /update/ over HTTP GET, with their Content-Length.
' Start: mono UpdateService.exe <port> <update folder> <settings file>
Public Module UpdateService

    Public Sub Main(ByVal args() As String)
        Start(CInt(args(0)), args(1), args(2))
        Console.WriteLine("Update service stand-in listening on http://127.0.0.1:" & args(0) & "/")
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    ' Listens until the returned listener is stopped.
    Public Function Start(ByVal port As Integer, ByVal updateFolder As String, ByVal settingsFile As String) As HttpListener
        Dim listener As New HttpListener
        listener.Prefixes.Add(String.Format("http://127.0.0.1:{0}/", port))
        listener.Start()
        Dim serve As New Threading.Thread(
            Sub()
                While listener.IsListening
                    Try
                        Answer(listener.GetContext(), updateFolder, settingsFile)
                    Catch ex As Exception When listener.IsListening
                        Console.Error.WriteLine(ex.Message)
                    Catch ex As Exception
                    End Try
                End While
            End Sub)
        serve.IsBackground = True
        serve.Start()
        Return listener
    End Function

    Private Sub Answer(ByVal context As HttpListenerContext, ByVal updateFolder As String, ByVal settingsFile As String)
        Dim request As HttpListenerRequest = context.Request
        Dim response As HttpListenerResponse = context.Response
        Dim body() As Byte = {}
        If request.HttpMethod = "POST" Then
            Dim method As String = If(request.Headers("SOAPAction"), "").Trim(""""c).Replace("http://tempuri.org/", "")
            Dim result As String = Nothing
            Select Case method
                Case "GetUpdateUrl"
                    result = request.Url.GetLeftPart(UriPartial.Authority) & "/update/"
                Case "IniFileOku"
                    result = String.Join("|", From line In File.ReadAllLines(settingsFile)
                                              Where line.Contains("=")
                                              Select line.Substring(line.IndexOf("="c) + 1).Trim())
                Case Else
                    response.StatusCode = 500
            End Select
            If result IsNot Nothing Then
                body = Text.Encoding.UTF8.GetBytes(String.Format(
                    "<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/"">" &
                    "<soap:Body><{0}Response xmlns=""http://tempuri.org/""><{0}Result>{1}</{0}Result></{0}Response></soap:Body></soap:Envelope>",
                    method, Security.SecurityElement.Escape(result)))
                response.ContentType = "text/xml; charset=utf-8"
            End If
        Else
            Dim servedFile As String = Path.Combine(updateFolder, Path.GetFileName(request.Url.AbsolutePath))
            If request.Url.AbsolutePath.StartsWith("/update/") AndAlso File.Exists(servedFile) Then
                body = File.ReadAllBytes(servedFile)
            Else
                response.StatusCode = 404
            End If
        End If
        response.ContentLength64 = body.Length
        response.OutputStream.Write(body, 0, body.Length)
        response.Close()
    End Sub

End Module
