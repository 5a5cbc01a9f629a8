Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

''' <summary>
''' Serves the pages of the Site folder on 127.0.0.1 at a free port.
''' </summary>
Public NotInheritable Class TestSite
    Implements IDisposable

    ''' <summary>
    ''' Serves files from the Site folder next to the running assembly over HTTP, on a loopback port
    ''' chosen at runtime. The constructor finds a free port, starts the listener, then starts a
    ''' background thread that answers requests one at a time until Dispose closes the listener,
    ''' making GetContext throw and ending the thread.
    ''' </summary>
    Private ReadOnly listener As New HttpListener()
    Private ReadOnly root As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Site")

    Public Sub New()
        ' Port 0 lets the system pick an unused port, which is read back and released so
        ' HttpListener can bind it.
        Dim socket As New TcpListener(IPAddress.Loopback, 0)
        socket.Start()
        Dim port As Integer = CType(socket.LocalEndpoint, IPEndPoint).Port
        socket.Stop()
        Url = "http://127.0.0.1:" & port & "/"
        listener.Prefixes.Add(Url)
        listener.Start()
        Dim server As New Thread(AddressOf Serve) With {.IsBackground = True}
        server.Start()
    End Sub

    Public ReadOnly Property Url As String

    Private Sub Serve()
        While listener.IsListening
            Dim context As HttpListenerContext
            Try
                context = listener.GetContext()
            Catch
                Return
            End Try
            ' Trimming the leading slash keeps Path.Combine from treating the request path as
            ' rooted, so /index.html maps to Site/index.html.
            Dim file As String = Path.Combine(root, context.Request.Url.AbsolutePath.TrimStart("/"c))
            ' A missing file gets an empty body and status 404.
            Dim body As Byte() = If(IO.File.Exists(file), IO.File.ReadAllBytes(file), New Byte() {})
            context.Response.StatusCode = If(IO.File.Exists(file), 200, 404)
            ' Every response is labelled HTML, whatever the file's extension.
            context.Response.ContentType = "text/html"
            context.Response.OutputStream.Write(body, 0, body.Length)
            context.Response.Close()
        End While
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        listener.Close()
    End Sub
End Class
