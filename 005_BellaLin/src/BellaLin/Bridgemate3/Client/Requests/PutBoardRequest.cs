/*
 * Builds the payload that assigns boards to one table in one round. It writes section letter,
 * big-endian table number and round, a 16-bit board count, then each board number as a big-endian
 * 32-bit int. Create sets the count from the list; setting properties directly leaves that to the
 * caller.
 */
using System.Collections.Generic;
using System.IO;
using BellaLin.Bridgemate3.Infrastructure.Models;
using BM3Infrastructure.Enums;
using BM3Infrastructure.Helpers;
using BM3Infrastructure.Services.PacketServices;
using DataOutputStream = BM3Infrastructure.Services.PacketServices.DataOutputStream;

namespace BellaLin.Bridgemate3.Client.Requests;

public class PutBoardRequest : DataPayload
{
	public string SectionLetterId { get; set; }
	public int TableNumberId { get; set; }
	public int RoundId { get; set; }
	public short NumberOfBoards { get; set; }
	public List<int> BoardNumbers { get; set; }

	public PutBoardRequest()
	{
		BoardNumbers = new List<int>();
	}

	public static PutBoardRequest Create(BoardModel boardModel)
	{
		// Maps BoardIds onto BoardNumbers; the list is shared, not copied.
		return Create(boardModel.SectionLetterId, boardModel.TableNumberId, boardModel.RoundId, boardModel.BoardIds);
	}

	public static PutBoardRequest Create(string sectionLetterId, int tableNumberId, int roundId, List<int> boardNumbers)
	{
		return new PutBoardRequest
			{
				SectionLetterId = sectionLetterId,
				TableNumberId = tableNumberId,
				RoundId = roundId,
				NumberOfBoards = (short)boardNumbers.Count,
				BoardNumbers = boardNumbers
			};
	}

	public override byte[] GetPayLoad()
	{
		using MemoryStream memoryStream = new MemoryStream();
		using (DataOutputStream dataOutputStream = new DataOutputStream(memoryStream))
		{
			// This payload has no flags byte, unlike the Get requests.
			dataOutputStream.Write8(SectionLetterId);
			dataOutputStream.Write(BigEndian.ToBigEndian(TableNumberId));
			dataOutputStream.Write(BigEndian.ToBigEndian(RoundId));
			// The count is written as stored, even if BoardNumbers has since changed size.
			dataOutputStream.Write(BigEndian.ToBigEndian(NumberOfBoards));
			foreach (int boardNumber in BoardNumbers)
			{
				dataOutputStream.Write(BigEndian.ToBigEndian(boardNumber));
			}
		}
		return memoryStream.ToArray();
	}
}
