/*
 * Serves only as a DataPayload type: reading, writing and building the payload all throw
 * NotImplementedException, so no response body can be decoded through it.
 */
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Responses;

public class DeleteScoringGroupResponse: DataPayload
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
    throw new NotImplementedException();
  }
}
