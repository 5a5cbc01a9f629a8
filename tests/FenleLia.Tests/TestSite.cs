/*
 * A minimal static file server for browser tests: it serves files from the Site folder under the
 * test binaries over HTTP on the loopback address until it is disposed.
 */
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;

namespace FenleLia.Tests
{
    /// <summary>
    /// Serves the pages of the Site folder on 127.0.0.1 at a free port.
    /// </summary>
    public sealed class TestSite : IDisposable
    {
        private readonly HttpListener listener = new HttpListener();
        private readonly string root = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Site");

        public TestSite()
        {
            // Binding to port 0 lets the system pick a free port, which is read and then released
            // so HttpListener can take it.
            var socket = new TcpListener(IPAddress.Loopback, 0);
            socket.Start();
            int port = ((IPEndPoint)socket.LocalEndpoint).Port;
            socket.Stop();
            Url = "http://127.0.0.1:" + port + "/";
            listener.Prefixes.Add(Url);
            listener.Start();
            // Requests are handled one at a time on a background thread, which does not keep the
            // test process alive.
            new Thread(Serve) { IsBackground = true }.Start();
        }

        public string Url { get; private set; }

        private void Serve()
        {
            while (listener.IsListening)
            {
                HttpListenerContext context;
                // GetContext throws once Dispose closes the listener, and that ends the loop.
                try { context = listener.GetContext(); }
                catch (Exception) { return; }

                // The URL path is taken relative to root. A missing file gets 404 with an empty
                // body, and every response is sent as text/html.
                string file = Path.Combine(root, context.Request.Url.AbsolutePath.TrimStart('/'));
                byte[] body = File.Exists(file) ? File.ReadAllBytes(file) : new byte[0];
                context.Response.StatusCode = File.Exists(file) ? 200 : 404;
                context.Response.ContentType = "text/html";
                context.Response.OutputStream.Write(body, 0, body.Length);
                context.Response.Close();
            }
        }

        public void Dispose()
        {
            listener.Close();
        }
    }
}
