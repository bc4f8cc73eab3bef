/*
 * Builds mock board results for a table and round, drawing the contract, stake, tricks, declarer
 * and lead at random with weighted choices. AddRandomResults finds the round's entry in the
 * movement, takes its boards and single seating, and calls GetRandomResult once per board. Every
 * result is tagged as a mock source and scored for North-South. In two-sided mode each board
 * yields the result plus an inverted clone for the opponent.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using BellaLin.Bridgemate3.Infrastructure.Models;
using BM3Infrastructure.Enums;
using BellaLin.Framework.Net5.Extensions;

namespace BellaLin.Bridgemate3.Infrastructure.Util
{
    public static class RandomBoardResultGenerator
    {
        public static List<BoardResultModel> AddRandomResults(bool twoSided, string section, List<RoundModel> movement, int tableNumber, int roundNumber)
        {
            // Single throws unless exactly one movement entry matches both the round and the
            // table.
            RoundModel? round = movement.Where(s => s.RoundId == roundNumber && s.TableNumberId == tableNumber).Single();
            List<BoardResultModel> results = [];

            List<int> boardNumbers = round.GetBoardIds();

            // The round must carry exactly one seating; its pairs become the player and opponent
            // of every generated board.
            MovementModel seating = round.Movements.Single();
        
            foreach (int boardNumber in boardNumbers)
            {
                List<BoardResultModel> randomResult = GetRandomResult(twoSided, section, tableNumber, roundNumber, boardNumber, seating.PairNorthSouth, seating.PairEastWest);
                results.AddRange(randomResult);
            }
            return results;
        }

        public static List<BoardResultModel> GetRandomResult(bool twoSided, string sectionLetters, int tableNumber, int roundNumber, int boardNumber, int ns, int ew)
        {
            B3I_Denomination denomination = new B3I_Denomination[] { B3I_Denomination.Clubs, B3I_Denomination.Diamonds, B3I_Denomination.Hearts, B3I_Denomination.Spades, B3I_Denomination.NoTrump }.GetRandomElement();
            // Repeated entries weight the draw: Four appears 4 times in 13, so it is the most
            // likely level.
            B3I_ContractLevel level = new B3I_ContractLevel[] { B3I_ContractLevel.One, B3I_ContractLevel.Two, B3I_ContractLevel.Two, B3I_ContractLevel.Three, B3I_ContractLevel.Three, B3I_ContractLevel.Three, B3I_ContractLevel.Four, B3I_ContractLevel.Four, B3I_ContractLevel.Four, B3I_ContractLevel.Four, B3I_ContractLevel.Five, B3I_ContractLevel.Six, B3I_ContractLevel.Seven }.GetRandomElement();
            // Normal fills 7 of the 10 slots, Doubled 2 and Redoubled 1.
            B3I_Stake stake = new B3I_Stake[] { B3I_Stake.Normal, B3I_Stake.Normal, B3I_Stake.Normal, B3I_Stake.Normal, B3I_Stake.Normal, B3I_Stake.Normal, B3I_Stake.Normal, B3I_Stake.Doubled, B3I_Stake.Doubled, B3I_Stake.Redoubled }.GetRandomElement();
            B3I_ScoringSide scoringSide = B3I_ScoringSide.NorthSouth;
            // Range(4, 9) gives 4 to 12, and 17 extras follow, 26 values in all; 8 appears 5
            // times, so the draw is about 5 in 26, and the result never leaves 4 to 12.
            int tricks = Enumerable.Range(4, 9).Concat(new int[] { 5, 6, 6, 7, 7, 7, 8, 8, 8, 8, 9, 9, 9, 10, 10, 11, 12 }).GetRandomElement();
            // The pair draw picks the side, then a seat within it; if ns equals ew, the
            // North-South branch is always taken.
            B3I_Direction declarerDirection = new int[] { ns, ew }.GetRandomElement() == ns ? new B3I_Direction[] { B3I_Direction.North, B3I_Direction.South }.GetRandomElement() : new B3I_Direction[] { B3I_Direction.East, B3I_Direction.West }.GetRandomElement();
            B3I_Suit leadCardSuit = new B3I_Suit[] { B3I_Suit.Clubs, B3I_Suit.Diamonds, B3I_Suit.Hearts, B3I_Suit.Spades }.GetRandomElement();
            B3I_CardRank leadCardRank = new B3I_CardRank[] { B3I_CardRank.Two, B3I_CardRank.Three, B3I_CardRank.Four, B3I_CardRank.Five, B3I_CardRank.Six, B3I_CardRank.Seven, B3I_CardRank.Eight, B3I_CardRank.Nine, B3I_CardRank.Ten, B3I_CardRank.Jack, B3I_CardRank.Queen, B3I_CardRank.King, B3I_CardRank.Ace }.GetRandomElement();

            // The current tick count serves as the first constructor value, so results built in
            // quick succession can share it.
            BoardResultModel boardResult = new BoardResultModel(DateTime.Now.Ticks, BoardResultModel.NoDatabaseId, sectionLetters, tableNumber, roundNumber, boardNumber, scoringSide, B3I_Source.Mock, false)
            {
                Denomination = denomination,
                Level = level,
                Stake = stake,
                Tricks = tricks,
                PairPlayer = ns,
                Opponent = ew,
                DeclarerDirection = declarerDirection,
                LeadCardRank = leadCardRank,
                LeadCardSuit = leadCardSuit
            };
            if (twoSided)
            {
                // The inverted clone is built for the opponent pair and returned after the
                // original.
                BoardResultModel boardResultInverted = boardResult.GetInvertedClone(boardResult.Opponent, true, false);
                return [boardResult, boardResultInverted];
            }
            return [boardResult];
        }
    }
}
