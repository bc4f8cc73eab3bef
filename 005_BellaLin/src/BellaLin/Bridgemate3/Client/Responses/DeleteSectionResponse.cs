/*
 * Reading consumes only the payload length via DecodePayloadLength and keeps no other data;
 * building or writing this response throws NotImplementedException.
 */
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Responses;

public class DeleteSectionResponse : DataPayload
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
