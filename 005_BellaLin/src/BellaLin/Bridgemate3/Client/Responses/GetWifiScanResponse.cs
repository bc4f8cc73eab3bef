/*
 * Decodes a Wi-Fi scan. There is no count on the wire, so Read keeps reading access point entries
 * while the stream reports more data. Each entry is a ReadString8 SSID, a signed signal byte and a
 * flag byte, and each is appended to ApData as a tuple.
 */
using BellaLin.Framework.Net5.Extensions;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Responses
{
    public class GetWifiScanResponse : DataPayload
    {
        public GetWifiScanResponse()
        {
            ApData = new List<(string SSID, int Signal, bool PrivateNetwork)>();
        }
        public List<(string SSID, int Signal, bool PrivateNetwork)> ApData { get; set; }

        public override byte[] GetPayLoad()
        {
            throw new NotImplementedException();
        }

        public override void Write(IDataOutputStream outputStream)
        {
            throw new NotImplementedException();
        }

        public override void Read(IDataInputStream inputStream)
        {
            DecodePayloadLength(inputStream);

            // One tuple is reused. Because it is a value type, Add copies it into the list, so
            // later rounds of the loop don't change earlier entries.
            var t = default((string SSID, int Signal, bool PrivateNetwork));
            while (inputStream.HasMoreData())
            {
                t.SSID = inputStream.ReadString8();
                // The byte is signed, so 0xC4 becomes -60 when widened to int.
                sbyte signalStrength = inputStream.ReadSByte();
                t.Signal = signalStrength;
                // Only bit 0x01 of the flag byte is tested for the private-network flag.
                bool enycrypted = inputStream.ReadByte().HasSetBits(0x01);
                t.PrivateNetwork = enycrypted;
                ApData.Add(t);
            }
        }
    }
}
