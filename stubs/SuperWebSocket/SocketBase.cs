// Stand-in for the SuperSocket.SocketBase types that WelbeNor uses; not the real library.
namespace SuperSocket.SocketBase
{
    public delegate void SessionHandler<TSession>(TSession session);

    public delegate void SessionHandler<TSession, TParam>(TSession session, TParam value);

    public enum CloseReason
    {
        ServerShutdown,
        ClientClosing,
        SocketError
    }
}
