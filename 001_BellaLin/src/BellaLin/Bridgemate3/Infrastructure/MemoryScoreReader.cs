/*
 * Keeps board results and scoring groups in memory and answers score lookups against them.
 * Lookups, merges and group queries all work on the same result list, which is held by reference,
 * so the caller's list is changed in place until SetBoardResults swaps in another. UpdateResults
 * uses GetBoardResult's section, table, round and board key to decide whether an incoming result
 * replaces a stored one or is appended.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using BellaLin.Bridgemate3.Infrastructure.Models;
using BellaLin.Framework.Net5.Interfaces;
using BellaLin.Framework.Net5.Logging;

namespace BellaLin.Bridgemate3.Infrastructure;

public class MemoryScoreReader : IGetScore
{
    private static readonly ILoggingService DebugLogger = LoggingProvider.GetLogger("DebugLogger");
    private List<TwinnedBoardResult> _boardResults;

    private List<TwinnedBoardResult> BoardResults
    {
        get => _boardResults;
        set => _boardResults = value;
    }

    private readonly List<ScoringGroupModel> _scoringGroups;

    public MemoryScoreReader(List<TwinnedBoardResult> boardResults, List<ScoringGroupModel> scoringGroups)
    {
        _boardResults = boardResults;
        _scoringGroups = scoringGroups;
    }

    public void UpdateResults(IEnumerable<TwinnedBoardResult> boardResults)
    {
        DebugLogger.Debug($"{nameof(MemoryScoreReader)}.{nameof(UpdateResults)}({boardResults.Count()})");
        
        foreach (TwinnedBoardResult boardResult in boardResults)
        {
            // The lookup skips entries flagged deleted, so a deleted result with the same key
            // stays in the list and the incoming one is appended beside it.
            TwinnedBoardResult existingBoardResult = GetBoardResult(boardResult.SectionLetters, boardResult.TableNumber, boardResult.RoundNumber, boardResult.BoardNumber); 
            if (existingBoardResult != null)
            {
                // Remove then Add moves the replaced result to the end of the list rather than
                // keeping its old position.
                _boardResults.Remove(existingBoardResult);    
                _boardResults.Add(boardResult);
            }
            else
            {
                BoardResults.Add(boardResult);
            }

        }
    }

    public TwinnedBoardResult GetBoardResult(string sectionLetter, int tableNumber, int RoundNumber, int BoardNumber)
    {
        var stopwatch = new System.Diagnostics.Stopwatch();
        stopwatch.Start();
        // A linear scan that returns the first live match, or null when none of the four keys
        // match together.
        TwinnedBoardResult? result = _boardResults.Where((br)
            =>  br.SectionLetters ==  sectionLetter && br.TableNumber == tableNumber && br.RoundNumber == RoundNumber && br.BoardNumber == BoardNumber && !br.IsDeleted).FirstOrDefault();
        stopwatch.Stop();

        return result;

    }

    public List<TwinnedBoardResult> GetBoardResultsInScoringGroup(string sectionLetter, int boardNumber)
    {
        // Single throws when no scoring group, or more than one, contains the section.
        ScoringGroupModel scoringGroup = _scoringGroups.Where(sg => sg.Sections.Any(section => section.SectionLetterId == sectionLetter)).Single();
        var sectionLettersForScoringGroup = scoringGroup.Sections.Select(s => s.SectionLetterId).Distinct().ToList();
        // Results are paired with every group and filtered down to the chosen one, so each result
        // appears once; deleted entries are not excluded. For sections A and B and board 3, A's
        // results come before B's, each ordered by round and then table.
        return _boardResults
            .SelectMany(br => _scoringGroups, (br, sg) => new {br, sg})
            .Where(b => (b.br.BoardNumber == boardNumber) && (b.sg == scoringGroup) && (sectionLettersForScoringGroup.Contains(b.br.SectionLetters)))
            .OrderBy(b => b.br.SectionLetters).ThenBy(b => b.br.RoundNumber).ThenBy(b => b.br.TableNumber).Select(b => b.br).ToList();
    }

    public void SetBoardResults(List<TwinnedBoardResult> boardResults)
    {
        BoardResults = boardResults;
    }
}
