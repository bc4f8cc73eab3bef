/*
 * Read first calls DecodePayloadLength, then reads ReadString8 strings until HasMoreData returns
 * false, appending each to AccessPoints in the order received.
 */
using System.Collections.Generic;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Requests
{
    public class WifiGetConfiguredNetworksResponse : DataPayload
    {
        public WifiGetConfiguredNetworksResponse()
        {
            AccessPoints = [];
        }

        public List<string> AccessPoints { get; set; }

        public override void Read(IDataInputStream inputStream)
        {
            DecodePayloadLength(inputStream);

            // An empty body leaves AccessPoints empty. Entries are appended without clearing, so
            // calling Read twice on one instance accumulates both lists.
            while (inputStream.HasMoreData())
            {
                var ssid = inputStream.ReadString8();
                AccessPoints.Add(ssid);
            }
        }
    }
}
