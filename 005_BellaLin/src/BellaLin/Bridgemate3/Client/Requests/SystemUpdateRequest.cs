/*
 * Builds a system update command: the Parameter string via Write8, then one byte that packs the
 * action into the low bits and the method into the bits from 6 upward. The defaults are
 * CheckAndApply over MTP with an empty parameter. Read always throws.
 */
using System.IO;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Requests;

public class SystemUpdateRequest : DataPayload
{
    private const int UpdateMethodBitIndex = 6;

    public enum SystemUpdateAction : byte
	{
		NoAction = 0,
		Check = 1,
		CheckAndApply = 2,
		Inquiry = 3,
		Download = 4         // Mtp only
	};

	public enum SystemUpdateMethod : byte
	{
		Wifi = 0,
		MTP = 2
	};

	public SystemUpdateRequest()
	{
        this.UpdateAction = SystemUpdateAction.CheckAndApply;
		this.UpdateMethod = SystemUpdateMethod.MTP;
		this.Parameter = "";
	}

    public SystemUpdateAction UpdateAction { get; set; }
	public SystemUpdateMethod UpdateMethod { get; set; }
    public string Parameter { get; set; }

	public override byte[] GetPayLoad()
	{
		using (var payloadBuffer = new MemoryStream())
		{
			using (var outputStream = new DataOutputStream(payloadBuffer))
			{
				// Download is sent as NoAction (0), so the device never receives action value 4.
				byte theAction = (byte)(UpdateAction == SystemUpdateAction.Download ? SystemUpdateAction.NoAction : UpdateAction);
				// Example: CheckAndApply (2) with MTP (2 << 6 = 128) gives 130, or 0x82; Check
				// with Wifi gives 1.
				var actionByte = (byte)(theAction | ((byte)this.UpdateMethod << UpdateMethodBitIndex));
				// The string comes before the action byte.
				outputStream.Write8(Parameter);
				outputStream.Write(actionByte);
            }

            return payloadBuffer.ToArray();
		}
	}

	public override void Read(IDataInputStream inputStream)
	{
		throw new System.NotSupportedException();
	}
}
