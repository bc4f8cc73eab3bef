/*
 * Shared base for the connect and disconnect requests, encoding five bytes: the two-byte header, a
 * 16-bit word holding table and seat (passed through BigEndian.ToBigEndian before BitConverter
 * splits it), then the section number.
 */
using System;
using System.Collections.Generic;
using BM3Infrastructure.Helpers;

namespace BellaLin.Bridgemate3.Infrastructure.Models.BridgemateEmulation
{
    public abstract class ConnectionEmulationRequest : EmulationRequest
    {
        public ConnectionEmulationRequest(byte sectionNumber, short tableNumber,
            EmulationDirection direction = EmulationDirection.North)
        {
            SectionNumber = sectionNumber;
            TableNumber = tableNumber;
            Direction = direction;
        }

        public byte SectionNumber { get; }

        public short TableNumber { get; }

        public EmulationDirection Direction { get; }

        public override byte[] GetBytes()
        {
            var result = new List<byte>();
            result.AddRange(GetHeader());
            // The table takes the bits above the low four and the direction fills the low four, so
            // table 5 at East (1) gives (5 << 4) | 1 = 0x51.
            var tableNumberAndDirection = (short) ((TableNumber << 4) | (byte) Direction);
            result.AddRange(BitConverter.GetBytes(BigEndian.ToBigEndian(tableNumberAndDirection)));
            result.Add(SectionNumber);
            return result.ToArray();
        }
    }
}
