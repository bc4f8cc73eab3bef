/*
 * Writes packet fields to a stream through a BinaryWriter. Each numeric Write turns the value into
 * BitConverter bytes in machine order and sends them through WriteBytes. Strings are written
 * either with a one-byte length prefix (Write8) or padded with NULs to a character count.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Text;
using Mono;

namespace BM3Infrastructure.Services.PacketServices
{
    public class DataOutputStream : IDataOutputStream, IDisposable
    {
        private readonly BinaryWriter _writer;

        [DebuggerStepThrough]
        public DataOutputStream(Stream stream)
        {
            _writer = new BinaryWriter(stream, Encoding.UTF8);
        }

        [DebuggerStepThrough]
        public void Write(bool value)
        {
            // Convert.ToByte gives 1 for true and 0 for false, written as a single byte.
            Write(Convert.ToByte(value));
        }

        private const int MaxString8Length = 255;

        public void Write8(string value)
        {
            if (value == null)
            {
                value = string.Empty;
            }
            byte[] stringBytes = new byte[MaxString8Length];

            // With flush set and a 255-byte buffer, only as many characters as fit in 255 encoded
            // bytes are converted and the rest are dropped, so bytesUsed always fits the length
            // byte.
            Encoding.UTF8.GetEncoder().Convert(value.ToCharArray(), 0, value.Length, stringBytes, 0, stringBytes.Length, true, out int charsUsed, out int bytesUsed, out _);

            _writer.Write((byte) bytesUsed);
            _writer.Write(stringBytes, 0, bytesUsed);
        }

        public void Write(string value, int length)
        {
            string resultValue = value ?? string.Empty;

            if (resultValue.Length < length)
            {
                // Pads with '\0' up to length characters, and a string already at or above length
                // is written whole. The byte count equals length only when every character encodes
                // as one UTF-8 byte.
                resultValue = resultValue.PadRight(length, '\0');
            }

            byte[] stringBytes = Encoding.UTF8.GetBytes(resultValue);
            Write(stringBytes);
        }

        public void Write(byte value)
        {
            Write(new [] { value });
        }

        [DebuggerStepThrough]
        public void Write(char value)
        {
            byte[] bytes = BitConverter.GetBytes(value);
            // Only the first BitConverter byte is written, which on a little-endian machine is the
            // low byte of the UTF-16 unit, so characters above 0xFF lose their high byte.
            Write(new [] { bytes[0] });
        }

        [DebuggerStepThrough]
        public void Write(int value)
        {
            byte[] valueBytes = BitConverter.GetBytes(value);

            Write(valueBytes);
        }

        [DebuggerStepThrough]
        public void Write(short value)
        {
            byte[] valueBytes = BitConverter.GetBytes(value);

            Write(valueBytes);
        }

        [DebuggerStepThrough]
        public void Write(long value)
        {
            byte[] valueBytes = BitConverter.GetBytes(value);

            Write(valueBytes);
        }

        [DebuggerStepThrough]
        public void Write(ushort value)
        {
            byte[] valueBytes = BitConverter.GetBytes(value);

            Write(valueBytes);
        }

        [DebuggerStepThrough]
        public void Write(uint value)
        {
            byte[] valueBytes = BitConverter.GetBytes(value);

            Write(valueBytes);
        }

        [DebuggerStepThrough]
        public void Dispose()
        {
            _writer.Dispose();
        }

        DataConverter be = DataConverter.BigEndian;
        
        [DebuggerStepThrough]
        public void Write(byte[] value)
        {
            WriteBytes(value);
        }

        [DebuggerStepThrough]
        private void WriteBytes(byte[] bytes)
        {
            _writer.Write(bytes);
        }
    }
}
