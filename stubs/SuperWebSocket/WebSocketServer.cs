// REPLACEMENT for SuperWebSocket's WebSocketServer and WebSocketSession (the library isn't served):
// only the members Form1 uses, written from Form1's calls. The WebSocket protocol itself is handed
// on to the served package WebSocketSharp-netstandard.
using System;
using System.Net;
using SuperSocket.SocketBase;
using SuperSocket.SocketBase.Config;
using WebSocketSharp;
using WebSocketSharp.Server;

namespace SuperWebSocket
{
    public delegate void SessionHandler<TSession>(TSession session);
    public delegate void SessionHandler<TSession, TValue>(TSession session, TValue value);

    /// <summary>One client's connection. A session made with New() has no client: Send sends nothing.</summary>
    public class WebSocketSession
    {
        internal Connection Client;

        public void Send(string message)
        {
            if (Client != null) Client.SendText(message);
        }
    }

    internal class Connection : WebSocketBehavior
    {
        internal WebSocketServer Owner;
        readonly WebSocketSession session = new WebSocketSession();

        internal void SendText(string message)
        {
            if (State == WebSocketState.Open) Send(message);
        }

        protected override void OnOpen()
        {
            session.Client = this;
            Owner.Opened(session);
        }

        protected override void OnMessage(MessageEventArgs e)
        {
            if (e.IsText) Owner.Received(session, e.Data);
        }

        protected override void OnClose(CloseEventArgs e)
        {
            Owner.Closed(session, e.Code == (ushort)CloseStatusCode.Away ? CloseReason.ServerShutdown : CloseReason.ClientClosing);
        }
    }

    public class WebSocketServer : IDisposable
    {
        ServerConfig config;
        WebSocketSharp.Server.WebSocketServer server;

        public event SessionHandler<WebSocketSession> NewSessionConnected;
        public event SessionHandler<WebSocketSession, CloseReason> SessionClosed;
        public event SessionHandler<WebSocketSession, string> NewMessageReceived;

        /// <summary>Keeps the settings; the other arguments are ones Form1 passes as Nothing.</summary>
        public bool Setup(ServerConfig config, object socketServerFactory, object receiveFilterFactory, object logFactory,
            object connectionFilters, object commandLoaders)
        {
            this.config = config;
            return true;
        }

        /// <summary>
        /// Listens on the configured address and port, at the root path; a restart may bind again at
        /// once. A server already running is not started again.
        /// </summary>
        public bool Start()
        {
            if (server != null && server.IsListening) return false;
            server = new WebSocketSharp.Server.WebSocketServer(IPAddress.Parse(config.Ip), config.Port, false);
            server.ReuseAddress = true;
            server.AddWebSocketService<Connection>("/", c => c.Owner = this);
            server.Start();
            return server.IsListening;
        }

        public void Stop()
        {
            if (server != null && server.IsListening) server.Stop();
        }

        public void Dispose()
        {
            Stop();
            server = null;
        }

        internal void Opened(WebSocketSession session)
        {
            if (NewSessionConnected != null) NewSessionConnected(session);
        }

        internal void Received(WebSocketSession session, string message)
        {
            if (NewMessageReceived != null) NewMessageReceived(session, message);
        }

        internal void Closed(WebSocketSession session, CloseReason reason)
        {
            if (SessionClosed != null) SessionClosed(session, reason);
        }
    }
}
