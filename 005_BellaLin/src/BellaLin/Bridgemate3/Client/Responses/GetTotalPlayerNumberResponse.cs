using System;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Responses;

/// <summary>
/// The total player number response.
/// </summary>
public class GetTotalPlayerNumberResponse : DataPayload
{
    /// <summary>
    /// Gets or sets the total number of players.
    /// </summary>
    public short TotalNumberOfPlayers { get; set; }

    /// <summary>
    /// Gets the pay load.
    /// </summary>
    public override byte[] GetPayLoad()
    {
        // Only received, never sent, so building an outgoing payload is not supported.
        throw new NotSupportedException();
    }

    /// <summary>
    /// Writes the specified output stream.
    /// </summary>
    public override void Write(IDataOutputStream outputStream)
    {
        throw new NotSupportedException();
    }

    /// <summary>
    /// Reads the specified input stream.
    /// </summary>
    public override void Read(IDataInputStream inputStream)
    {
        // The length prefix has to be consumed first so that the player count is read from the
        // next two bytes.
        DecodePayloadLength(inputStream);

        // BitConverter uses the machine's byte order, which is little-endian on usual Windows
        // hardware, so the bytes 0x10 0x00 read as 16 players.
        TotalNumberOfPlayers = BitConverter.ToInt16(inputStream.ReadBytes(2), 0);
    }
}
