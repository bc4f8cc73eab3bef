/*
 * Reading consumes just the payload length through DecodePayloadLength and leaves the rest of the
 * stream unread; GetPayLoad and Write throw NotImplementedException.
 */
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Responses;

public class ExportDatabaseResponse : DataPayload
{
  public override byte[] GetPayLoad()
  {
    throw new NotImplementedException();
  }

  public override void Write(IDataOutputStream outputStream)
  {
    throw new NotImplementedException();
  }

  public override void Read(IDataInputStream inputStream)
  {
    DecodePayloadLength(inputStream);
  }
}
