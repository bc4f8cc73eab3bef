/*
 * Reads packet fields from a stream through a BinaryReader set to UTF-8. Plain reads use the
 * machine byte order, and the BigEndian variants read the same way and then pass the value through
 * BigEndian.ToBigEndian. HasMoreData stops a set number of bytes before the end, so a caller can
 * leave the packet's trailing bytes unread. HasError records only the outcome of the most recent
 * ReadString8.
 */
using BM3Infrastructure.Helpers;
using BellaLin.Framework.Net5.Interfaces;
using BellaLin.Framework.Net5.Logging;
using System;
using System.IO;
using System.Text;

namespace BM3Infrastructure.Services.PacketServices
{
    public class DataInputStream : IDataInputStream, IDisposable
    {
        private readonly BinaryReader _reader;
        /// <summary>
        /// Count of bytes at the end of the stream that HasMoreData does not treat as data;
        /// PacketBuilder passes 3.
        /// </summary>
        private readonly int _numberOfTailBytes;

        public DataInputStream(Stream stream, int numberOfTailBytes)
        {
            _reader = new BinaryReader(stream, Encoding.UTF8);
            _numberOfTailBytes = numberOfTailBytes;
        }

        public bool HasError { get; set; }

        public long GetPosition()
        {
            return _reader.BaseStream.Position;
        }

        public string ReadString8()
        {
            try
            {
                byte stringLength = _reader.ReadByte();
                // The length prefix limits a string to 0 to 255 bytes. If the stream ends first,
                // ReadBytes returns fewer bytes without throwing.
                byte[] result = _reader.ReadBytes(stringLength);
                string resultString = Encoding.UTF8.GetString(result);
                HasError = false;
                return resultString;
            }
            catch (Exception exception)
            {
                // On failure the caller gets an empty string and must check HasError. No other
                // read sets or clears the flag.
                HasError = true;
                CompositeErrorLogger.Warn(exception);
                return string.Empty;
            }
        }

        public char ReadChar()
        {
            // Decodes one UTF-8 character, which may take more than one byte.
            return _reader.ReadChar();
        }

        public int ReadInt32()
        {
            return _reader.ReadInt32();
        }

        public uint ReadUInt32()
        {
            return _reader.ReadUInt32();
        }

        public int ReadBigEndianInt32()
        {
            return Helpers.BigEndian.ToBigEndian(_reader.ReadInt32());
        }

        public uint ReadBigEndianUInt32()
        {
            return Helpers.BigEndian.ToBigEndian(_reader.ReadUInt32());
        }

        public short ReadInt16()
        {
            return _reader.ReadInt16();
        }

        public ushort ReadUInt16()
        {
            return _reader.ReadUInt16();
        }

        public short ReadBigEndianInt16()
        {
            return Helpers.BigEndian.ToBigEndian(_reader.ReadInt16());
        }

        public ushort ReadBigEndianUInt16()
        {
            return Helpers.BigEndian.ToBigEndian(_reader.ReadUInt16());
        }

        public long ReadInt64()
        {
            return _reader.ReadInt64();
        }

        public long ReadBigEndianInt64()
        {
            return Helpers.BigEndian.ToBigEndian(_reader.ReadInt64());
        }

        public byte ReadByte()
        {
            return _reader.ReadByte();
        }

        public sbyte ReadSByte()
        {
            return _reader.ReadSByte();
        }

        public byte[] ReadBytes(int count)
        {
            return _reader.ReadBytes(count);
        }

        public void Dispose()
        {
            // Disposing the reader also disposes the underlying stream, because it was created
            // without leaveOpen.
            _reader.Dispose();
        }

        public bool HasMoreData()
        {
            // For a 20-byte stream with 3 tail bytes, this is true while the position is below 17.
            return _reader.BaseStream.Position < (_reader.BaseStream.Length - _numberOfTailBytes);
        }

        private static readonly ILoggingService DebugLogger = LoggingProvider.GetLogger("DebugLogger");
        private static readonly ILoggingService ErrorLogger = LoggingProvider.GetLogger("ErrorLogger");
        private static readonly CompositeLogger CompositeErrorLogger = new CompositeLogger(DebugLogger, ErrorLogger);
    }
}
