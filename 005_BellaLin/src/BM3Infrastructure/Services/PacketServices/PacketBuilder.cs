/*
 * Creates, serialises and parses packets for a given payload type. CreateEmptyPayload and Rebuild
 * build the payload through its public parameterless constructor. Build writes a packet and its
 * checksum into a byte array, and Rebuild reads one back from bytes. On failure, Build logs and
 * rethrows, CreateEmptyPayload returns null, and Rebuild returns a partly filled packet whose
 * payload is marked as failed.
 */
using System;
using System.IO;
using BellaLin.Framework.Net5.Interfaces;
using BellaLin.Framework.Net5.Logging;

namespace BM3Infrastructure.Services.PacketServices
{
    public class PacketBuilder : IPacketBuilder
    {
        /// <summary>
        /// This is only the initial capacity; the stream grows past it for larger packets.
        /// </summary>
        private const int capacity = 131072;  // 128K

        private static readonly ILoggingService DebugLogger = LoggingProvider.GetLogger("DebugLogger");
        private static readonly ILoggingService ErrorLogger = LoggingProvider.GetLogger("ErrorLogger");
        /// <summary>
        /// The two checksum bytes plus Etx, which HasMoreData excludes from the payload data.
        /// </summary>
        public const int NumberOfTailBytes = 3;

        private static readonly CompositeLogger CompositeErrorLogger = new (DebugLogger, ErrorLogger);

        public Packet<T> CreateEmptyPayload<T>(byte command)
            where T : DataPayload
        {
            DebugLogger.Trace("Entering PacketService.CreateEmptyPayload");
            try
            {
                T emptyPacket = (T) Activator.CreateInstance(typeof(T));

                HeaderPayload header = new HeaderPayload {Command = command};

                return new Packet<T>(header, emptyPacket);
            }
            catch (Exception exception)
            {
                CompositeErrorLogger.Error(exception);
            }

            // Reached only when creation failed, because the success path returns inside the try.
            DebugLogger.Trace("Leaving PacketService.CreateEmptyPayload");
            return null;
        }

        public byte[] Build<T>(Packet<T> packet, IChecksum checkSum)
            where T : DataPayload
        {
            DebugLogger.Trace("Entering PacketService.Build");
            using MemoryStream memoryStream = new MemoryStream(capacity);
            using DataOutputStream outputStream = new DataOutputStream(memoryStream);
            {
                try
                {
                    packet.Write(outputStream, checkSum);
                    return memoryStream.ToArray();
                }
                catch (Exception exception)
                {
                    // WritingStage shows which part of the packet was being written when the
                    // failure happened.
                    CompositeErrorLogger.Error(exception.Message + " at " + packet.WritingStage);
                    CompositeErrorLogger.Error(exception);
                    throw;
                }
            }
        }

        #pragma warning disable S3776
        public Packet<T> Rebuild<T>(byte[] data)
          where T : DataPayload
          #pragma warning restore S3776
        {
            DebugLogger.Trace("Entering PacketService.BuildIncomingPacket");

            // Created outside the try, so a payload type without a public parameterless
            // constructor throws to the caller instead of being reported through HasError.
            Packet<T> incomingPacket = new Packet<T>(new HeaderPayload(), (T)Activator.CreateInstance(typeof(T)));

            try
            {
                using MemoryStream memoryStream = new MemoryStream(data);
                using DataInputStream inputStream = new DataInputStream(memoryStream, NumberOfTailBytes);
                {
                    incomingPacket.Read(inputStream);
                    return incomingPacket;
                }
            }
            catch (Exception exception)
            {
                CompositeErrorLogger.Error(exception);
                CompositeErrorLogger.Error("Error in PacketService.BuildIncomingPacket: " + exception.Message);
                if (incomingPacket.Data != null)
                {
                    // Callers must check Data.HasError, and any fields read before the failure
                    // keep their values.
                    incomingPacket.Data.HasError = true;
                    incomingPacket.Data.ErrorMessage = exception.Message;
                }
                return incomingPacket;
            }
        }
    }
}
