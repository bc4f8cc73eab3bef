namespace BM3Infrastructure.Services.PacketServices
{
    /// <summary>
    /// Overloads pick the encoding by static type. An int literal calls Write(int), not
    /// Write(byte), and an enum matches no overload until cast. Cast to get the intended width, as WifiPowerRequest does with
    /// (byte)Mode. Write8 writes a string with an 8-bit form, read back by
    /// IDataInputStream.ReadString8, so the two sides must be paired.
    /// </summary>
    public interface IDataOutputStream
    {
        /// <summary>
        /// Write a boolean value to the stream
        /// </summary>
        /// <param name="value">The boolean to write to the stream</param>
        void Write(bool value);

        /// <summary>
        /// Write an unsigned 8 bit integer to the stream
        /// </summary>
        /// <param name="value">The integer to write to the stream</param>
        void Write(byte value);

        /// <summary>
        /// Write an array of bytes to the stream
        /// </summary>
        /// <param name="value">The array to write</param>
        void Write(byte[] value);

        /// <summary>
        /// Write a char to the stream
        /// </summary>
        void Write(char value);

        /// <summary>
        /// Write an 8 byte string value to the stream
        /// </summary>
        /// <param name="value">The string to write to the stream</param>
        void Write8(string value);

        /// <summary>
        /// Write a 16 bit signed integer value to the stream
        /// </summary>
        /// <param name="value">The integer to write to the stream</param>
        void Write(short value);

        /// <summary>
        /// Write a 16 bit unsigned integer value to the stream
        /// </summary>
        /// <param name="value">The integer to write to the stream</param>
        void Write(ushort value);

        /// <summary>
        /// Write a 32 bit signed integer value to the stream
        /// </summary>
        /// <param name="value">The integer to write to the stream</param>
        void Write(int value);

        /// <summary>
        /// Write a 64 bit signed integer value to the stream
        /// </summary>
        /// <param name="value">The integer to write to the stream</param>
        void Write(long value);
    }
}
