using bm3dotnet;

namespace BM3Infrastructure.Services.PacketServices;

/// <summary>
///     Interface for reading packets from the Bm3Server.
/// </summary>
public interface IPacketReader
{
    /// <summary>
    ///     Read the bytes from the bm3 server.
    /// </summary>
    CDataPacket ReadBm3Server();
}
