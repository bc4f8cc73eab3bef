/*
 * Declares no fields or constructor of its own, so an instance carries no decoded data; it must
 * not reach any reading, writing or payload-building path.
 */
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Responses;

/// <summary>
/// Every member throws NotImplementedException.
/// </summary>
public class BaseResponse : DataPayload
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
