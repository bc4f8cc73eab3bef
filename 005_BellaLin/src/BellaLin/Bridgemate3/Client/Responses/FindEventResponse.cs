using System;
using BellaLin.Bridgemate3.Infrastructure.Models;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Responses;

/// <summary>
///   The class for the find event or session command.
/// </summary>
public class FindEventResponse : DataPayload
{
  public SessionModel ev { get; set; }

  public FindEventResponse() : base()
  {
    ev = new SessionModel();
  }

  public override byte[] GetPayLoad()
  {
    throw new NotImplementedException();
  }

  public override void Write(IDataOutputStream outputStream)
  {
    throw new NotImplementedException();
  }

  /// <summary>
  /// Fields come in order: guid, name, then an 8-byte date. That date is read as big-endian Unix
  /// seconds, as PutSessionRequest writes it and GetEventsResponse reads it, and converted to
  /// local time.
  /// </summary>
  public override void Read(IDataInputStream inputStream)
  {
    DecodePayloadLength(inputStream);
    ev.SessionGuid = inputStream.ReadString8();
    ev.Name = inputStream.ReadString8();
    var secondsSinceEpochBytes = inputStream.ReadBytes(8);
    ev.EventDate = System.DateTimeOffset.FromUnixTimeSeconds(BM3Infrastructure.Helpers.BigEndian.GetInt64(secondsSinceEpochBytes))
      .LocalDateTime;
  }
}
