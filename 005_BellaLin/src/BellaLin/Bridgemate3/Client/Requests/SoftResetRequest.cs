using System;
using System.IO;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Requests;

/// <summary>
/// Request that clears data on a terminal, sending one options byte.
/// </summary>
public class SoftResetRequest : DataPayload
{
    /// <summary>N.B. This enum is not the same as the 'mask' in the SSG</summary>
    [Flags]
    public enum ResetType
	{
		KeepPersistentData = 0x00,
		DropPlayers = 0x01,
		DropBarItems = 0x02,
		DropBarOrders = 0x04,
		/// <summary>
		/// DropAllTables is the three flags above combined: 0x01, 0x02 and 0x04.
		/// </summary>
		DropAllTables = 0x07,
		FullSystemCleanup = 0x80
	}

    public ResetType ResetOption { get; set; }

    public SoftResetRequest()
	{
		this.ResetOption = ResetType.KeepPersistentData;
	}

	public override byte[] GetPayLoad()
	{
		using (var payloadBuffer = new MemoryStream())
		{
			using (var outputStream = new DataOutputStream(payloadBuffer))
			{
				outputStream.Write((byte)ResetOption);
			}

			return payloadBuffer.ToArray();
		}
	}

	public override void Read(IDataInputStream inputStream)
	{
		//  This method will never be called
	}
}
