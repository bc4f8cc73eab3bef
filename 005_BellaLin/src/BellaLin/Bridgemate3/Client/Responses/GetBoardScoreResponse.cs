/*
 * Decodes board scores. After the payload length comes a record count. Each record holds a section
 * id, big-endian table, round and board numbers, a scoring side byte, a pair switch byte, a
 * two-byte score and a completion byte. Each record is appended as a BoardScoreModel.
 */
using BellaLin.Bridgemate3.Infrastructure.Models;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Responses;

public class GetBoardScoreResponse : DataPayload
{
  public short NumberOfRecords { get; set; }

  public List<BoardScoreModel> BoardScoreList { get; set; }

  public GetBoardScoreResponse() : base()
  {
    BoardScoreList = new List<BoardScoreModel>();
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
    NumberOfRecords = BitConverter.ToInt16(inputStream.ReadBytes(2), 0);
    for (int recordIndex = NumberOfRecords; recordIndex > 0; recordIndex--)
    {
      BoardScoreModel result = new BoardScoreModel();
        result.SectionLetterId = inputStream.ReadString8();
        result.TableNumberId = inputStream.ReadBigEndianInt32();
        result.RoundId = inputStream.ReadBigEndianInt32();
        result.BoardId = inputStream.ReadBigEndianInt32();
        result.ScoringSide = inputStream.ReadByte();
        result.PairSwitch = Convert.ToBoolean(inputStream.ReadByte());
        // The score, like the record count, is read with BitConverter in the host byte order while
        // the ids are big-endian; on a little-endian host 0xFE 0xFF gives -2.
        result.ScoreValue = BitConverter.ToInt16(inputStream.ReadBytes(2), 0);
        result.Complete = inputStream.ReadByte();
        
        BoardScoreList.Add(result);
    }
  }
}
