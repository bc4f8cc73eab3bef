using System.Buffers.Binary;

namespace BM3Infrastructure.Helpers;

/// <summary>
/// The Bridgemate 3 wire format is big-endian. ToBigEndian swaps a value's bytes on a little-endian
/// machine, so the result written in machine order lands on the wire big-endian; applied to a value
/// read in machine order it gives the wire value back.
/// </summary>
public static class BigEndian
{
    public static short ToBigEndian(short value) => BitConverter.IsLittleEndian ? BinaryPrimitives.ReverseEndianness(value) : value;
    public static ushort ToBigEndian(ushort value) => BitConverter.IsLittleEndian ? BinaryPrimitives.ReverseEndianness(value) : value;
    public static int ToBigEndian(int value) => BitConverter.IsLittleEndian ? BinaryPrimitives.ReverseEndianness(value) : value;
    public static uint ToBigEndian(uint value) => BitConverter.IsLittleEndian ? BinaryPrimitives.ReverseEndianness(value) : value;
    public static long ToBigEndian(long value) => BitConverter.IsLittleEndian ? BinaryPrimitives.ReverseEndianness(value) : value;
    public static long FromBigEndian(long value) => ToBigEndian(value);

    public static short GetInt16(byte[] bytes) => BinaryPrimitives.ReadInt16BigEndian(bytes);
    public static int GetInt32(byte[] bytes) => BinaryPrimitives.ReadInt32BigEndian(bytes);
    public static long GetInt64(byte[] bytes) => BinaryPrimitives.ReadInt64BigEndian(bytes);
}

public static class BigEndianExtensions
{
    public static short ToBigEndian(this short value) => BigEndian.ToBigEndian(value);
    public static int ToBigEndian(this int value) => BigEndian.ToBigEndian(value);

    /// <summary>
    /// The value's four bytes, most significant first.
    /// </summary>
    public static byte[] ToBigEndianBytes(this int value)
    {
        var bytes = new byte[4];
        BinaryPrimitives.WriteInt32BigEndian(bytes, value);
        return bytes;
    }
}
