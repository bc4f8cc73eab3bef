/*
 * Looks up twinned board results: one result by section, table, round and board, or all results in
 * a section's scoring group for one board.
 */
using System.Collections.Generic;
using BellaLin.Bridgemate3.Infrastructure.Models;

namespace BellaLin.Bridgemate3.Infrastructure;

public interface IGetScore
{
    TwinnedBoardResult GetBoardResult(string sectionLetter, int tableNumber, int roundNumber, int boardNumber);
    List<TwinnedBoardResult> GetBoardResultsInScoringGroup(string sectionLetter, int boardNumber);
}
