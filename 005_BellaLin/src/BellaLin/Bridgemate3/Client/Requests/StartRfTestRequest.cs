/*
 * An RF test command. GetPayLoad writes Channel and then TestCode, each only when set. Read
 * decodes up to three bytes — Powerstate, Channel, TestCode — and the decoded payload length
 * decides how many. Powerstate is filled only by Read, because GetPayLoad never writes it.
 */
using System.IO;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Requests;

public class StartRfTestRequest : DataPayload
{
    public enum RfTestCode
    {
		Off = 0x00,
        Continuous_000_Antenna1 = 0x80,
        Continuous_000_Antenna2 = 0x81,
        Continuous_111_Antenna1 = 0x82,
        Continuous_111_Antenna2 = 0x83,
        Unmodulated_Antenna1 = 0x84,
        Unmodulated_Antenna2 = 0x85,
        SemiRandom_Antenna1 = 0x86,
        SemiRandom_Antenna2 = 0x87,
        /// <summary>
        /// 136 and 137 are 0x88 and 0x89, which continue the hex sequence above.
        /// </summary>
        Continuous_10101_Antenna1 = 136,
        Continuous_10101_Antenna2 = 137
    }

    public byte? Powerstate { get; set; }
    public byte? Channel { get; set; }
    public RfTestCode? TestCode { get; set; }

    public StartRfTestRequest()
    {
    }

    public override byte[] GetPayLoad()
    {
        using (var payloadBuffer = new MemoryStream())
        {
            using (var outputStream = new DataOutputStream(payloadBuffer))
            {
                // If Channel is null but TestCode is set, the test code becomes the only byte and
                // moves to the first position.
                if (Channel.HasValue) { outputStream.Write(Channel.Value); }
                if (TestCode.HasValue) { outputStream.Write((byte)TestCode.Value); }
            }

            return payloadBuffer.ToArray();
        }
        
    }

    public override void Read(IDataInputStream inputStream)
    {
        // Example: a length of 2 fills Powerstate and Channel and leaves TestCode null; a length
        // of 0 reads nothing.
        int length = this.DecodePayloadLength(inputStream);

		if (length > 0)
		{
            this.Powerstate = inputStream.ReadByte();
        }
        if (length > 1)
        {
            this.Channel = inputStream.ReadByte();
        }
        if (length > 2)
        {
            this.TestCode = (RfTestCode)inputStream.ReadByte();
        }
    }
}
