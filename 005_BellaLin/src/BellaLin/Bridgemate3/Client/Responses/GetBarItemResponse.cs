/*
 * Decodes bar items. After the payload length comes a big-endian 16-bit count, then per item an
 * item id byte, a category id byte, a big-endian 16-bit sort order, a big-endian 32-bit price and
 * a String8 name. Items are appended to the constructor's list.
 */
using BellaLin.Bridgemate3.Infrastructure.Models;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Responses;

public class GetBarItemResponse : DataPayload
{
  public List<BarItemModel> Items { get; set; }

  public GetBarItemResponse() : base()
  {
    Items = new List<BarItemModel>();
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
    // A count whose high byte is 0x80 or above reads as negative, so the loop adds no items.
    var numberOfItems = inputStream.ReadBigEndianInt16();
    for (int i = 0; i < numberOfItems; i++)
    {
      Items.Add(new BarItemModel()
      {
        ItemId = inputStream.ReadByte(),
        CategoryId = inputStream.ReadByte(),
        SortOrder = (ushort)inputStream.ReadBigEndianInt16(),
        Price = inputStream.ReadBigEndianInt32(),
        ItemName = inputStream.ReadString8()
      });
    }
  }
}
