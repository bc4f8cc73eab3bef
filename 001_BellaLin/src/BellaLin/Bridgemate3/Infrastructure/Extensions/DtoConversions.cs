/*
 * Converts between the internal scoring models and enums and the data connector's DTOs, in both
 * directions, as extension methods. Most enum conversions are direct lookups that fall back to a
 * default for values they don't list; game and scoring types throw instead. A contract level and
 * both sides' artificial scores are packed into a single integer on the way out and unpacked into
 * two fields on the way in. ToTwinnedBoardResults groups incoming results by session, section,
 * table, round and board, and picks the usable records in each group. It converts them through
 * ToBoardResultModels and pairs one model per side, logging and skipping any group that cannot be
 * paired. Players, participations, hand records, tables and sections are mostly copied field by
 * field, with suit strings normalised on the way out.
 */
using BM3Infrastructure.Enums;
using BellaLin.Bridgemate.DataConnectorClasses.SharedDTO;
using BellaLin.Bridgemate3.Infrastructure.Models;
using BellaLin.Framework.Net5.Extensions;
using BellaLin.Framework.Net5.Logging;

namespace BellaLin.Bridgemate3.Infrastructure.Extensions
{

  public static class DtoConversions
  {
    private static readonly BellaLin.Framework.Net5.Interfaces.ILoggingService DebugLogger = LoggingProvider.GetLogger("DebugLogger");
    private static readonly BellaLin.Framework.Net5.Interfaces.ILoggingService ErrorLogger = LoggingProvider.GetLogger("ErrorLogger");
    /// <summary>
    /// Every warning and error in this class is reported through this logger, which wraps both of
    /// the named loggers above.
    /// </summary>
    private static readonly CompositeLogger CompositeErrorLogger = new CompositeLogger(DebugLogger, ErrorLogger);
    
    
    
    /// <summary>
    /// Normalises one suit holding to the DTO's card letters, or returns an empty string for a
    /// null, blank or invalid holding.
    /// </summary>
    public static string ToHandrecordDtoSuit(this string suit)
    {
      if (suit.IsNullOrWhiteSpace())
      {
        return string.Empty;
      }
      // The two-character ten has to become a single character before the per-character check, or
      // its '1' would fail it; for example, "AK109" becomes "AKT9".
      suit = suit.Replace("10", "T");
      // Only upper-case letters and digits 2 to 9 are accepted; card order and duplicates are not
      // checked.
      char[] validCharacters = ['A', 'K', 'Q', 'J', 'T', '9', '8', '7', '6', '5', '4', '3', '2'];
      string resultSuit = string.Empty;
      foreach (char c in suit)
      {
        if (validCharacters.Contains(c))
          resultSuit += c;
        else
          return string.Empty;
      }
      return resultSuit;
    }

    /// <summary>
    /// Maps the section's game type one to one; any other value throws, and the message names the
    /// section's letters.
    /// </summary>
    public static GameTypes ToB3I_GameType(this SectionDTO dto)
    {
      switch (dto.GameType)
      {
        case SectionDTO.GameTypes.Individual:
          return GameTypes.Indvidual;
        case SectionDTO.GameTypes.Pairs:
          return GameTypes.Pairs;
        case SectionDTO.GameTypes.Teams:
          return GameTypes.Teams;
        default:
          throw new ArgumentOutOfRangeException($"Invalid gametype '{dto.GameType}' in section '{dto.Letters}'.");
      }
    }

    /// <summary>
    /// Maps each listed scoring method to the enum member of the same name; any other value throws,
    /// naming the scoring group number.
    /// </summary>
    public static ScoringTypes ToB3I_ScoringType(this ScoringGroupDTO dto)
    {
      switch (dto.ScoringMethod)
      {
        case ScoringGroupDTO.ScoringType.MatchPoints:
          return ScoringTypes.MatchPoints;
        case ScoringGroupDTO.ScoringType.IMP2_Weighted:
          return ScoringTypes.IMP2_Weighted;
        case ScoringGroupDTO.ScoringType.IMP2_10Percent:
          return ScoringTypes.IMP2_10Percent;
        case ScoringGroupDTO.ScoringType.IMP2_NoCorrection:
          return ScoringTypes.IMP2_NoCorrection;
        case ScoringGroupDTO.ScoringType.IMP3_Weighted:
          return ScoringTypes.IMP3_Weighted;
        case ScoringGroupDTO.ScoringType.IMP3_10Percent:
          return ScoringTypes.IMP3_10Percent;
        case ScoringGroupDTO.ScoringType.IMP3_NoCorrection:
          return ScoringTypes.IMP3_NoCorrection;
        case ScoringGroupDTO.ScoringType.XIMP2_Total:
          return ScoringTypes.XIMP2_Total;
        case ScoringGroupDTO.ScoringType.XIMP2_Average:
          return ScoringTypes.XIMP2_Average;
        case ScoringGroupDTO.ScoringType.XIMP3_Total:
          return ScoringTypes.XIMP3_Total;
        case ScoringGroupDTO.ScoringType.XIMP3_Average:
          return ScoringTypes.XIMP3_Average;
        case ScoringGroupDTO.ScoringType.Patton:
          return ScoringTypes.Patton;
        case ScoringGroupDTO.ScoringType.Bam:
          return ScoringTypes.Bam;
        case ScoringGroupDTO.ScoringType.TeamIMP:
          return ScoringTypes.TeamIMP;
        case ScoringGroupDTO.ScoringType.TeamsVPContinuous:
          return ScoringTypes.TeamsVPContinuous;
        case ScoringGroupDTO.ScoringType.TeamsVPDiscrete:
          return ScoringTypes.TeamsVPDiscrete;

        default:
          throw new ArgumentOutOfRangeException($"Invalid gametype '{dto.ScoringMethod}' in scoringgroup '{dto.ScoringGroupNumber}'.");
      }
    }

    /// <summary>
    /// Inverse of ToB3I_Direction for the four seats; anything else, such as NotSetOrDefault,
    /// becomes Undefined.
    /// </summary>
    public static TableDirection ToDTOTableDirection(this B3I_Direction direction)
    {
      return direction switch
      {
        B3I_Direction.North => TableDirection.North,
        B3I_Direction.East => TableDirection.East,
        B3I_Direction.South => TableDirection.South,
        B3I_Direction.West => TableDirection.West,
        _ => TableDirection.Undefined,
      };
    }

    /// <summary>
    /// Unlisted values, Undefined among them, become NotSetOrDefault, so the two direction mappings
    /// round-trip unset seats as well as real ones.
    /// </summary>
    public static B3I_Direction ToB3I_Direction(this TableDirection direction)
    {
      return direction switch
      {
        TableDirection.North => B3I_Direction.North,
        TableDirection.East => B3I_Direction.East,
        TableDirection.South => B3I_Direction.South,
        TableDirection.West => B3I_Direction.West,
        _ => B3I_Direction.NotSetOrDefault,
      };
    }

    /// <summary>
    /// Encodes the declarer as 1 to 4 clockwise from North, with 0 for no declarer;
    /// GetB3I_DeclarerDirection decodes it.
    /// </summary>
    public static int GetResultDTO_DeclarerDirection(this B3I_Direction direction)
    {
      return direction switch
      {
        B3I_Direction.North => 1,
        B3I_Direction.East => 2,
        B3I_Direction.South => 3,
        B3I_Direction.West => 4,
        _ => 0,
      };
    }

    /// <summary>
    /// Any side other than NorthSouth or EastWest is sent as 3, the same value ToDto writes when
    /// bothScoringSides is set.
    /// </summary>
    public static int GetResultDTOScoringSide(this B3I_ScoringSide scoringSide)
    {
      return scoringSide switch
      {
        B3I_ScoringSide.NorthSouth => 1,
        B3I_ScoringSide.EastWest => 2,
        _ => 3,
      };
    }

    /// <summary>
    /// Packs the contract level, or the two sides' artificial scores, into the single signed Level
    /// field of the DTO, following the table below; GetB3I_ContractLevel and
    /// GetOpponentArtificialResult unpack it again.
    /// </summary>
    public static int GetResultDTO_ContractLevel(this BoardResultModel boardResult)
    {
      //Positive numbers represent the level of a contract. (1 for 1 Clubs, 2 for 2 Diamonds, 7 for 7NT).
      //Zero  represents a pass-out.
      //Negative numbers represent artificial scores, given by one or both of the screens. 
      //  -1 to -9: NS 2.Average -, 2 Average, 2.Average+; EW plus：2.Average -, 2 Average, 2.Average+
      //    -1 NS:min EW:min     -2 NS:min EW:aver     -3 NS:min EW:max
      //    -4 NS:aver EW:min    -5 NS:aver EW:aver    -6 NS:aver EW:max
      //    -7 NS:max EW:min     -8 NS:max EW:aver     -9 NS:max EW:max
      //    -10 = Both screens returned ‘Not played’.
      //Zero represents a pass-out.



      if ((int)boardResult.Level >= 1 && (int)boardResult.Level <= 7)
      {
        return (int)boardResult.Level;
      }

      if (boardResult.Level == B3I_ContractLevel.Pass)
      {
        return 0;
      }

      if(boardResult.Level == B3I_ContractLevel.NotPlayed)
      {
        return -10;
      }

      if (boardResult.ScoringSide == B3I_ScoringSide.NorthSouth && boardResult.Level == B3I_ContractLevel.NotPlayed)
      {
        return -10;
      }

      // Artificial results are encoded as -(3*NS + EW + 1), where AverageMinus=0, Average=1
      // and AveragePlus=2. For example, NS Average with EW AveragePlus gives -(3+2+1) = -6.
      // NS and EW use the same table, so the NS score always counts first, whichever side is
      // scoring.
      if (boardResult.ScoringSide == B3I_ScoringSide.NorthSouth && boardResult.Level == B3I_ContractLevel.AverageMinus)
      {
        if (boardResult.OpponentArtificialResult == B3I_ContractLevel.AverageMinus)
          return -1;
      }

      if (boardResult.ScoringSide == B3I_ScoringSide.NorthSouth && boardResult.Level == B3I_ContractLevel.AverageMinus)
      {
        if (boardResult.OpponentArtificialResult == B3I_ContractLevel.Average)
          return -2;
      }

      if (boardResult.ScoringSide == B3I_ScoringSide.NorthSouth && boardResult.Level == B3I_ContractLevel.AverageMinus)
      {
        if (boardResult.OpponentArtificialResult == B3I_ContractLevel.AveragePlus)
          return -3;
      }

      if (boardResult.ScoringSide == B3I_ScoringSide.NorthSouth && boardResult.Level == B3I_ContractLevel.Average)
      {
        if (boardResult.OpponentArtificialResult == B3I_ContractLevel.AverageMinus)
          return -4;
      }

      if (boardResult.ScoringSide == B3I_ScoringSide.NorthSouth && boardResult.Level == B3I_ContractLevel.Average)
      {
        if (boardResult.OpponentArtificialResult == B3I_ContractLevel.Average)
          return -5;
      }

      if (boardResult.ScoringSide == B3I_ScoringSide.NorthSouth && boardResult.Level == B3I_ContractLevel.Average)
      {
        if (boardResult.OpponentArtificialResult == B3I_ContractLevel.AveragePlus)
          return -6;
      }

      if (boardResult.ScoringSide == B3I_ScoringSide.NorthSouth && boardResult.Level == B3I_ContractLevel.AveragePlus)
      {
        if (boardResult.OpponentArtificialResult == B3I_ContractLevel.AverageMinus)
          return -7;
      }

      if (boardResult.ScoringSide == B3I_ScoringSide.NorthSouth && boardResult.Level == B3I_ContractLevel.AveragePlus)
      {
        if (boardResult.OpponentArtificialResult == B3I_ContractLevel.Average)
          return -8;
      }

      if (boardResult.ScoringSide == B3I_ScoringSide.NorthSouth && boardResult.Level == B3I_ContractLevel.AveragePlus)
      {
        if (boardResult.OpponentArtificialResult == B3I_ContractLevel.AveragePlus)
          return -9;
      }

      // From here the model scores for East-West, so Level is EW's own score and the opponent's is
      // NS's, which the formula counts first. For example, EW Average with NS AveragePlus gives
      // -(3*2 + 1 + 1) = -8.
      if (boardResult.ScoringSide == B3I_ScoringSide.EastWest && boardResult.Level == B3I_ContractLevel.AverageMinus)
      {
        if (boardResult.OpponentArtificialResult == B3I_ContractLevel.AverageMinus)
          return -1;
      }

      if (boardResult.ScoringSide == B3I_ScoringSide.EastWest && boardResult.Level == B3I_ContractLevel.AverageMinus)
      {
        if (boardResult.OpponentArtificialResult == B3I_ContractLevel.Average)
          return -4;
      }

      if (boardResult.ScoringSide == B3I_ScoringSide.EastWest && boardResult.Level == B3I_ContractLevel.AverageMinus)
      {
        if (boardResult.OpponentArtificialResult == B3I_ContractLevel.AveragePlus)
          return -7;
      }

      if (boardResult.ScoringSide == B3I_ScoringSide.EastWest && boardResult.Level == B3I_ContractLevel.Average)
      {
        if (boardResult.OpponentArtificialResult == B3I_ContractLevel.AverageMinus)
          return -2;
      }

      if (boardResult.ScoringSide == B3I_ScoringSide.EastWest && boardResult.Level == B3I_ContractLevel.Average)
      {
        if (boardResult.OpponentArtificialResult == B3I_ContractLevel.Average)
          return -5;
      }

      if (boardResult.ScoringSide == B3I_ScoringSide.EastWest && boardResult.Level == B3I_ContractLevel.Average)
      {
        if (boardResult.OpponentArtificialResult == B3I_ContractLevel.AveragePlus)
          return -8;
      }

      if (boardResult.ScoringSide == B3I_ScoringSide.EastWest && boardResult.Level == B3I_ContractLevel.AveragePlus)
      {
        if (boardResult.OpponentArtificialResult == B3I_ContractLevel.AverageMinus)
          return -3;
      }

      if (boardResult.ScoringSide == B3I_ScoringSide.EastWest && boardResult.Level == B3I_ContractLevel.AveragePlus)
      {
        if (boardResult.OpponentArtificialResult == B3I_ContractLevel.Average)
          return -6;
      }

      if (boardResult.ScoringSide == B3I_ScoringSide.EastWest && boardResult.Level == B3I_ContractLevel.AveragePlus)
      {
        if (boardResult.OpponentArtificialResult == B3I_ContractLevel.AveragePlus)
          return -9;
      }

      // Anything unmatched, such as an artificial score with no opponent score or a side that is
      // neither NS nor EW, is sent as 0, the same value as a pass-out.
      return 0;
    }

    /// <summary>
    /// Translates to the DTO's denomination constants; an unset or unknown denomination is sent as
    /// 0.
    /// </summary>
    public static int GetResultDTO_Denomination(this B3I_Denomination denomination)
    {
      return denomination switch
      {
        B3I_Denomination.Clubs => ResultDTO.Clubs,
        B3I_Denomination.Diamonds => ResultDTO.Diamonds,
        B3I_Denomination.Hearts => ResultDTO.Hearts,
        B3I_Denomination.Spades => ResultDTO.Spades,
        B3I_Denomination.NoTrump => ResultDTO.NoTrump,
        _ => 0,
      };
    }

    /// <summary>
    /// An unknown stake is sent as Normal, whereas GetB3I_Stake reads unknown values back as
    /// NotSetOrDefault.
    /// </summary>
    public static int GetResultDTO_Stake(this B3I_Stake stake)
    {
      return stake switch
      {
        B3I_Stake.Normal => ResultDTO.Normal,
        B3I_Stake.Doubled => ResultDTO.Doubled,
        B3I_Stake.Redoubled => ResultDTO.ReDoubled,
        _ => ResultDTO.Normal,
      };
    }

    /// <summary>
    /// Sends the enum's numeric value unchanged, so GetB3I_CardRank only round-trips if both sides
    /// number ranks alike; the same holds for suits.
    /// </summary>
    public static int GetResultDTO_CardRank(this B3I_CardRank cardRank)
    {
      return ((int)cardRank);
    }
    public static int GetResultDTO_Suit(this B3I_Suit suit)
    {
      return (int)suit;
    }

    /// <summary>
    /// This method converts a BoardResultModel to a ResultDTO. It takes bothScoringSides into account
    /// </summary> 
    /// <param name="boardResult"></param>
    /// <param name="sessionGuid"></param>
    /// <param name="bothScoringSides">To be used when a result qualifies for both NS and EW</param>
    /// <returns></returns>
    public static ResultDTO ToDto(this BoardResultModel boardResult, string sessionGuid, bool bothScoringSides = false)
    {
      // The tuple from GetContestants supplies the two pair numbers, which are read by compass
      // side rather than by scoring side.
      var ntss = boardResult.GetContestants();
      ResultDTO resultDTO = new ResultDTO()
      {
        SessionGuid = sessionGuid,
        SectionLetters = boardResult.SectionLetterId,
        ScoringDirection = bothScoringSides ? 3 : GetResultDTOScoringSide(boardResult.ScoringSide),
        TableNumber = boardResult.TableNumberId,
        RoundNumber = boardResult.RoundId,
        BoardNumber = boardResult.BoardId,
        IsDeleted = boardResult.IsDeleted,
        DeclarerDirection = GetResultDTO_DeclarerDirection(boardResult.DeclarerDirection),
        PairNorthSouth = ntss.pairNorthSouth,
        PairEastWest = ntss.pairEastWest,
        DeclaringPair = boardResult.DeclaringPair,
        Level = GetResultDTO_ContractLevel(boardResult),
        Denomination = GetResultDTO_Denomination(boardResult.Denomination),
        Stake = GetResultDTO_Stake(boardResult.Stake),
        TotalTricks = Math.Max(boardResult.Tricks, 0),
        LeadCardRank = GetResultDTO_CardRank(boardResult.LeadCardRank),
        LeadCardSuit = (int)boardResult.LeadCardSuit
      };
      resultDTO.IsSwitched();
      return resultDTO;
    }

    /// <summary>
    /// Inverse of GetResultDTO_DeclarerDirection; 0 and any value outside 1 to 4 become
    /// NotSetOrDefault.
    /// </summary>
    public static B3I_Direction GetB3I_DeclarerDirection(this ResultDTO dto)
    {
      return dto.DeclarerDirection switch
      {
        1 => B3I_Direction.North,
        2 => B3I_Direction.East,
        3 => B3I_Direction.South,
        4 => B3I_Direction.West,
        _ => B3I_Direction.NotSetOrDefault,
      };
    }

    /// <summary>
    /// Unpacks the Level field into the North-South half of the encoding; it returns the contract
    /// level for 1 to 7 and the NS artificial score for -1 to -9.
    /// </summary>
    public static B3I_ContractLevel GetB3I_ContractLevel(this ResultDTO dto)
    {
      //Positive numbers represent the level of a contract. (1 for 1 Clubs, 2 for 2 Diamonds, 7 for 7NT).
      //Zero  represents a pass-out.
      //Negative numbers represent artificial scores, given by one or both of the screens. 
      //  -1 to -9: NS 2.Average -, 2 Average, 2.Average+; EW plus：2.Average -, 2 Average, 2.Average+
      //    -1 NS:min EW:min     -2 NS:min EW:aver     -3 NS:min EW:max
      //    -4 NS:aver EW:min    -5 NS:aver EW:aver    -6 NS:aver EW:max
      //    -7 NS:max EW:min     -8 NS:max EW:aver     -9 NS:max EW:max
      //    -10 = Both screens returned ‘Not played’.
      //Zero represents a pass-out.

      switch (dto.Level)
      {
        case <= 7 and >= 1:
          return (B3I_ContractLevel)dto.Level;

        // The row of the table gives the North-South artificial score: -1..-3 mean AverageMinus,
        // -4..-6 Average and -7..-9 AveragePlus. The column is read by
        // GetOpponentArtificialResult.
        case -1:
        case -2:
        case -3:
          return B3I_ContractLevel.AverageMinus;

        case -4:
        case -5:
        case -6:
          return B3I_ContractLevel.Average;

        case -7:
        case -8:
        case -9:
          return B3I_ContractLevel.AveragePlus;

        case 0:
          return B3I_ContractLevel.Pass;

        case -10:
          return B3I_ContractLevel.NotPlayed;

        // Levels above 7 or below -10 are out of range and become Invalid rather than throwing.
        default:
          return B3I_ContractLevel.Invalid;
      }
    }
    
    public static B3I_ContractLevel? GetOpponentArtificialResult(this ResultDTO dto)
    {
      //Positive numbers represent the level of a contract. (1 for 1 Clubs, 2 for 2 Diamonds, 7 for 7NT).
      //Zero  represents a pass-out.
      //Negative numbers represent artificial scores, given by one or both of the screens. 
      //  -1 to -9: NS 2.Average -, 2 Average, 2.Average+; EW plus：2.Average -, 2 Average, 2.Average+
      //    -1 NS:min EW:min     -2 NS:min EW:aver     -3 NS:min EW:max
      //    -4 NS:aver EW:min    -5 NS:aver EW:aver    -6 NS:aver EW:max
      //    -7 NS:max EW:min     -8 NS:max EW:aver     -9 NS:max EW:max
      //    -10 = Both screens returned ‘Not played’.
      //Zero represents a pass-out.

      switch (dto.Level)
      {
        // The column of the table gives the East-West score: -1, -4 and -7 all mean East-West
        // got AverageMinus. Contracts, pass-outs and unplayed boards yield null.
        case -1:
        case -4:
        case -7:
          return B3I_ContractLevel.AverageMinus;

        case -2:
        case -5:
        case -8:
          return B3I_ContractLevel.Average;

        case -3:
        case -6:
        case -9:
          return B3I_ContractLevel.AveragePlus;

        default:
          return null;
      }
    }

    /// <summary>
    /// Pass-outs, artificial scores and unplayed boards all have Level 0 or below, so their
    /// denomination is ignored; Level -5 with Hearts set still gives NotSetOrDefault.
    /// </summary>
    public static B3I_Denomination GetB3I_Denomination(this ResultDTO dto)
    {
      if (dto.Level <= 0) //pass
        return B3I_Denomination.NotSetOrDefault;

      switch (dto.Denomination)
      {
        case ResultDTO.Clubs:
          return B3I_Denomination.Clubs;
        case ResultDTO.Diamonds:
          return B3I_Denomination.Diamonds;
        case ResultDTO.Hearts:
          return B3I_Denomination.Hearts;
        case ResultDTO.Spades:
          return B3I_Denomination.Spades;
        case ResultDTO.NoTrump:
          return B3I_Denomination.NoTrump;
        default:
          return B3I_Denomination.NotSetOrDefault;
      }
    }

    /// <summary>
    /// Values outside the three DTO constants become NotSetOrDefault.
    /// </summary>
    public static B3I_Stake GetB3I_Stake(this ResultDTO dto)
    {
      switch (dto.Stake)
      {
        case ResultDTO.Normal:
          return B3I_Stake.Normal;
        case ResultDTO.Doubled:
          return B3I_Stake.Doubled;
        case ResultDTO.ReDoubled:
          return B3I_Stake.Redoubled;
        default:
          return B3I_Stake.NotSetOrDefault;
      }
    }

    public static B3I_CardRank GetB3I_CardRank(this ResultDTO dto)
    {
      return (B3I_CardRank)dto.LeadCardRank;
    }
    public static B3I_Suit GetB3I_Suit(this ResultDTO dto)
    {
      return (B3I_Suit)dto.LeadCardSuit;
    }
    /// <summary>
    /// Turns a batch of DTO results into pairs of NS and EW models, one pair per board played at a
    /// table in a round; unusable groups are logged and left out, so the list can be shorter than
    /// the number of groups.
    /// </summary>
    public static List<TwinnedBoardResult> ToTwinnedBoardResults(this IEnumerable<ResultDTO> resultDTOs)
    {
      // The anonymous-type key compares by value, so every record for the same session, section,
      // table, round and board lands in one group, in input order.
      var groupedResultDTOs =
        from dto in resultDTOs
        group dto by new
        {
          dto.SessionGuid,
          dto.SectionLetters,
          dto.TableNumber,
          dto.RoundNumber,
          dto.BoardNumber,
        };

      var retVal = new List<TwinnedBoardResult>();
      foreach (var gBoardResult in groupedResultDTOs)
      {
        //get NS, EW if any
        var sessionGuid = gBoardResult.Key.SessionGuid;
        var sectionLetter = gBoardResult.Key.SectionLetters;
        var tableNo = gBoardResult.Key.TableNumber;
        var roundNo = gBoardResult.Key.RoundNumber;
        var boardNo = gBoardResult.Key.BoardNumber;
        var id = $"Board {sectionLetter}{boardNo} in " +
                 $"round {roundNo} on table {tableNo} ";
        //mind the order
        //each board result will be reported in the order: NS, EW or NS-EW
        //normally there are one NS and one EW result
        try
        {
          List<ResultDTO> resultDTOList = [];
          // With several records, a later record overrides an earlier one, because input order
          // decides. For example, [NS, EW, NS2] keeps NS2 and EW, and [NS, NsEw] keeps only the
          // NsEw.
          if (gBoardResult.Count() > 1)
          {
            //take NS-EW if present
            if (gBoardResult.Last().ScoringDirection == ResultDTO.NsEw)
              resultDTOList.Add(gBoardResult.Last());
            else
            //take the last NS and EW
            {
              // If the last record is not NsEw, earlier NsEw records are ignored; [NsEw, NS]
              // therefore leaves a single NS record, and case 1 rejects it.
              var nsResult = gBoardResult.LastOrDefault(el => el.ScoringDirection == ResultDTO.Ns);
              var ewResult = gBoardResult.LastOrDefault(el => el.ScoringDirection == ResultDTO.Ew);
              if(nsResult != null)
                resultDTOList.Add(nsResult);
              if(ewResult != null)
                resultDTOList.Add(ewResult);
            }
          }
          else
          {
            resultDTOList = [.. gBoardResult];
          }


          //commence the deduction under rule of thumb: 
          switch (resultDTOList.Count)
          {
            // An empty list only arises from a group of several records where neither the last one
            // is NsEw nor any record is NS or EW.
            case 0:
              CompositeErrorLogger.Warn($"{id} has {gBoardResult.Count()} results, none of them " +
                                $"usable: no result for both sides and no NS or EW result to fall back on.");
              break;

            case 1:
              {
                var onlyResultDTO = resultDTOList.Single();
                if (onlyResultDTO.ScoringDirection != ResultDTO.NsEw)
                {
                  CompositeErrorLogger.Warn(id + "Is not marked as meant for both NS and EW, but there is only a one sided result provided.");
                  break;
                }

                // An empty list here means the record failed Validate in ToBoardResultModels.
                var nsEwModels = onlyResultDTO.ToBoardResultModels();
                if (!nsEwModels.Any())
                {
                  CompositeErrorLogger.Warn(id + " could not be converted; it did not pass validation. Skipped. Messages: " +
                                    string.Join("; ", onlyResultDTO.ValidationMessages ?? []));
                  break;
                }

                // A deleted NsEw record converts to one model only, so it is forced to NorthSouth
                // and paired with a bare EW model. That model carries just the same section,
                // table, round, board and source.
                if (onlyResultDTO.IsDeleted)
                {
                  var firstModel = nsEwModels.First();
                  firstModel.ScoringSide = B3I_ScoringSide.NorthSouth;
                  var opponent = new BoardResultModel()
                  {
                    SectionLetterId = firstModel.SectionLetterId,
                    TableNumberId = firstModel.TableNumberId,
                    RoundId = firstModel.RoundId,
                    BoardId = firstModel.BoardId,
                    ScoringSide = firstModel.ScoringSide.Opposite(),
                    Source = firstModel.Source,
                  };
                  retVal.Add(new TwinnedBoardResult(firstModel, opponent));
                  break;
                }

                //Normal case: a single result for NS and EW. 
                //We build two BoardResultModels: one per side, then combine them.
                var nsModel = nsEwModels.FirstOrDefault(m => m.ScoringSide == B3I_ScoringSide.NorthSouth);
                var ewModel = nsEwModels.FirstOrDefault(m => m.ScoringSide == B3I_ScoringSide.EastWest);
                if (nsModel == null || ewModel == null)
                {
                  CompositeErrorLogger.Warn($"{id} converted to {nsEwModels.Count} result(s), " +
                    $"but a result for both sides is needed. Skipped.");
                  break;
                }
                retVal.Add(new TwinnedBoardResult(nsModel, ewModel));
                break;
              }

            case 2:
              {
                // Two records are only usable as exactly one NS and one EW; two of the same side
                // are rejected here.
                if (resultDTOList.Count(el => el.ScoringDirection == ResultDTO.Ns) != 1 ||
                    resultDTOList.Count(el => el.ScoringDirection == ResultDTO.Ew) != 1)
                {
                  CompositeErrorLogger.Warn(id + " has two dtos, but they are not from NS and EW scoringdirections.");
                  break;
                }

                //convert both
                var nsModel = resultDTOList.Single(el => el.ScoringDirection == ResultDTO.Ns).ToBoardResultModels().FirstOrDefault();
                var ewModel = resultDTOList.Single(el => el.ScoringDirection == ResultDTO.Ew).ToBoardResultModels().FirstOrDefault();

                if (nsModel == null || ewModel == null)
                {
                  CompositeErrorLogger.Warn(id + " has an NS and an EW result, but " +
                    (nsModel == null ? "the NS" : "the EW") +
                    " one did not pass validation. Skipped.");
                  break;
                }

                // Separate NS and EW records are linked through CoupleOpponents before pairing,
                // which the NsEw path leaves to GetInvertedClone.
                BoardResultListModel.CoupleOpponents(nsModel, ewModel);
                retVal.Add(new TwinnedBoardResult(nsModel, ewModel));
                break;
              }

            default:
              CompositeErrorLogger.Warn($"{id} yielded {resultDTOList.Count} usable results, " +
                $"while two, one for NS, one for EW, is the maximum.");
              break;
          }
        }


        catch (Exception ex)
        {
          // One bad or malformed board/round must not abort the whole batch;
          // log it and move on.
          CompositeErrorLogger.Error(ex, id + "could not be converted and was skipped. The other results in this batch are unaffected.");
        }
      }
      return retVal;
    }

    /// <summary>
    /// Builds the model for one DTO, returning no model when validation fails, one for a
    /// single-sided or deleted record, and two for a live NsEw record. The second of these is the
    /// inverted clone for the other side.
    /// </summary>
    private static List<BoardResultModel> ToBoardResultModels(this ResultDTO resultDTO)
    {
      var retVal = new List<BoardResultModel>();

      // Only an Ew scoring direction makes the model East-West; Ns, NsEw and any other value all
      // start as NorthSouth.
      BoardResultModel boardResultModel = new BoardResultModel(DateTime.Now.Ticks, 0L,
        resultDTO.SectionLetters, resultDTO.TableNumber,
        resultDTO.RoundNumber, resultDTO.BoardNumber,
        resultDTO.ScoringDirection == ResultDTO.Ew ? B3I_ScoringSide.EastWest : B3I_ScoringSide.NorthSouth,
        B3I_Source.DataConnector, resultDTO.IsSwitched())
      {
        IsDeleted = resultDTO.IsDeleted,
        DeclarerDirection = resultDTO.GetB3I_DeclarerDirection(),
        Level = resultDTO.GetB3I_ContractLevel(),
        OpponentArtificialResult = resultDTO.GetOpponentArtificialResult(),
        Denomination = resultDTO.GetB3I_Denomination(),
        Stake = resultDTO.GetB3I_Stake(),
        Tricks = resultDTO.TotalTricks,
        LeadCardRank = resultDTO.GetB3I_CardRank(),
        LeadCardSuit = resultDTO.GetB3I_Suit()
      };
      // Contestants and artificial scores are stored from the scoring side's point of view: for an
      // EW record the EW pair goes first, and its own artificial score is the table's EW column, so
      // the two scores read above swap, as in GetInvertedClone. Otherwise the NS pair goes first.
      if (resultDTO.ScoringDirection==ResultDTO.Ew)
      {
        boardResultModel.SetContestants(resultDTO.PairEastWest, resultDTO.PairNorthSouth);
        // For example, an EW record with Level -2 reads as Level AverageMinus and opponent
        // Average; after the swap EW holds Average, and GetResultDTO_ContractLevel encodes it back
        // to -2. A real contract has no opponent score, so it is not swapped.
        if (boardResultModel.OpponentArtificialResult != null)
          (boardResultModel.Level, boardResultModel.OpponentArtificialResult) = (boardResultModel.OpponentArtificialResult.Value, boardResultModel.Level);
      }
      else
        boardResultModel.SetContestants(resultDTO.PairNorthSouth, resultDTO.PairEastWest);

      // The model is built before validation but dropped if it fails; callers treat the empty list
      // as the failure signal.
      if (!resultDTO.Validate())
        return retVal;

      retVal.Add(boardResultModel);
      // Deleted NsEw records are not cloned, which is why ToTwinnedBoardResults builds their EW
      // half itself.
      if (!resultDTO.IsDeleted && resultDTO.ScoringDirection == ResultDTO.NsEw)
        retVal.Add(boardResultModel.GetInvertedClone(boardResultModel.Opponent, varyDeclarerDirection: true));

      return retVal;
    }

    /// <summary>
    /// Copies a seat assignment into the DTO; the session GUID comes from the caller and the seat
    /// goes through ToDTOTableDirection.
    /// </summary>
    public static ParticipationDTO ToParticipationDTO(this ParticipationModel participation, string sessionGuid)
    {
      return new ParticipationDTO()
      {
        SessionGuid = sessionGuid,
        SectionLetters = participation.SectionLetterId,
        TableNumber = participation.TableNumberId,
        RoundNumber = participation.RoundId,
        Direction = participation.Position.ToDTOTableDirection(),
        PlayerNumber = participation.PlayerNumberId,
        FirstName = participation.PlayerFirstName,
        LastName = participation.PlayerLastName,
        CountryCode = participation.PlayerCountryCode,
      };
    }

    /// <summary>
    /// Whatever the DTO says, the model is always stamped as made during play by the scoring
    /// program.
    /// </summary>
    public static ParticipationModel ToParticipationModel(this ParticipationDTO participation)
    {
      return new ParticipationModel()
      {
        SectionLetterId = participation.SectionLetters,
        TableNumberId = participation.TableNumber,
        RoundId = participation.RoundNumber,
        Position = participation.Direction.ToB3I_Direction(),
        PlayerNumberId = participation.PlayerNumber,
        PlayerFirstName = participation.FirstName,
        PlayerLastName = participation.LastName,
        PlayerCountryCode = participation.CountryCode,
        Moment = B3I_Moment.DuringPlay,
        Source = B3I_Source.ScoringProgram
      };
    }

    /// <summary>
    /// Players read from the DTO are marked as coming from the data connector; ToPlayerDataDto
    /// drops that source again.
    /// </summary>
    public static PlayerModel ToPlayerModel(this PlayerDataDTO playerData)
    {
      return new PlayerModel
      {
        SessionGuid = playerData.SessionGuid,
        PlayerNumberId = playerData.PlayerNumber,
        Source = B3I_Source.DataConnector,
        FirstName = playerData.FirstName,
        LastName = playerData.LastName,
        CountryCode = playerData.CountryCode
      };
    }

    public static PlayerDataDTO ToPlayerDataDto(this PlayerModel playerModel)
    {
      return new PlayerDataDTO
      {
        SessionGuid = playerModel.SessionGuid,
        PlayerNumber = playerModel.PlayerNumberId,
        FirstName = playerModel.FirstName,
        LastName = playerModel.LastName,
        CountryCode = playerModel.CountryCode
      };
    }

    /// <summary>
    /// Suit strings are copied as received; only the outgoing conversion normalises them.
    /// </summary>
    public static HandRecordModel ToHandrecordModel(this HandrecordDTO dto)
    {
      return new HandRecordModel
      {
        ScoringGroupId = dto.ScoringGroupNumber,
        BoardNumberId = dto.BoardNumber,

        NorthClubs = dto.NorthClubs,
        NorthDiamonds = dto.NorthDiamonds,
        NorthHearts = dto.NorthHearts,
        NorthSpades = dto.NorthSpades,

        EastClubs = dto.EastClubs,
        EastDiamonds = dto.EastDiamonds,
        EastHearts = dto.EastHearts,
        EastSpades = dto.EastSpades,

        SouthClubs = dto.SouthClubs,
        SouthDiamonds = dto.SouthDiamonds,
        SouthHearts = dto.SouthHearts,
        SouthSpades = dto.SouthSpades,

        WestClubs = dto.WestClubs,
        WestDiamonds = dto.WestDiamonds,
        WestHearts = dto.WestHearts,
        WestSpades = dto.WestSpades
      };
    }
    /// <summary>
    /// Session GUID and section letters come from the caller, since the model carries neither. Each
    /// of the sixteen holdings passes through ToHandrecordDtoSuit, so any holding with an invalid
    /// card is sent as an empty string.
    /// </summary>
    public static HandrecordDTO ToHandrecordDto(this HandRecordModel model, string sessionGuid, string sectionLetters)
    {
      return new HandrecordDTO
      {
        SessionGuid = sessionGuid,
        ScoringGroupNumber = model.ScoringGroupId,
        SectionLetters = sectionLetters,
        BoardNumber = model.BoardNumberId,

        NorthClubs = model.NorthClubs.ToHandrecordDtoSuit(),
        NorthDiamonds = model.NorthDiamonds.ToHandrecordDtoSuit(),
        NorthHearts = model.NorthHearts.ToHandrecordDtoSuit(),
        NorthSpades = model.NorthSpades.ToHandrecordDtoSuit(),

        EastClubs = model.EastClubs.ToHandrecordDtoSuit(),
        EastDiamonds = model.EastDiamonds.ToHandrecordDtoSuit(),
        EastHearts = model.EastHearts.ToHandrecordDtoSuit(),
        EastSpades = model.EastSpades.ToHandrecordDtoSuit(),

        SouthClubs = model.SouthClubs.ToHandrecordDtoSuit(),
        SouthDiamonds = model.SouthDiamonds.ToHandrecordDtoSuit(),
        SouthHearts = model.SouthHearts.ToHandrecordDtoSuit(),
        SouthSpades = model.SouthSpades.ToHandrecordDtoSuit(),

        WestClubs = model.WestClubs.ToHandrecordDtoSuit(),
        WestDiamonds = model.WestDiamonds.ToHandrecordDtoSuit(),
        WestHearts = model.WestHearts.ToHandrecordDtoSuit(),
        WestSpades = model.WestSpades.ToHandrecordDtoSuit(),
      };
    }

    /// <summary>
    /// A table DTO with no rounds requests deletion of the table; otherwise the lowest round number
    /// marks where updating starts, so rounds 3 and 5 give UpdateFromRound 3.
    /// </summary>
    public static BridgeTableModel ToTableUpdateModel(this TableDTO updatedTableDto)
    {
      var retVal = new BridgeTableModel()
      {
        SectionLetterId = updatedTableDto.SectionLetters,
        TableNumberId = updatedTableDto.TableNumber,
      };
      if (!updatedTableDto.Rounds.Any())
        retVal.DeletionRequested = true;
      else
        retVal.UpdateFromRound = updatedTableDto.Rounds.Min((r) => r.RoundNumber);

      return retVal;
    }

    /// <summary>
    /// The game type goes through ToB3I_GameType and so throws for unknown values, while Winners is
    /// cast by its numeric value unchecked.
    /// </summary>
    public static SectionModel ToSectionModel(this SectionDTO dto)
    {
      return new SectionModel()
      {
        SectionLetterId = dto.Letters,
        MissingPair = dto.MissingPair,
        GameType = dto.ToB3I_GameType(),
        ScoringGroupId = dto.ScoringGroupNumber,
        Winners = (WinnersType)dto.Winners
      };
    }
  }
}
