/*
 * Decodes board assignments. After the payload length comes a record count. Each record then holds
 * a String8 section id, big-endian 32-bit table and round numbers, a big-endian 16-bit board count
 * and that many big-endian 32-bit board ids. Each record becomes one BoardModel.
 */
using BellaLin.Bridgemate3.Infrastructure.Models;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Responses;

/// <summary>
///   The class for the GetBoard command.
/// </summary>
public class GetBoardResponse : DataPayload
{
  public short NumberOfRecords { get; set; }

  public List<BoardModel> BoardList { get; set; }

  public GetBoardResponse() : base()
  {
    BoardList = new List<BoardModel>();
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
    // The count is read with BitConverter in the host byte order, unlike the big-endian reads
    // below; on a little-endian host the bytes 0x02 0x00 give 2.
    NumberOfRecords = BitConverter.ToInt16(inputStream.ReadBytes(2), 0);
    for (int recordIndex = NumberOfRecords; recordIndex > 0; recordIndex--)
    {
      string sectionId = inputStream.ReadString8();
      int tableNumberId = inputStream.ReadBigEndianInt32();
      int roundNumberId = inputStream.ReadBigEndianInt32();
      short numberOfBoards = inputStream.ReadBigEndianInt16();
      List<int> boards = new List<int>();
      for (int boardIndex = 1; boardIndex <= numberOfBoards; boardIndex++)
      {
        int boardId = inputStream.ReadBigEndianInt32();
        boards.Add(boardId);
      }
      BoardList.Add(new BoardModel(sectionId, tableNumberId, roundNumberId, boards));
    }
  }
}
