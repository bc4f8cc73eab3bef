/*
 * Builds a player lookup payload whose length varies: the flags byte always, the player id only
 * when non-empty, and the offset and count pair only when a maximum is set.
 */
using System.IO;
using BM3Infrastructure.Enums;
using BM3Infrastructure.Helpers;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Requests;

public class GetPlayerRequest : DataPayload
{
	public string PlayerId { get; set; }
	public uint Offset { get; set; } = 0;
	public uint? MaxNumberOfPlayers { get; set; }

	public override byte[] GetPayLoad()
	{
		using MemoryStream memoryStream = new MemoryStream();
		using (DataOutputStream dataOutputStream = new DataOutputStream(memoryStream))
		{
			dataOutputStream.Write(ParameterFlags);
			if (!string.IsNullOrEmpty(PlayerId))
			{
				dataOutputStream.Write8(PlayerId);
			}
			// Offset goes out only together with MaxNumberOfPlayers, so without a maximum a
			// non-zero Offset is silently dropped. Example: Offset 20 and maximum 10 append two
			// big-endian values.
			if (MaxNumberOfPlayers.HasValue)
			{
				dataOutputStream.Write(BigEndian.ToBigEndian(Offset));
				dataOutputStream.Write(BigEndian.ToBigEndian(MaxNumberOfPlayers.Value));
			}
		}
		return memoryStream.ToArray();
	}
}
