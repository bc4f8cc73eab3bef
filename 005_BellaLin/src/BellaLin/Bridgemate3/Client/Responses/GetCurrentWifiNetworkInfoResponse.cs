/*
 * Decodes the current Wi-Fi connection report into the Info object that the constructor creates.
 * After DecodePayloadLength, Read takes one state byte and then six ReadString8 strings, storing
 * each into Info in the order it arrives.
 */
using BM3Infrastructure.Services.PacketServices;
using BellaLin.Bridgemate3.Infrastructure.ValueTypes;

namespace BellaLin.Bridgemate3.Client.Responses
{
    public class GetCurrentWifiNetworkInfoResponse : DataPayload
    {
        public GetCurrentWifiNetworkInfoResponse()
        {
            Info = new CurrentWifiNetworkInfo();
        }
        public CurrentWifiNetworkInfo Info { get; set; }

        public override void Read(IDataInputStream inputStream)
        {
            DecodePayloadLength(inputStream);

            // The state byte is cast without a check, so a value outside the WifiNetworkState
            // members is still stored.
            Info.State = (CurrentWifiNetworkInfo.WifiNetworkState)inputStream.ReadByte();
            // The SSID, addresses and masks are kept as text; nothing here parses them.
            Info.SSID = inputStream.ReadString8();
            Info.MacAddress = inputStream.ReadString8();
            Info.BSSID = inputStream.ReadString8();
            Info.IpAddress = inputStream.ReadString8();
            Info.NetMask = inputStream.ReadString8();
            Info.Gateway = inputStream.ReadString8();
        }

        public override byte[] GetPayLoad()
        {
            throw new NotImplementedException();
        }

        public override void Write(IDataOutputStream outputStream)
        {
            throw new NotImplementedException();
        }
    }
}
