namespace BM3Infrastructure.Services.PacketServices
{
    /// <summary>
    /// Provides a dataInput stream
    /// </summary>
    public interface IDataInputStream
    {
        /// <summary>
        /// Determines whether the stream had a decoding error
        /// </summary>
        bool HasError { get; set; }

        /// <summary>
        /// Reads a char from the buffer
        /// </summary>
        char ReadChar();

        /// <summary>
        /// Reads an 8 byte string from the buffer
        /// </summary>
        /// <returns>The decoded string</returns>
        string ReadString8();

        /// <summary>
        /// Reads a 16 bit singed integer from the buffer
        /// </summary>
        short ReadInt16();

        /// <summary>
        /// Reads a 16 bit unsigned integer from the buffer
        /// </summary>
        /// <returns>The decoded unsigned integer</returns>
        ushort ReadUInt16();

        /// <summary>
        /// Reads a 16 bit singed integer from the buffer in big endian order
        /// </summary>
        short ReadBigEndianInt16();

        /// <summary>
        /// Reads a 16 bit unsigned integer from the buffer in big endian order
        /// </summary>
        /// <returns>The decoded unsigned integer</returns>
        ushort ReadBigEndianUInt16();

        /// <summary>
        /// Reads a 32 bit singed integer from the buffer
        /// </summary>
        int ReadInt32();

        /// <summary>
        /// Reads a 32 bit unsigned integer from the buffer
        /// </summary>
        /// <returns>The decoded unsigned integer</returns>
        uint ReadUInt32();

        /// <summary>
        /// Reads a 32 bit signed integer from the buffer in big endian order
        /// </summary>
        /// <returns>The decoded integer</returns>
        int ReadBigEndianInt32();

        /// <summary>
        /// Reads a 32 bit unsigned integer from the buffer in big endian order
        /// </summary>
        /// <returns>The decoded unsigned integer</returns>
        uint ReadBigEndianUInt32();

        /// <summary>
        /// Reads a 64 bit signed integer from the buffer
        /// </summary>
        /// <returns>The decoded integer</returns>
        long ReadInt64();

        /// <summary>
        /// Reads a 64 bit signed integer from the buffer in big endian order
        /// </summary>
        /// <returns>The decoded integer</returns>
        long ReadBigEndianInt64();

        /// <summary>
        /// Reads an unsigned byte from the buffer
        /// </summary>
        /// <returns>The decoded unsigned byte</returns>
        byte ReadByte();

        /// <summary>
        /// Reads a signed byte from the buffer
        /// </summary>
        /// <returns>The decoded signed byte</returns>
        sbyte ReadSByte();

        /// <summary>
        /// Reads an array of bytes from the buffer
        /// </summary>
        /// <param name="count">The number of bytes to read in the array</param>
        /// <returns>The array of bytes</returns>
        byte[] ReadBytes(int count);

        /// <summary>
        /// Gets the position in the stream
        /// </summary>
        /// <returns>The current position in the stream</returns>
        long GetPosition();

        /// <summary>
        /// Determines whether the stream has more data to be decoded
        /// </summary>
        /// <returns>True when more data can be decoded</returns>
        bool HasMoreData();
    }
}
