/*
 * Frames one payload as Stx, a command byte, the payload's length and bytes, a two-byte checksum
 * and Etx. Write emits these parts in that order and computes the checksum by writing the header
 * and payload a second time into a scratch stream. Read consumes the same layout into Header and
 * Data. WritingStage and ReadingStage name the step in progress, so an exception can be traced to
 * it, as PacketBuilder.Build does.
 */
using System.Diagnostics.CodeAnalysis;
using System.IO;
using BM3Infrastructure.Helpers;
using Mono;

namespace BM3Infrastructure.Services.PacketServices
{
    [SuppressMessage("ReSharper", "MemberCanBePrivate.Global")]
    public class Packet<T> 
        where T : DataPayload
    {
        public byte Stx { get; private set; }
        public byte Etx { get; private set; }
        
        public short Checksum { get; private set; }

        public HeaderPayload Header { get; private set; }

        public T Data { get; set; }

        public Packet(HeaderPayload header, T payload)
            : this()
        {
            Header = header;
            Data = payload;
        }

        DataConverter be = DataConverter.BigEndian;

        /// <summary>
        /// This constructor leaves Header and Data null, so set both before calling Write or Read.
        /// </summary>
        public Packet()
        {
            Stx = PacketConstants.Stx;
            Etx = PacketConstants.Etx;
        }

        public string WritingStage { get; private set; }

        public void Write(IDataOutputStream outputStream, IChecksum checkSumAlgorithm)
        {
            WritingStage = "Stx";
            outputStream.Write(Stx);
            WritingStage = "WritePacketData";
            WritePacketData(outputStream);
            WritingStage = "WriteChecksum";
            WriteChecksum(outputStream, checkSumAlgorithm);
            WritingStage = "Etx";
            outputStream.Write(Etx);
            WritingStage = "Done";
        }

        public string ReadingStage { get; private set; }

        public void Read(IDataInputStream inputStream)
        {
            ReadingStage = "Stx";
            // Read overwrites Stx, Checksum and Etx with whatever bytes arrive.
            Stx = inputStream.ReadByte();
            ReadingStage = "Header.Read";
            Header.Read(inputStream);
            ReadingStage = "Data.Read";
            Data.Read(inputStream);
            ReadingStage = "Checksum";
            Checksum = inputStream.ReadBigEndianInt16();
            ReadingStage = "Etx";
            Etx = inputStream.ReadByte();
            ReadingStage = "Done";
        }

        private void WriteChecksum(IDataOutputStream outputStream, IChecksum algorithm)
        {
            byte[] packetData = GetPacketData();

            // The CRC goes through BigEndian.ToBigEndian before the machine-order write below.
            // ReadBigEndianInt16 applies the same conversion on receipt, so Checksum holds the
            // converted value.
            Checksum = BigEndian.ToBigEndian(algorithm.GetChecksum(packetData));

            using MemoryStream memoryStream = new MemoryStream();
            using DataOutputStream writer = new DataOutputStream(memoryStream);
            {
                writer.Write(Checksum);
            }

            // BinaryWriter passes bytes straight to the MemoryStream, so ToArray sees them before
            // the writer is disposed.
            outputStream.Write(memoryStream.ToArray());
        }

        private void WritePacketData(IDataOutputStream outputStream)
        {
            WritingStage = "WritePacketData: Header.Write";
            Header.Write(outputStream);
            WritingStage = "WritePacketData: Data.Write";
            Data.Write(outputStream);
        }

        private byte[] GetPacketData()
        {
            using MemoryStream memoryStream = new MemoryStream();
            using DataOutputStream outputStream = new DataOutputStream(memoryStream);
            {
                WritePacketData(outputStream);
                return memoryStream.ToArray();
            }
        }
    }
}
