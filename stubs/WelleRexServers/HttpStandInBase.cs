// Stand-in helper: a small HTTP listener on 127.0.0.1 shared by the project-management API and the translation stand-in.
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace WelleRexServers
{
    /// <summary>Listens on http://127.0.0.1:port/ only and hands every request to Handle.</summary>
    public abstract class HttpStandInBase : IDisposable
    {
        /// <summary>
        /// Start binds the listener to the loopback prefix and runs a background loop that hands
        /// each request to a thread-pool worker. The worker reads the whole body, calls Handle and
        /// writes its JSON, or status 500 with the exception message, then closes the response.
        /// </summary>
        private readonly HttpListener m_listener = new HttpListener();
        private Thread m_thread;

        public int Port { get; private set; }

        /// <summary>Base address for the callers, e.g. http://127.0.0.1:5123/</summary>
        public string BaseUrl => $"http://127.0.0.1:{Port}/";

        /// <summary>Starts listening; port 0 picks a free port.</summary>
        public void Start(int port = 0)
        {
            if (port == 0)
            {
                var probe = new TcpListener(IPAddress.Loopback, 0);
                probe.Start();
                port = ((IPEndPoint)probe.LocalEndpoint).Port;
                probe.Stop();
            }
            Port = port;
            m_listener.Prefixes.Add(BaseUrl);
            m_listener.Start();
            m_thread = new Thread(Loop) { IsBackground = true, Name = GetType().Name };
            m_thread.Start();
        }

        private void Loop()
        {
            while (m_listener.IsListening)
            {
                HttpListenerContext ctx;
                try { ctx = m_listener.GetContext(); }
                catch (Exception) { return; }
                ThreadPool.QueueUserWorkItem(_ => Serve(ctx));
            }
        }

        private void Serve(HttpListenerContext ctx)
        {
            try
            {
                byte[] body;
                using (var ms = new MemoryStream())
                {
                    ctx.Request.InputStream.CopyTo(ms);
                    body = ms.ToArray();
                }
                var (status, json) = Handle(ctx.Request, body);
                var data = Encoding.UTF8.GetBytes(json ?? "");
                ctx.Response.StatusCode = status;
                ctx.Response.ContentType = "application/json; charset=utf-8";
                ctx.Response.ContentLength64 = data.Length;
                ctx.Response.OutputStream.Write(data, 0, data.Length);
            }
            catch (Exception ex)
            {
                try
                {
                    ctx.Response.StatusCode = 500;
                    var data = Encoding.UTF8.GetBytes(ex.Message);
                    ctx.Response.OutputStream.Write(data, 0, data.Length);
                }
                catch (Exception) { }
            }
            finally
            {
                try { ctx.Response.Close(); } catch (Exception) { }
            }
        }

        /// <summary>Returns status code and JSON body for one request.</summary>
        protected abstract (int status, string json) Handle(HttpListenerRequest request, byte[] body);

        public void Dispose()
        {
            try { m_listener.Stop(); m_listener.Close(); } catch (Exception) { }
        }
    }
}
