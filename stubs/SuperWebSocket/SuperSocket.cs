// REPLACEMENT for the SuperSocket.SocketBase types that Form1 names (the library isn't served):
// only the members Form1 uses, written from Form1's calls.
namespace SuperSocket.SocketBase
{
    public enum SocketMode { Tcp }

    public enum CloseReason { Unknown, ClientClosing, ServerShutdown }
}

namespace SuperSocket.SocketBase.Config
{
    public class ServerConfig
    {
        public int MaxRequestLength { get; set; }
        public int ReceiveBufferSize { get; set; }
        public string Name { get; set; }
        public string Ip { get; set; }
        public int Port { get; set; }
        public SocketMode Mode { get; set; }
    }
}
