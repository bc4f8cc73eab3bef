using System;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Requests;

/// <summary>
/// The total player number request.
/// </summary>
public class GetTotalPlayerNumberRequest : DataPayload
{
    /// <summary>
    /// Gets or sets the pl length.
    /// </summary>
    public short pll { get; set; }

    /// <summary>
    /// Gets the pay load.
    /// </summary>
    public override byte[] GetPayLoad()
    {
        return Array.Empty<byte>();
    }

    /// <summary>
    /// Writes the specified output stream.
    /// </summary>
    public override void Write(IDataOutputStream outputStream)
    {
        // The request carries no data, so only a zero payload length is written, matching the
        // empty array from GetPayLoad.
        pll = 0;

        outputStream.Write(pll);
    }

    /// <summary>
    /// Reads the specified input stream.
    /// </summary>
    public override void Read(IDataInputStream inputStream)
    {
        // Only sent, never decoded, so reading one is not supported.
        throw new NotSupportedException();
    }
}
