namespace Lantetix.Excel.Common.Utils
{
    /// <summary>
    /// The client of the IDP manager's local socket server.
    /// </summary>
    public class SocketClient
    {
        public enum IDPSocketserverStatus
        {
            OFF,
            RUNNING,
            IDP_CONNECTED,
            ERR_LOGIN,
            ERR_LOGIN_CONTRIB,
            ERR_CONNECTION
        }

        public static IDPSocketserverStatus Status { get; set; } = IDPSocketserverStatus.OFF;
    }
}
