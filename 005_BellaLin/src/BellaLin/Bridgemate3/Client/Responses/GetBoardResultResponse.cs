/*
 * Decodes board results. After the payload length comes a record count. Each record holds a
 * section id, big-endian table, round and board numbers, a scoring side byte and a big-endian pair
 * player number. Nine single bytes follow for pair switch, declarer, denomination, level, stake,
 * tricks, lead suit, lead rank and completion. Each record becomes a BoardResultModel stamped with
 * the current local time's ticks and source CARBON.
 */
using BM3Infrastructure.Enums;
using BellaLin.Bridgemate3.Infrastructure.Models;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Responses;

public class GetBoardResultResponse : DataPayload
{
  public short NumberOfRecords { get; set; }

  public List<BoardResultModel> BoardResultList { get; set; }

  public GetBoardResultResponse() : base()
  {
    BoardResultList = new List<BoardResultModel>();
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
    // The count is read with BitConverter in the host byte order, not big-endian like the fields
    // that follow.
    NumberOfRecords = BitConverter.ToInt16(inputStream.ReadBytes(2), 0);
    for (int recordIndex = NumberOfRecords; recordIndex > 0; recordIndex--)
    {
      string sectionId = inputStream.ReadString8();
      int tableNumberId = inputStream.ReadBigEndianInt32();
      int roundNumberId = inputStream.ReadBigEndianInt32();
      int boardNumberId = inputStream.ReadBigEndianInt32();
      B3I_ScoringSide scoringSide = (B3I_ScoringSide)inputStream.ReadByte();
      BoardResultModel result = new BoardResultModel(DateTime.Now.Ticks, 0, sectionId, tableNumberId, roundNumberId,
        boardNumberId, scoringSide, B3I_Source.CARBON, false);
      result.PairPlayer = inputStream.ReadBigEndianInt32();
      // Any non-zero byte becomes true.
      result.PairSwitch = Convert.ToBoolean(inputStream.ReadByte());
      result.DeclarerDirection = (B3I_Direction)inputStream.ReadByte();
      result.Denomination = (B3I_Denomination)inputStream.ReadByte();
      result.Level = (B3I_ContractLevel)inputStream.ReadByte();
      result.Stake = (B3I_Stake)inputStream.ReadByte();
      result.Tricks = inputStream.ReadByte();
      result.LeadCardSuit = (B3I_Suit)inputStream.ReadByte();
      result.LeadCardRank = (B3I_CardRank)inputStream.ReadByte();
      // Convert.ToSByte throws OverflowException for byte values above 127, which ends the read.
      result.Complete = Convert.ToSByte(inputStream.ReadByte());

      BoardResultList.Add(result);
    }
  }
}
