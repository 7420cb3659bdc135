// Stands in for SQL Server: the TCP listener on 127.0.0.1, one thread per TDS connection.
using System;
using System.Net;
using System.Net.Sockets;
using System.Threading;

namespace SqlServerStandIn
{
    public sealed class TdsServer
    {
        readonly string _dataFolder;
        TcpListener? _listener;

        public TdsServer(string dataFolder) { _dataFolder = dataFolder; }

        public int Port => ((IPEndPoint)_listener!.LocalEndpoint).Port;

        public void Start(int port)
        {
            _listener = new TcpListener(IPAddress.Loopback, port);
            _listener.Start();
        }

        /// <summary>Accepts clients until the listener stops; each connection runs on its own thread.</summary>
        public void Run()
        {
            while (true)
            {
                TcpClient client;
                try { client = _listener!.AcceptTcpClient(); }
                catch (SocketException) { return; }
                catch (ObjectDisposedException) { return; }
                client.NoDelay = true;
                var t = new Thread(() => new TdsConnection(client, _dataFolder).Run()) { IsBackground = true, Name = "tds" };
                t.Start();
            }
        }
    }
}
