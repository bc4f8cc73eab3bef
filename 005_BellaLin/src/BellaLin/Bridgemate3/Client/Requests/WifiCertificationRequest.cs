/*
 * A Wi-Fi certification test command. GetPayLoad writes the test code, channel, bandwidth, guard
 * interval, power and mode as one byte each, then the packet count as 4 big-endian bytes, 10 bytes
 * in total. The channel and power setters throw on values outside 1-14 and 0-63, using static
 * validators that callers can also use to check values beforehand. Read restores only the test
 * code.
 */
using System.IO;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Requests;

public class WifiCertificationRequest : DataPayload
{
	public enum WifiTestCommandTestCode
	{
		TurnOff = 0x00,
		TurnOn = 0x01,
		ContinuousTxTesting = 0x80,
		ContinuousPacketTxTesting = 0x81,
		CountPacketTx = 0x82,
		/// <summary>
		/// 0xFF is the largest value that fits the single byte it is sent as.
		/// </summary>
		Inquiry = 0xFF
    }

    public enum WifiTestBandwidth
	{
		TwentyMHz = 0,
		FortyMHz = 1,
	}

    public enum WifiTestGiValue
	{
		ShortGi = 0,
		LongGi = 1,
	}

	//  See also IEEE-802.11-2020 requirements for TX power  (17.3.9.8 Data rate, transmit power level, and channel frequency relationships)

	public enum WifiTestMode
	{
		/// <summary>
		/// Each mode goes out as its listed value. The three groups leave 0x05-0x08 and 0x11-0x20
		/// unused.
		/// </summary>
		Off = 0x00,

		//	2.4 GHz mode B, Section 16 CCK (IEEE 802.11-2016-Part-11)
		CCK_1Mbit = 0x01,
		CCK_2Mbit = 0x02,
		CCK_5_5Mbit = 0x03,
		CCK_11Mbit = 0x04,

		//  2.4 GHz and 5 GHz mode g + mode a, Section 17 OFDM (IEEE 802.11-2016-Part-11)
		ODFM_6Mbit = 0x09,
		ODFM_9Mbit = 0x0A,
		ODFM_12Mbit = 0x0B,
		ODFM_18Mbit = 0x0C,
		ODFM_24Mbit = 0x0D,
		ODFM_36Mbit = 0x0E,
		ODFM_48Mbit = 0x0F,
        ODFM_54Mbit = 0x10,

        //  2.4 GHz and 5 GHz mode n, Section 19 HT PHY (IEEE 802.11-2016-Part-11)
        MCS_0 = 0x21,
		MCS_1 = 0x22,
        MCS_2 = 0x23,
        MCS_3 = 0x24,
        MCS_4 = 0x25,
        MCS_5 = 0x26,
        MCS_6 = 0x27,
        MCS_7 = 0x28,
    };

    /// <summary>
    /// Both fields start at 0, and GetPayLoad sends whatever they hold if the properties were never
    /// assigned.
    /// </summary>
    private byte _channelNumber;
    private byte _testPower;

    public WifiTestCommandTestCode? TestCode { get; set; }
    public byte ChannelNumber
    {
        get => _channelNumber;
        set
        {
            if (!IsValidChannel(value))
            {
                throw new System.ArgumentOutOfRangeException("ChannelNumber must be in the range 1-14");
            }

            _channelNumber = value;
        }
    }

    public static bool IsValidChannel(byte channelNumber)
    {
        // Example: 0 and 15 are rejected, while 1 and 14 are accepted.
        return !(channelNumber < 1 || channelNumber > 14);
    }

    public WifiTestBandwidth TestBandwidth { get; set; }

    public WifiTestGiValue GiValue { get; set; }
    public byte TestPower
	{
		get => _testPower;
		set
		{
			if (!IsValidPower(value))
			{
				throw new System.ArgumentOutOfRangeException("TestPower must be in the range 0-63");
			}

			_testPower = value;
		}
	}

    public static bool IsValidPower(byte power)
    {
        // A byte cannot be negative, so only the upper bound needs a check: 63 passes and 64
        // fails.
        return power <= 63;
    }
    public WifiTestMode TestMode { get; set; }
    public int NumberOfPackets { get; set; }

    public WifiCertificationRequest()
	{
	}

	public override byte[] GetPayLoad()
	{
		using (var payloadBuffer = new MemoryStream())
		{
			using (var outputStream = new DataOutputStream(payloadBuffer))
			{
				// TestCode.Value throws InvalidOperationException while TestCode is null, so
				// TestCode has to be set before GetPayLoad.
				outputStream.Write((byte)TestCode.Value);
				outputStream.Write(ChannelNumber);
				outputStream.Write((byte)TestBandwidth);
				outputStream.Write((byte)GiValue);
				outputStream.Write(TestPower);
				outputStream.Write((byte)TestMode);
				// NumberOfPackets fills the last 4 bytes.
				outputStream.Write(BM3Infrastructure.Helpers.BigEndian.ToBigEndian(NumberOfPackets));
            }

            return payloadBuffer.ToArray();
        }
	}

	public override void Read(IDataInputStream inputStream)
	{
		// Only the first byte after the length is decoded. For example, 0xFF becomes Inquiry, and
		// every other property keeps its value.
		var length = this.DecodePayloadLength(inputStream);
		if (length > 0)
		{
			this.TestCode = (WifiTestCommandTestCode)inputStream.ReadByte();
		}
	}
}
