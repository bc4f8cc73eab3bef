/*
 * Decodes a bar category list. After the payload length comes a big-endian 16-bit count, then per
 * category an id byte, a big-endian 16-bit sort order and a String8 name. Categories are appended,
 * so a count that reads as zero or negative adds nothing.
 */
using BellaLin.Bridgemate3.Infrastructure.Models;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Responses;

public class GetBarCategoryResponse : DataPayload
{
  public List<BarCategoryModel> Categories { get; set; }

  public GetBarCategoryResponse() : base()
  {
    Categories = new List<BarCategoryModel>();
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
    var numberOfCategories = inputStream.ReadBigEndianInt16();
    for (int i = 0; i < numberOfCategories; i++)
    {
      Categories.Add(new BarCategoryModel()
      {
        CategoryId = inputStream.ReadByte(),
        SortOrder = (ushort)inputStream.ReadBigEndianInt16(),
        CategoryName = inputStream.ReadString8()
      });
    }
  }
}
