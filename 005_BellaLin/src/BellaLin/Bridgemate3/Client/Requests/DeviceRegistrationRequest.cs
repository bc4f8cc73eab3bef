/*
 * Holds two payload builders. The outer class writes a registration option byte and two strings;
 * the nested class writes private Wi-Fi network settings. Neither of them writes ParameterFlags,
 * so each payload starts with its own option byte. Both write into a DataOutputStream over a
 * MemoryStream and return that buffer once the writer is disposed.
 */
using System;
using System.IO;
using BM3Infrastructure.Enums;
using BM3Infrastructure.Helpers;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Requests
{
    public class DeviceRegistrationRequest : DataPayload
    {
        public DeviceRegistrationOption DeviceRegistrationOption { get; set; }
        public string ClubId { get; set; }
        public string VerificationCode { get; set; }

        public override void Read(IDataInputStream inputStream)
        {
            throw new NotImplementedException();
        }

        public override byte[] GetPayLoad()
        {
            using (var memoryStream = new MemoryStream())
            {
                using (var stream = new DataOutputStream(memoryStream))
                {
                    // The enum is narrowed to a byte with a plain cast, which in the default
                    // unchecked context keeps only the low 8 bits.
                    stream.Write((byte)DeviceRegistrationOption);
                    // A null club id or verification code is replaced by an empty string, so
                    // Write8 always receives a string and both fields are always present.
                    stream.Write8(ClubId ?? string.Empty);
                    stream.Write8(VerificationCode ?? string.Empty);
                }

                return memoryStream.ToArray();
            }
        }
       
        /// <summary>
        /// when this request is processed in AppServices
        /// it gets hanged in Framework.CreateAccessPoint() as of bug https://github.com/raspberrypi/linux/issues/1129
        /// found: model 3b+
        /// </summary>
        public class SetupPrivateWifiNetworkRequest:DataPayload
        {
            /// <summary>
            /// Every parameter has a default, so the parameterless call gives option 0, an empty
            /// name and passphrase, and 0 for both the server IP and the netmask.
            /// </summary>
            public SetupPrivateWifiNetworkRequest(
                WifiNetworkOption wifiNetWorkOptions = 0,
                string netName = "",
                string passPhrase = "",
                int serverIp = 0,
                int netMask = 0)
            {
                WifiNetWorkOptions = wifiNetWorkOptions;
                NetName = netName;
                PassPhrase = passPhrase;
                ServerIp = serverIp;
                NetMask = netMask;
            }
    
            public WifiNetworkOption WifiNetWorkOptions { get; set; }
            public string NetName { get; set; }
            public string PassPhrase { get; set; }
            public int ServerIp { get; set; }
            public int NetMask { get; set; }
       

            public override void Read(IDataInputStream inputStream)
            {
                throw new NotImplementedException();
            }

            public override byte[] GetPayLoad()
            {
               
                using (var memoryStream = new MemoryStream())
                {
                    using (var stream = new DataOutputStream(memoryStream))
                    {

                        // The order is fixed: option byte, name, passphrase, then server IP and
                        // netmask as big-endian ints. The two ints carry whatever packing the
                        // caller chose.
                        stream.Write((byte)WifiNetWorkOptions);
                        stream.Write8(NetName);
                        stream.Write8(PassPhrase);
                        stream.Write(BigEndian.ToBigEndian(ServerIp));
                        stream.Write(BigEndian.ToBigEndian(NetMask));
                    }
                    return memoryStream.ToArray();
                }
            }
        }
    }

}
