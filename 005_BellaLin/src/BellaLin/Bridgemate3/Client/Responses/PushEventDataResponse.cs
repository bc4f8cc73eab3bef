/*
 * Exists only as a DataPayload type for this response; Read, GetPayLoad and Write all throw
 * NotImplementedException, so no data is decoded.
 */
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Responses;

public class PushEventDataResponse : DataPayload
{
  public override void Read(IDataInputStream inputStream)
  {
    throw new NotImplementedException();
  }

  public override byte[] GetPayLoad()
  {
    throw new NotImplementedException();
  }

  public override void Write(IDataOutputStream outputStream)
  {
    throw new NotImplementedException();
  }
}
