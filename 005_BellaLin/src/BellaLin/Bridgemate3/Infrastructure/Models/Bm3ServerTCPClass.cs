/*
 * Opens a TCP connection to a port on the local machine by resolving this host's own name, taking
 * its first IPv4 address and connecting a stream socket there.
 */
using System.Linq;
using System.Net;
using System.Net.Sockets;
using BellaLin.Bridgemate3.Infrastructure.Models;

namespace BellaLin.Bridgemate3.Infrastructure.Models
{
    public class Bm3ServerTCPClass
    {
        public IPHostEntry ipHostInfo { get; set; }
        public IPAddress[] addr { get; set; }
        public IPAddress ipAddress { get; set; }
        public IPEndPoint remoteEP { get; set; }

        /// <summary>
        /// Because the field is static, each connect replaces the one socket shared by all
        /// instances.
        /// </summary>
        public static Socket sender;

        public Bm3ServerTCPClass()
        {
        }

        public bool ConnectToBm3TCPServer(int portNumber)
        {
            ipHostInfo = Dns.GetHostEntry(Dns.GetHostName());
            addr = ipHostInfo.AddressList;

            // get local IPv4 address
            ipAddress = addr.Where(x => x.AddressFamily == AddressFamily.InterNetwork).FirstOrDefault();            

            // If the host has no IPv4 address, ipAddress is null and this constructor throws
            // ArgumentNullException.
            remoteEP = new IPEndPoint(ipAddress, portNumber);

            // set up the TCP Socket
            sender = new Socket(ipAddress.AddressFamily, SocketType.Stream,ProtocolType.Tcp);

            // connect the socket with the remote endpoint
            sender.Connect(remoteEP);

            // Connection failures throw instead of returning, so the result is only ever true.
            return true;
        }
    }
}
