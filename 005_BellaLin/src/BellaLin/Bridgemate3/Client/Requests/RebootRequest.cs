/*
 * Builds a reboot command: one options byte (0 by default), followed by the key as 4 big-endian
 * bytes only when PermanentMtpKey is set. The payload is therefore either 1 or 5 bytes.
 */
using System.IO;
using BM3Infrastructure.Helpers;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Requests;

public class RebootRequest : DataPayload
{
    public byte RebootOptions { get; set; }
    public int? PermanentMtpKey { get; set; }

    public RebootRequest()
	{
		this.RebootOptions = 0x00;
	}

	public override byte[] GetPayLoad()
	{
		using (var payloadBuffer = new MemoryStream())
		{
			using (var outputStream = new DataOutputStream(payloadBuffer))
			{
				outputStream.Write(RebootOptions);

				// When the key is null, nothing follows the options byte.
				if (PermanentMtpKey.HasValue)
				{
                    outputStream.Write(BigEndian.ToBigEndian(PermanentMtpKey.Value));	//	32-bit unsigned integer (always 4 bytes)
				}
			}

			return payloadBuffer.ToArray();
		}
	}

	/// <summary>
	/// Read leaves both properties unchanged.
	/// </summary>
	public override void Read(IDataInputStream inputStream)
	{
        //  This method will never be called
	}
}
