/*
 * Decodes a list of variable values as strings. Read takes a big-endian 16-bit count and reads
 * that many ReadString8 values into a new ValuesList.
 */
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Responses
{
    public class GetVariablesResponse : DataPayload
    {
        public short NumberOfValues { get; set; }
        public List<string> ValuesList { get; set; }

        public override byte[] GetPayLoad()
        {
            throw new NotImplementedException();
        }

        public override void Write(IDataOutputStream outputStream)
        {
            throw new NotImplementedException();
        }

        public override void Read(IDataInputStream inputStream)
        {
            DecodePayloadLength(inputStream);

            // The list is created here, so ValuesList is null until Read runs, and each Read
            // replaces any earlier values.
            ValuesList = new();
            NumberOfValues = BigEndian.GetInt16(inputStream.ReadBytes(2));
            // The loop counts NumberOfValues down, so after Read it holds 0, not the count. For a
            // count of 3, three strings are added and the property ends at 0; ValuesList.Count
            // keeps the number read.
            while (NumberOfValues > 0)
            {
                string varValue = inputStream.ReadString8();
                ValuesList.Add(varValue);
                NumberOfValues--;
            }
        }
    }
}
