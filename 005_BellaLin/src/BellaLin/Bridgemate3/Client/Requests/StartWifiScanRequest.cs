/*
 * Starts a Wi-Fi scan. The payload is empty, or a single timeout byte (0-255 seconds) when
 * TimeoutInSeconds is set. Read does nothing.
 */
using System.IO;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Requests;

public class StartWifiScanRequest : DataPayload
{
    public byte? TimeoutInSeconds { get; set; }

    public override byte[] GetPayLoad()
    {
        using (var payloadBuffer = new MemoryStream())
        {
            using (var outputStream = new DataOutputStream(payloadBuffer))
            {
                //  Optional parameters
                if (TimeoutInSeconds.HasValue)
                {
                    outputStream.Write(TimeoutInSeconds.Value);

                }
            }

            return payloadBuffer.ToArray();
        }
    }

    public override void Read(IDataInputStream inputStream)
    {
        //  This method will never be called
    }
}
