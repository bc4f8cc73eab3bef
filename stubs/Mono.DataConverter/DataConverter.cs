// Stand-in for Mono's DataConverter (namespace Mono), which no package registry serves.
// Only what the callers use: DataConverter.BigEndian and its GetInt32(byte[], int).
using System.Buffers.Binary;

namespace Mono
{
    public sealed class DataConverter
    {
        public static DataConverter BigEndian { get; } = new DataConverter();

        private DataConverter()
        {
        }

        public int GetInt32(byte[] data, int index) => BinaryPrimitives.ReadInt32BigEndian(data.AsSpan(index, 4));
    }
}
