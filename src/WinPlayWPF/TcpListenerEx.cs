using System.Net;
using System.Net.Sockets;
using System.Security.Cryptography.X509Certificates;
using System.Net.Security;


namespace WinPlayWPF
{
    /// <summary>
    /// TCP listener that exposes whether it is listening
    /// </summary>
    public class TcpListenerEx : TcpListener
    {
        public TcpListenerEx(IPEndPoint localEP) : base(localEP)
        {
        }

        public TcpListenerEx(IPAddress localaddr, int port) : base(localaddr, port)
        {
        }

        /// <summary>
        /// Expose "active" variable
        /// </summary>
        /// <see cref="https://stackoverflow.com/a/33921641/742391"/>
        public bool Active
        {
            get { return base.Active; }
        }
    }
}
