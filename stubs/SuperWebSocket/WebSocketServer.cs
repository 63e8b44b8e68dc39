// Stand-in for the SuperWebSocket server that WelbeNor uses; not the real library.
// A TcpListener takes each connection, answers the RFC 6455 opening handshake and hands the
// stream to WebSocketProtocol for the framing; each session reads its messages on its own thread.
using SuperSocket.SocketBase;
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Net.WebSockets;
using System.Security.Cryptography;
using System.Text;
using System.Threading;

namespace SuperWebSocket
{
    /// <summary>
    /// Accepts each connection on its own thread and, per session, raises the connected event, then
    /// one message event per text message, then the closed event; unlike SuperWebSocket, which
    /// raises a separate event for binary data, this stub offers no such event and drops binary
    /// messages.
    /// </summary>
    public class WebSocketServer
    {
        private const string HandshakeGuid = "258EAFA5-E914-47DA-95CA-C5AB0DC85B11";
        private TcpListener listener;
        private readonly List<WebSocketSession> sessions = new List<WebSocketSession>();

        public event SessionHandler<WebSocketSession> NewSessionConnected;
        public event SessionHandler<WebSocketSession, CloseReason> SessionClosed;
        public event SessionHandler<WebSocketSession, string> NewMessageReceived;

        // The five further arguments stand for the real library's factories, filters and loaders;
        // this stand-in takes none of them.
        public bool Setup(string ip, int port, object socketServerFactory, object receiveFilterFactory,
            object logFactory, object connectionFilters, object commandLoaders)
        {
            IPAddress address;
            if (!IPAddress.TryParse(ip, out address) || port <= 0 || port > 65535)
            {
                return false;
            }
            listener = new TcpListener(address, port);
            return true;
        }

        // False when the address cannot be listened on, such as a port already in use.
        public bool Start()
        {
            try
            {
                listener.Start();
            }
            catch (SocketException)
            {
                return false;
            }
            new Thread(AcceptLoop) { IsBackground = true }.Start();
            return true;
        }

        public void Stop()
        {
            listener.Stop();
            lock (sessions)
            {
                foreach (WebSocketSession session in sessions.ToArray())
                {
                    session.Close();
                }
            }
        }

        private void AcceptLoop()
        {
            while (true)
            {
                TcpClient client;
                try
                {
                    client = listener.AcceptTcpClient();
                }
                catch (Exception)
                {
                    return;
                }
                new Thread(() => Serve(client)) { IsBackground = true }.Start();
            }
        }

        private void Serve(TcpClient client)
        {
            WebSocket socket;
            try
            {
                NetworkStream stream = client.GetStream();
                if (!Handshake(stream))
                {
                    client.Close();
                    return;
                }
                socket = WebSocketProtocol.CreateFromStream(stream, true, null, TimeSpan.FromSeconds(30));
            }
            catch (IOException)
            {
                client.Close();
                return;
            }
            WebSocketSession session = new WebSocketSession(socket, client);
            lock (sessions)
            {
                sessions.Add(session);
            }
            NewSessionConnected?.Invoke(session);
            CloseReason reason = CloseReason.ClientClosing;
            try
            {
                string message;
                while ((message = session.Receive()) != null)
                {
                    NewMessageReceived?.Invoke(session, message);
                }
            }
            catch (Exception)
            {
                reason = session.Closed ? CloseReason.ServerShutdown : CloseReason.SocketError;
            }
            lock (sessions)
            {
                sessions.Remove(session);
            }
            SessionClosed?.Invoke(session, reason);
            session.Close();
        }

        // Reads the HTTP upgrade request and answers it with Sec-WebSocket-Accept.
        private static bool Handshake(NetworkStream stream)
        {
            StringBuilder request = new StringBuilder();
            while (!request.ToString().EndsWith("\r\n\r\n"))
            {
                int b = stream.ReadByte();
                if (b < 0 || request.Length > 8192)
                {
                    return false;
                }
                request.Append((char)b);
            }
            string key = null;
            foreach (string line in request.ToString().Split(new[] { "\r\n" }, StringSplitOptions.None))
            {
                int colon = line.IndexOf(':');
                if (colon > 0 && line.Substring(0, colon).Trim().Equals("Sec-WebSocket-Key", StringComparison.OrdinalIgnoreCase))
                {
                    key = line.Substring(colon + 1).Trim();
                }
            }
            // A request without Sec-WebSocket-Key is refused, so only the RFC 6455 handshake is
            // served here, whereas SuperWebSocket also accepts the older draft handshakes that
            // send other key headers.
            if (key == null)
            {
                return false;
            }
            string accept;
            using (SHA1 sha1 = SHA1.Create())
            {
                accept = Convert.ToBase64String(sha1.ComputeHash(Encoding.ASCII.GetBytes(key + HandshakeGuid)));
            }
            byte[] response = Encoding.ASCII.GetBytes("HTTP/1.1 101 Switching Protocols\r\nUpgrade: websocket\r\n"
                + "Connection: Upgrade\r\nSec-WebSocket-Accept: " + accept + "\r\n\r\n");
            stream.Write(response, 0, response.Length);
            return true;
        }
    }

    public class WebSocketSession
    {
        private readonly WebSocket socket;
        private readonly TcpClient client;

        internal WebSocketSession(WebSocket socket, TcpClient client)
        {
            this.socket = socket;
            this.client = client;
        }

        internal bool Closed { get; private set; }

        // The next text message, or null once the client has closed the connection; binary
        // messages are passed over.
        internal string Receive()
        {
            byte[] buffer = new byte[4096];
            while (true)
            {
                MemoryStream message = new MemoryStream();
                WebSocketReceiveResult result;
                do
                {
                    result = socket.ReceiveAsync(new ArraySegment<byte>(buffer), CancellationToken.None).Result;
                    if (result.MessageType == WebSocketMessageType.Close)
                    {
                        return null;
                    }
                    message.Write(buffer, 0, result.Count);
                }
                while (!result.EndOfMessage);
                if (result.MessageType == WebSocketMessageType.Text)
                {
                    return Encoding.UTF8.GetString(message.ToArray());
                }
            }
        }

        public void Send(string message)
        {
            byte[] data = Encoding.UTF8.GetBytes(message);
            socket.SendAsync(new ArraySegment<byte>(data), WebSocketMessageType.Text, true, CancellationToken.None).Wait();
        }

        public void Close()
        {
            if (Closed)
            {
                return;
            }
            Closed = true;
            try
            {
                if (socket.State == WebSocketState.Open || socket.State == WebSocketState.CloseReceived)
                {
                    socket.CloseOutputAsync(WebSocketCloseStatus.NormalClosure, "", CancellationToken.None).Wait(1000);
                }
            }
            catch (Exception)
            {
            }
            client.Close();
        }
    }
}
