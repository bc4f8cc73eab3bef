/*
 * Builds the event poll payload. It is either empty or carries the queue item id as one big-endian
 * 32-bit int.
 */
using System.IO;
using BM3Infrastructure.Enums;
using BM3Infrastructure.Helpers;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Requests;

public class PollNewEventDataRequest : DataPayload
{
	public int? EventQueueItemId { get; set; }
	public override byte[] GetPayLoad()
	{
		using MemoryStream memoryStream = new MemoryStream();
		using (DataOutputStream dataOutputStream = new DataOutputStream(memoryStream))
		{
			// A null id produces a zero-length payload, not a placeholder value such as 0.
			if (EventQueueItemId.HasValue)
			{
				dataOutputStream.Write(BigEndian.ToBigEndian(EventQueueItemId.Value));
			}
		}
		return memoryStream.ToArray();
	}
}
