/*
 * Carries one session's guid, name and event date. GetPayLoad writes the two strings with Write8,
 * then the date as whole Unix seconds in 8 big-endian bytes. Read decodes that same layout after
 * first calling DecodePayloadLength. Unlike the other Put requests shown here, this one can also
 * be read back.
 */
using System;
using System.Buffers.Binary;
using System.IO;
using BM3Infrastructure.Helpers;
using BM3Infrastructure.Services.PacketServices;
using BellaLin.Bridgemate3.Infrastructure.Models;

namespace BellaLin.Bridgemate3.Client.Requests;

public class PutSessionRequest : DataPayload
{
	public static PutSessionRequest Create(SessionModel session)
	{
		return Create(session.SessionGuid, session.Name, session.EventDate);
	}

	public static PutSessionRequest Create(string guid, string name, DateTime eventDate)
	{
		return new PutSessionRequest
		{
			Session = 
			{
                SessionGuid = guid,
				Name = name,
				EventDate = eventDate
			}
		};
	}

    public SessionModel Session { get; set; }

    public PutSessionRequest()
	{
        this.Session = new SessionModel();
	}

	public override byte[] GetPayLoad()
	{
		using (var payloadBuffer = new MemoryStream())
		{
			using (var outputStream = new DataOutputStream(payloadBuffer))
			{
				//  Mandatory parameters
				outputStream.Write8(Session.SessionGuid);
				outputStream.Write8(Session.Name);
                // DateTimeOffset takes its offset from the DateTime's Kind: a Utc value keeps
                // offset zero, while a Local or Unspecified value uses the machine's offset. The
                // seconds therefore count from the UTC instant, and any fraction of a second is
                // dropped.
                var secondsSinceEpoch = new DateTimeOffset(Session.EventDate).ToUnixTimeSeconds();	//	EventDate_T, 64-bit signed integer (8 bytes big endian format with a range from -9223372036854775808 to 9223372036854775807) representing the date and time to use as event date
				outputStream.Write(BigEndian.ToBigEndian(secondsSinceEpoch));
			}

			return payloadBuffer.ToArray();
		}
	}

	public override void Read(IDataInputStream inputStream)
	{
		// The payload length is consumed first, so the string reads start at the first field.
		this.DecodePayloadLength(inputStream);

        this.Session.SessionGuid = inputStream.ReadString8();        
		this.Session.Name = inputStream.ReadString8();

        var secondsSinceEpoch = BinaryPrimitives.ReadInt64BigEndian(inputStream.ReadBytes(8));
        // FromUnixTimeSeconds gives a UTC instant, and LocalDateTime turns it back into local
        // wall-clock time with Kind Local, matching how GetPayLoad interpreted a Local date.
        this.Session.EventDate = DateTimeOffset.FromUnixTimeSeconds(secondsSinceEpoch).LocalDateTime;
	}
}
