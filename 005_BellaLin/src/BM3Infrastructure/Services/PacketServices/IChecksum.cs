namespace BM3Infrastructure.Services.PacketServices
{
    /// <summary>
    /// Provides functionality to calculate checksum for declared data
    /// </summary>
    public interface IChecksum
    {
        /// <summary>
        /// Provides a checksum for a data array 
        /// </summary>
        /// <param name="bytes">The data to provide the checksum for</param>
        /// <returns>The checksum of the data</returns>
        short GetChecksum(byte[] bytes);
    }
}
