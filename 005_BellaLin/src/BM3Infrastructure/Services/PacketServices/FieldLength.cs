/*
 * Attribute that gives a property's field width, read by DataPayload.GetFieldLength, which falls
 * back to 1.
 */
using System;

namespace BM3Infrastructure.Services.PacketServices
{
    public class FieldLength : Attribute
    {
        public FieldLength(int length)
        {
            Length = length;
        }

        public int Length { get; private set; }
    }
}
