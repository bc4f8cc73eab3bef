using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Responses;

/// <summary>
/// Despite the file name, this type is BaseResponse. Every member throws NotImplementedException.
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
