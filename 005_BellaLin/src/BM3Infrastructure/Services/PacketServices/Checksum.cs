/*
 * Computes a 16-bit CRC over a byte array for packet checksums. GetChecksum logs the call, then
 * Crc16Ccitt rebuilds a 256-entry lookup table from polynomial 0x1021 and folds each byte through
 * it, starting from 0xFFFF.
 */
using BellaLin.Framework.Net5.Interfaces;
using BellaLin.Framework.Net5.Logging;
using System;

namespace BM3Infrastructure.Services.PacketServices
{
    public class Checksum : IChecksum
    {
        public short GetChecksum(byte[] bytes)
        {
            DebugLogger.Trace("Entering Checksum");
            // The cast keeps the bit pattern, so CRCs above 0x7FFF come out negative: 0xFF00
            // becomes -256, and an empty array's 0xFFFF becomes -1.
            return (short)Crc16Ccitt(bytes);
        }

        private ushort Crc16Ccitt(byte[] bytes)
        {
            try
            {
                ushort[] crc16Table = new ushort[256];
                ushort value;
                ushort temp;
                ushort crc = 65535;
                for (int i = 0; i < crc16Table.Length; ++i)
                {
                    value = 0;
                    // Entry i is the CRC step for byte i alone. For i = 1, temp's only bit reaches
                    // 0x8000 on the eighth pass, which gives 0x1021.
                    temp = (ushort) (i << 8);
                    for (int j = 0; j < 8; ++j)
                    {
                        if (((value ^ temp) & 0x8000) != 0)
                        {
                            value = (ushort) ((value << 1) ^ 0x1021);
                        }
                        else
                        {
                            value <<= 1;
                        }

                        temp <<= 1;
                    }

                    crc16Table[i] = value;
                }

                for (int i = 0; i < bytes.Length; ++i)
                {
                    // Shift binds tighter than XOR, so the index is the CRC's high byte XOR the
                    // data byte, always 0 to 255. A first byte of 0xFF gives index 0 and a CRC of
                    // 0xFF00.
                    crc = (ushort) ((crc << 8) ^ crc16Table[(crc >> 8 ^ (0xff & bytes[i]))]);
                }

                return crc;
            }
            catch (Exception exception)
            {
                DebugLogger.Error(exception);
                throw;
            }
        }

        private static readonly ILoggingService DebugLogger = LoggingProvider.GetLogger("DebugLogger");
    }
}
