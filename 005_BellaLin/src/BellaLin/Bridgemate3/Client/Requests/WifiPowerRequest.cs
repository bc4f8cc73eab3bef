using System.IO;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Requests
{
    public class WifiPowerRequest : DataPayload
    {
        /// <summary>
        /// Unset, this is Off (0), the enum default.
        /// </summary>
        public PowerMode Mode { get; set; }

        public override byte[] GetPayLoad()
        {
            using var memoryStream = new MemoryStream();
            using (var outputStream = new DataOutputStream(memoryStream))
            {
                // The cast picks Write(byte), so a single byte is sent; an uncast enum matches no
                // Write overload.
                outputStream.Write((byte)Mode);
            }

            return memoryStream.ToArray();
        }

        /// <summary>
        /// Values are the wire bytes, so renumbering changes the protocol.
        /// </summary>
        public enum PowerMode
        {
            Off = 0x00,
            OnClientMode = 0x01,
            OnAccespointMode = 0x02
        }
    }
}
