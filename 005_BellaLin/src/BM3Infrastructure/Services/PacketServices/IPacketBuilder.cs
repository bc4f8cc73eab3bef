namespace BM3Infrastructure.Services.PacketServices
{
    /// <summary>
    /// Defines a method to build data packets
    /// </summary>
    public interface IPacketBuilder
    {
        /// <summary>
        /// Creates a empty payload
        /// </summary>
        /// <typeparam name="T">The type of payload</typeparam>
        /// <param name="command">The command for the packet</param>
        /// <returns>The packet</returns>
        Packet<T> CreateEmptyPayload<T>(byte command) where T : DataPayload;

        /// <summary>
        /// Encodes a packet with the packets payload
        /// </summary>
        /// <param name="packet">The packet to encode</param>
        /// <param name="checkSum">The checksum protocol to use for encoding</param>
        /// <returns>The encoded packet</returns>
        byte[] Build<T>(Packet<T> packet, IChecksum checkSum) where T : DataPayload;

        /// <summary>
        /// Decodes a packet with the packets payload
        /// </summary>
        /// <param name="data">The data to decode</param>
        /// <returns>The packet</returns>
        Packet<T> Rebuild<T>(byte[] data) where T : DataPayload;
    }
}
