' Stand-in for the maker's web server and the licence vendor's web service, on 127.0.0.1:
' a GET serves a file of the folder given; a POST is answered as the licence service, which
' always refuses. Usage: WebHost.exe port folder
Imports System.Net

Public Module WebHost

    Sub Main(args As String())
        Start(CInt(args(0)), args(1))
        Console.WriteLine("Serving {0} on http://127.0.0.1:{1}/ (Ctrl+C stops)", IO.Path.GetFullPath(args(1)), args(0))
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    ''' <summary>Answers requests on a background thread until the listener is stopped.</summary>
    Public Function Start(port As Integer, folder As String) As HttpListener
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Start()
        Dim serve = Sub()
                        Do While listener.IsListening
                            Try
                                answer(listener.GetContext(), folder)
                            Catch ex As HttpListenerException
                            Catch ex As ObjectDisposedException
                            End Try
                        Loop
                    End Sub
        Dim thread As New Threading.Thread(serve) With {.IsBackground = True}
        thread.Start()
        Return listener
    End Function

    Private Sub answer(context As HttpListenerContext, folder As String)
        Dim body As Byte() = Nothing
        If context.Request.HttpMethod = "POST" Then
            body = Text.Encoding.UTF8.GetBytes(refusal)
            context.Response.ContentType = "text/xml; charset=utf-8"
        Else
            Dim file = IO.Path.Combine(folder, context.Request.Url.AbsolutePath.TrimStart("/"c))
            If IO.File.Exists(file) Then body = IO.File.ReadAllBytes(file) Else context.Response.StatusCode = 404
        End If
        If body IsNot Nothing Then context.Response.OutputStream.Write(body, 0, body.Length)
        context.Response.Close()
    End Sub

    ''' <summary>The service's answer to an update check: refused, with no action to take.</summary>
    Private ReadOnly refusal As String =
        "<?xml version=""1.0"" encoding=""utf-8""?><soap12:Envelope xmlns:soap12=""http://www.w3.org/2003/05/soap-envelope""><soap12:Body>" &
        "<UpdateCheckResponse><UpdateCheckResult><LicenseUpdateCheck xmlns="""">" &
        "<Status>Refused</Status><ResultCode>REFUSED</ResultCode><VersionString></VersionString><LatestFreeVersion></LatestFreeVersion>" &
        "<ShortMessage>The licence service stand-in refuses every request.</ShortMessage>" &
        "<URLInfo></URLInfo><URLFileServerName></URLFileServerName><ActionToTake></ActionToTake>" &
        "</LicenseUpdateCheck></UpdateCheckResult></UpdateCheckResponse></soap12:Body></soap12:Envelope>"
End Module
