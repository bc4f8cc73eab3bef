/*
 * Builds a timer state query whose optional filters narrow from none, to a section, to one table
 * in it. GetPayLoad derives the flags byte from which values are set and writes only those values
 * after it, so the flags match the body. Read decodes a fixed three-field layout.
 */
using System.IO;
using BellaLin.Framework.Net5.Extensions;
using BM3Infrastructure.Enums;
using BM3Infrastructure.Helpers;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Requests;

public class GetTimerStateRequest : DataPayload
{
	/// <summary>Bits of ParameterFlags: which filters follow the flags byte, in payload order.</summary>
	[Flags]
	private enum IncludedParameters : byte { None = 0, SectionLetter = 1, TableNumber = 2 }

	public string SectionLetterId { get; set; }
	public int? TableNumberId { get; set; }
	public override byte[] GetPayLoad()
	{
		IncludedParameters includedParameters = IncludedParameters.None;
		// If there is no section letter, a table number is dropped too. Example: section "A" with
		// table 3 gives flags 1|2 = 3, then the letter, then four table bytes.
		if (!SectionLetterId.IsNullOrEmpty())
		{
			includedParameters = IncludedParameters.SectionLetter;
			if (TableNumberId.HasValue)
			{
				includedParameters = includedParameters.SetFlag(IncludedParameters.TableNumber);
			}
		}
		using MemoryStream memoryStream = new MemoryStream();
		using (DataOutputStream dataOutputStream = new DataOutputStream(memoryStream))
		{
			dataOutputStream.Write((byte)includedParameters);
			// These conditions must stay identical to those that built the flags above, or the
			// flags would describe fields that are absent.
			if (!SectionLetterId.IsNullOrEmpty())
			{
				dataOutputStream.Write8(SectionLetterId);
				if (TableNumberId.HasValue)
				{
					dataOutputStream.Write(BigEndian.ToBigEndian(TableNumberId.Value));
				}
			}
		}
		return memoryStream.ToArray();
	}
	/// <summary>
	/// Reads flags, letter and table number unconditionally, after DecodePayloadLength, without
	/// consulting the flags byte.
	/// </summary>
	public override void Read(IDataInputStream inputStream)
	{
		DecodePayloadLength(inputStream);
		ParameterFlags = inputStream.ReadByte();
		SectionLetterId = inputStream.ReadString8();
		TableNumberId = inputStream.ReadBigEndianInt32();
	}
}
