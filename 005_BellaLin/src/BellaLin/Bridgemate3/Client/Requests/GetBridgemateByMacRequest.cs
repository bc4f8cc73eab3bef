/*
 * Builds the MAC lookup payload: only the Mac string through Write8, with no flags byte before it.
 */
using System.IO;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Requests;

public class GetBridgemateByMacRequest : DataPayload
{
	public string Mac { get; set; }
	public override byte[] GetPayLoad()
	{
		using MemoryStream memoryStream = new MemoryStream();
		using (DataOutputStream dataOutputStream = new DataOutputStream(memoryStream))
		{
			dataOutputStream.Write8(Mac);
		}
		return memoryStream.ToArray();
	}
}
