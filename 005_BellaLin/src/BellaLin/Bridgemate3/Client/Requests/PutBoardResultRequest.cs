/*
 * Turns a BoardResultModel into a fixed-order payload for one board result. Create copies and
 * narrows the model values. GetPayLoad writes the section letter, four big-endian ints (table,
 * round, board, pair player), then scoring side, the pair flag, declarer direction, contract,
 * tricks, lead card and completion, mostly as single bytes.
 */
using System.IO;
using BellaLin.Bridgemate3.Infrastructure.Models;
using BM3Infrastructure.Enums;
using BM3Infrastructure.Helpers;
using BM3Infrastructure.Services.PacketServices;
using DataOutputStream = BM3Infrastructure.Services.PacketServices.DataOutputStream;

namespace BellaLin.Bridgemate3.Client.Requests;

public class PutBoardResultRequest : DataPayload
{
	public static PutBoardResultRequest Create(BoardResultModel brm)
	{
		return new PutBoardResultRequest
			{
				SectionLetterId = brm.SectionLetterId,
				TableNumberId = brm.TableNumberId,
				RoundId = brm.RoundId,
				BoardId = brm.BoardId,
				ScoringSide = brm.ScoringSide,
				PairPlayer = brm.PairPlayer,
				PairSwith = brm.PairSwitch,
				Direction = brm.DeclarerDirection,
				Denomination = brm.Denomination,
				Level = (byte)(brm.Level < 0 ? 0 : brm.Level),
				Stake = brm.Stake,
				Tricks = (byte)brm.Tricks,
				LeadCardSuit = brm.LeadCardSuit,
				LeadCardRank = brm.LeadCardRank,
				Complete = (byte)brm.Complete
			};
	}
	public string SectionLetterId { get; set; }
	public int TableNumberId { get; set; }
	public int RoundId { get; set; }
	public int BoardId { get; set; }
	public B3I_ScoringSide ScoringSide { get; set; }
	public int PairPlayer { get; set; }
	public bool PairSwith { get; set; }
	public B3I_Direction Direction { get; set; }
	public B3I_Denomination Denomination { get; set; }
	public byte Level { get; set; }
	public B3I_Stake Stake { get; set; }
	public byte Tricks { get; set; }
	public B3I_Suit LeadCardSuit { get; set; }
	public B3I_CardRank LeadCardRank { get; set; }
	public byte Complete { get; set; }

	public override byte[] GetPayLoad()
	{
		using MemoryStream memoryStream = new MemoryStream();
		using (DataOutputStream dataOutputStream = new DataOutputStream(memoryStream))
		{
			// The write order below is the wire layout, and no flags byte precedes it. Moving a
			// line shifts every later field.
			dataOutputStream.Write8(SectionLetterId);
			dataOutputStream.Write(BigEndian.ToBigEndian(TableNumberId));
			dataOutputStream.Write(BigEndian.ToBigEndian(RoundId));
			dataOutputStream.Write(BigEndian.ToBigEndian(BoardId));
			dataOutputStream.Write((byte)ScoringSide);
			dataOutputStream.Write(BigEndian.ToBigEndian(PairPlayer));
			// Written through the bool overload of Write.
			dataOutputStream.Write(PairSwith);
			dataOutputStream.Write((byte)Direction);
			dataOutputStream.Write((byte)Denomination);
			dataOutputStream.Write(Level);
			dataOutputStream.Write((byte)Stake);
			dataOutputStream.Write(Tricks);
			dataOutputStream.Write((byte)LeadCardSuit);
			dataOutputStream.Write((byte)LeadCardRank);
			dataOutputStream.Write(Complete);
		}
		return memoryStream.ToArray();
	}
}
