/*
 * Stands in for the web by listening on a loopback port and setting it as the process-wide proxy.
 * Every connection gets the same response. The constructor starts the listener, publishes its port
 * as the proxy, then starts the accept loop in the background. Disposing stops the listener.
 */
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading.Tasks;

namespace BirthYear.Tests
{
    /// <summary>
    /// Serves one page from 127.0.0.1 as the default web proxy, so the fixed address in
    /// clsBirthYear is answered here and no other machine is called.
    /// </summary>
    sealed class PageServer : IDisposable
    {
        /// <summary>
        /// Port 0 lets the system pick a free port. It is read back from LocalEndpoint after Start.
        /// </summary>
        private readonly TcpListener m_Listener = new TcpListener(IPAddress.Loopback, 0);

        public PageServer(string Page, string Status = "200 OK")
        {
            m_Listener.Start();
            WebRequest.DefaultWebProxy = new WebProxy("http://127.0.0.1:" + ((IPEndPoint)m_Listener.LocalEndpoint).Port);
            Task.Run(() => Serve(Page, Status));
        }

        private async Task Serve(string Page, string Status)
        {
            // Each pass answers one connection. The loop ends only when Stop makes the pending
            // accept throw.
            while (true)
            {
                using TcpClient client = await m_Listener.AcceptTcpClientAsync();
                NetworkStream stream = client.GetStream();
                StreamReader reader = new StreamReader(stream);
                // Reads the request line and headers up to the blank line or end of stream. Their
                // content is ignored.
                while (!string.IsNullOrEmpty(await reader.ReadLineAsync())) { }
                byte[] body = Encoding.UTF8.GetBytes(Page);
                // Content-Length counts UTF-8 bytes of the body. Connection: close matches
                // disposing the client after each reply.
                byte[] head = Encoding.ASCII.GetBytes($"HTTP/1.1 {Status}\r\nContent-Type: text/html\r\nContent-Length: {body.Length}\r\nConnection: close\r\n\r\n");
                await stream.WriteAsync(head);
                await stream.WriteAsync(body);
            }
        }

        public void Dispose() => m_Listener.Stop();
    }
}
