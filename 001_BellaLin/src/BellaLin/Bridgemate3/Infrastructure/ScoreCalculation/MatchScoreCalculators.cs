/*
 * Scores one scoring group of twinned board results. The public method splits the results into
 * north-south and east-west lists and picks a matchpoint, team IMP, Butler or cross-IMP calculator
 * from the scoring type. It then feeds that single calculator one board at a time and resets it
 * between boards. The nested classes bind the generic calculator and date-score bases to
 * ParticipantModel, DomainCalculatableBoardResult and BoardMatchScoreModel, and their constructors
 * only set options. The Butler calculator chooses its date-score calculator from the given
 * calculation type, and the cross-IMP one derives division by number of plays from the settings.
 */
using BellaLin.Bridge.Net5.Score;
using BellaLin.Bridge.Net5.ScoreCalculation;
using BellaLin.Bridge.Net5.ScoreCalculation.Interfaces;
using BellaLin.Bridgemate3.Infrastructure.Constants.Score;
using BellaLin.Bridgemate3.Infrastructure.Extensions;
using BM3Infrastructure.Enums;
using BellaLin.Bridgemate3.Infrastructure.Models;
using BellaLin.Framework.Net5.Extensions;
using System;
using System.Collections.Generic;
using System.Linq;

namespace BellaLin.Bridgemate3.Infrastructure.ScoreCalculation;

public static class MatchScoreCalculators
{
    /// <summary>
    /// Returns every calculated result of both sides, sorted by participant number, and returns an
    /// empty list when no side has results. If expectedScores is null, it is taken from the largest
    /// board group of the first side that has results and is then kept for the other side.
    /// </summary>
    public static List<DomainCalculatableBoardResult> CalculateMatchpointsForScoringGroup(List<TwinnedBoardResult> resultsForScoringGroup,
                                                                                          Dictionary<string, WinnersType> winnersForSectionMapping,
                                                                                          ScoringTypes scoringType,
                                                                                          IIMPScoreCalculationSettings impScoreCalculationSettings,
                                                                                          bool giveAverageIfNoComparableScores,
                                                                                          int? expectedScores = null)
    {
        // Checked up front, so a null settings object fails even for matchpoint scoring, which
        // never passes it to its calculator.
        if (impScoreCalculationSettings == null) throw new ArgumentNullException(nameof(impScoreCalculationSettings));

        // Each twinned result adds its north-south result to one list and its east-west result to
        // the other, keeping input order.
        var resultsPerSide = new Dictionary<B3I_ScoringSide, List<BoardResultModel>>()
        {
            { B3I_ScoringSide.NorthSouth, resultsForScoringGroup.Select(r => r.NorthSouthResult).ToList() },
            { B3I_ScoringSide.EastWest, resultsForScoringGroup.Select(r => r.EastWestResult).ToList() }
        }; 


        // Decide upon calculator type
        IMatchScoreCalculation<ParticipantModel, DomainCalculatableBoardResult, BoardMatchScoreModel> calculator;
        // Butler is tested before cross IMP, so a type that passes both checks gets the Butler
        // calculator. A type that matches none throws NotImplementedException before any
        // calculation.
        switch (scoringType)
        {
            case ScoringTypes.MatchPoints:
                calculator = new DomainMatchpointCalculator(giveAverageIfNoComparableScores);
                break;
            // The three team IMP variants share one calculator, built with zero as
            // digitsBehindComma.
            case ScoringTypes.TeamIMP:
            case ScoringTypes.TeamIMP_1DIGIT:
            case ScoringTypes.TeamIMP_2DIGITS:
                calculator = new DomainTeamImpCalculator(impScoreCalculationSettings, 0);
                break;
            default:
                if (scoringType.IsButlerImpScoringMethod())
                {
                    calculator = new DomainButlerImpCalculator(impScoreCalculationSettings, scoringType.ToButlerDateScoreType(), 1);
                }
                else if (scoringType.IsCrossImpScoringMethod())
                {
                    calculator = new DomainCrossImpCalculator(impScoreCalculationSettings, 13);
                }
                else
                {
                    throw new NotImplementedException($"No matchscore calculator exists for scoringtype '{scoringType}'");
                }
                break;
        }

        var result = new List<DomainCalculatableBoardResult>();
        // North-south always runs first, so it sets expectedScores whenever none was passed in.
        foreach (var scoringSide in new[] { B3I_ScoringSide.NorthSouth, B3I_ScoringSide.EastWest })
        {
            var resultsForSide = resultsPerSide.SafeGet(scoringSide) ?? [];
            if (resultsForSide.Any())
            {
                // Group the board results per board, only results of the same board are compared
                var resultListsPerSection = resultsForSide.GroupBy(rfs => rfs.BoardId).ToList();

                // Example: north-south boards with 3 and 4 results give 4. Because expectedScores
                // is no longer null after that, east-west reuses 4 even if its own largest board
                // has 5.
                if (expectedScores == null)
                {
                    expectedScores = resultListsPerSection.Select(rpb => rpb.ToList().Count).Max();
                }
                // Set once per side before the first board is added, and each later Reset receives
                // the same value.
                calculator.ExpectedScores = expectedScores.Value;

                // Do the calculation per board, scores of different boards cannot be compared
                foreach (var brl in resultListsPerSection)
                {
                    // The same calculator instance handles every board of the side: results are
                    // added, calculated and collected, then Reset is called before the next
                    // board's group.
                    var list = brl.ToList();

                    // Each result is wrapped with the calculator's ScoreMethod and the winners
                    // type of its section. A SectionLetterId missing from winnersForSectionMapping
                    // throws KeyNotFoundException.
                    calculator.AddBoardResults(list.Select(br => new DomainCalculatableBoardResult(br, calculator.ScoreMethod, winnersForSectionMapping[br.SectionLetterId], true)));

                    var bValues = calculator.Calculate();
                    // Cast throws InvalidCastException if the calculator returns a value of any
                    // other type.
                    result.AddRange(bValues.Values.Cast<DomainCalculatableBoardResult>());

                    calculator.Reset(expectedScores.Value);
                }
            }
        }

        // Sort the results por participantnumber, which gives order per board per participant --> handy!
        var resultAsList = result.OrderBy(r => r.Participant.ParticipantNumber).ToList();

        // OrderBy is stable, so entries with the same participant number keep the side-then-board
        // order in which they were calculated.
        return resultAsList;
    }

    /// <summary>
    /// Binds the generic result collection base to this module's participant, result and match
    /// score types; the constructor only calls the base.
    /// </summary>
    public class DomainBoardResults : BoardResultCollectionBase<ParticipantModel, DomainCalculatableBoardResult, BoardMatchScoreModel>
    {
        public DomainBoardResults() : base()
        {

        }
    }

    /// <summary>
    /// Created for ScoringTypes.MatchPoints; the flag is copied to
    /// GiveAverageRatherThanAveragePlusForOneScore.
    /// </summary>
    public class DomainMatchpointCalculator : NeubergMatchpointCalculatorBase<ParticipantModel, DomainCalculatableBoardResult, BoardMatchScoreModel>
    {
        public DomainMatchpointCalculator(bool giveAverageIfNoComparableScores) : base()
        {
            GiveAverageRatherThanAveragePlusForOneScore = giveAverageIfNoComparableScores;
        }
    }

    /// <summary>
    /// Same setup on the pre-Neuberg base; the scoring-group method above never creates it.
    /// </summary>
    public class DomainPreNeubergMPCalculator : PreNeubergMatchpointCalculatorBase<ParticipantModel, DomainCalculatableBoardResult, BoardMatchScoreModel>
    {
        public DomainPreNeubergMPCalculator(bool giveAverageIfNoComparableScores) : base()
        {
            GiveAverageRatherThanAveragePlusForOneScore = giveAverageIfNoComparableScores;
        }
    }

    public class DomainButlerImpCalculator : ButlerCalculatorBase<ParticipantModel, DomainCalculatableBoardResult, BoardMatchScoreModel>
    {
        /// <summary>
        /// Weighted and OmitWeighted10Percent each get their own date-score calculator, while
        /// NoCorrrection and any other value fall through to the default one.
        /// </summary>
        public DomainButlerImpCalculator(IIMPScoreCalculationSettings settings, BM3Infrastructure.Enums.ButlerDateScoreCalculationType butlerDateScoreCalculationType, short digitsBehindComma = 1)  : base(settings, digitsBehindComma)
        {
            switch (butlerDateScoreCalculationType)
            {
                case BM3Infrastructure.Enums.ButlerDateScoreCalculationType.Weighted:
                    DateScoreCalculator = new DomainNBBDateScoreCalculator();
                    break;
                case BM3Infrastructure.Enums.ButlerDateScoreCalculationType.OmitWeighted10Percent:
                    DateScoreCalculator = new DomainOmitWeighted10PercentOmitExtremesDateScoreCalculator();
                    break;
                case ButlerDateScoreCalculationType.NoCorrrection:
                default:
                    DateScoreCalculator = new DefaultDomainDateScoreCalculator();
                    break;
            }
        }
    }

    public class DomainCrossImpCalculator : CrossIMPCalculatorBase<ParticipantModel, DomainCalculatableBoardResult, BoardMatchScoreModel>
    {
        /// <summary>
        /// DivideByNumberOfPlays is the inverse of CrossImpUseTotalScore, so a total-score setting
        /// turns division off. hasScoreMethod is always passed as true.
        /// </summary>
        public DomainCrossImpCalculator(IIMPScoreCalculationSettings settings, short digitsBehindComma = 13) : base(settings, digitsBehindComma, hasScoreMethod: true)
        {
            DateScoreCalculator = new DefaultDomainDateScoreCalculator();
            DivideByNumberOfPlays = !settings.CrossImpUseTotalScore;
        }
    }

    public class DomainTeamImpCalculator : TeamIMPCalculatorBase<ParticipantModel, DomainCalculatableBoardResult, BoardMatchScoreModel>
    {
        public DomainTeamImpCalculator(IIMPScoreCalculationSettings settings, short digitsBehindComma = 0) : base(settings, digitsBehindComma)
        {
        }

        /// <summary>
        /// Builds the composite key from section letters, participant, board and side with
        /// CreateBoardKey, then returns the matching BoardResults entry through SafeGet.
        /// </summary>
        public DomainCalculatableBoardResult GetResult(string sectionLetters, int participantNumber, int boardNumber, B3I_ScoringSide scoringSide)
        {
            var key = DomainCalculatableBoardResult.CreateBoardKey(sectionLetters, participantNumber, boardNumber, scoringSide);
            return BoardResults.SafeGet(key);
        }
    }

    public class DomainBamCalculator : BamCalculatorBase<ParticipantModel, DomainCalculatableBoardResult, BoardMatchScoreModel>
    {
        /// <summary>
        /// Forwards every argument unchanged to the BAM base, including isPatton.
        /// </summary>
        public DomainBamCalculator(IIMPScoreCalculationSettings settings, short bamDigitsBehindComma, short teamDigitsBehindComma, bool isPatton, short bamThreshold) : base(settings, bamDigitsBehindComma, teamDigitsBehindComma, isPatton, bamThreshold)
        {
        }
    }
    /// <summary>
    /// Same base and same forwarded arguments as DomainBamCalculator, so any Patton behaviour comes
    /// from the isPatton argument rather than from this class.
    /// </summary>
    public class DomainPattonCalculator : BamCalculatorBase<ParticipantModel, DomainCalculatableBoardResult, BoardMatchScoreModel>
    {
        public DomainPattonCalculator(IIMPScoreCalculationSettings settings, short bamDigitsBehindComma, short teamDigitsBehindComma, bool isPatton, short bamThreshold) : base(settings, bamDigitsBehindComma, teamDigitsBehindComma, isPatton, bamThreshold)
        {
        }
    }

    /// <summary>
    /// Empty binding of the date-score base to ParticipantModel, used by the cross-IMP calculator
    /// and as the Butler fallback.
    /// </summary>
    public class DefaultDomainDateScoreCalculator : DateScoreCalculatorBase<ParticipantModel>
    {
    }

    /// <summary>
    /// Chosen by the Butler calculator for the Weighted date-score type.
    /// </summary>
    public class DomainNBBDateScoreCalculator : WEKOCapableDateScoreCalculatorBase<ParticipantModel>
    {
    }

    /// <summary>
    /// Chosen by the Butler calculator for the OmitWeighted10Percent date-score type.
    /// </summary>
    public class DomainOmitWeighted10PercentOmitExtremesDateScoreCalculator : OmitWeightedTenPercentDateScoreCalculator<ParticipantModel>
    {
    }
}
