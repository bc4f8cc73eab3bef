namespace BM3Infrastructure.Services.PacketServices;

/// <summary>
///     Interface for writing packets to the Bm3Server.
/// </summary>
public interface IPacketWriter
{
    /// <summary>
    ///     Writes the bytes the bm3 server.
    /// </summary>
    /// <param name="bytes">The bytes.</param>
    void WriteBm3Server(byte[] bytes);
}
