''' <summary>
''' The maker's update server for the tests: on 127.0.0.1, serves the text of Files by path and 404 for any other path.
''' </summary>
Public Class UpdateServer
    Implements IDisposable

    ''' <summary>
    ''' Keys are absolute request paths such as "/update.xml". Tests write them, and Answer reads
    ''' them on the listener's thread.
    ''' </summary>
    Public ReadOnly Files As New Dictionary(Of String, String)
    ''' <summary>
    ''' Counts every request that is answered. A test asserting 0 proves the program made no
    ''' request.
    ''' </summary>
    Public Requests As Integer = 0
    ''' <summary>
    ''' HttpListener prefixes need the trailing slash.
    ''' </summary>
    Public ReadOnly Url As String = "http://127.0.0.1:" & FreePort() & "/"
    Private ReadOnly Listener As New HttpListener

    Public Sub New()
        Listener.Prefixes.Add(Url)
        Listener.Start()
        Listener.BeginGetContext(AddressOf Answer, Nothing)
    End Sub

    Public Shared Function FreePort() As Integer
        ' Port 0 lets the system choose a free port, and stopping the probe releases it for the
        ' caller.
        Dim Probe As New TcpListener(IPAddress.Loopback, 0)
        Probe.Start()
        FreePort = CType(Probe.LocalEndpoint, IPEndPoint).Port
        Probe.Stop()
    End Function

    Private Sub Answer(ByVal Result As IAsyncResult)
        Dim Context As HttpListenerContext
        Try
            ' EndGetContext throws once Dispose has closed the listener, and leaving here ends the
            ' chain of accepts.
            Context = Listener.EndGetContext(Result)
        Catch ex As Exception
            Exit Sub
        End Try
        ' The next accept is queued before this request is answered, so later requests are not
        ' held up.
        Listener.BeginGetContext(AddressOf Answer, Nothing)
        Requests += 1
        Dim Body As String = Nothing
        If Files.TryGetValue(Context.Request.Url.AbsolutePath, Body) Then
            Dim Bytes As Byte() = Text.Encoding.UTF8.GetBytes(Body)
            Context.Response.OutputStream.Write(Bytes, 0, Bytes.Length)
        Else
            Context.Response.StatusCode = 404
        End If
        ' Close sends the response, which for a 404 has an empty body.
        Context.Response.Close()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Listener.Close()
    End Sub
End Class
