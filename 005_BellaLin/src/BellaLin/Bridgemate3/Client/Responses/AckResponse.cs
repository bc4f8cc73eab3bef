/*
 * Decodes an acknowledgement by consuming only the payload length through DecodePayloadLength,
 * storing nothing else; building or writing one throws NotImplementedException.
 */
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Responses;

public class AckResponse: DataPayload
{
  public AckResponse():base()
  {
  }
  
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
