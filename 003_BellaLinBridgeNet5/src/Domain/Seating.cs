using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using BellaLin.Bridge.Net5.Extensions;
using BellaLin.Bridge.Net5.Interfaces;
using BellaLin.Framework.Net5.Extensions;
using BellaLin.Framework.Net5.Interfaces;
using BellaLin.Framework.Net5.Logging;
using NumberExtensions = BellaLin.Framework.Net5.Extensions.NumberExtensions;

namespace BellaLin.Bridge.Net5.Domain
{
    /// <summary>
    /// <see cref="Seating"/> contains the contents of a line in a Draw, which gives participants and their seating for a corresponding 'table'.
    /// </summary>
    public class Seating : IEquatable<Seating>
    {
        /// <summary>
        /// Zero in North or East means no pair is seated there; the Has... checks for those seats
        /// compare against this value.
        /// </summary>
        public const int NoPair = 0;
        public const int NoBoards = 0;
        public const int NoSectionSpecified = 0;

        /// <summary>
        /// Cached hash. The constructors and the SetNorthSouth/SetEastWest setters refresh it, but
        /// plain property setters do not. After such an assignment GetHashCode returns the old
        /// value, so don't mutate a seating while it is a key in a hash set or dictionary.
        /// </summary>
        int? _hash;

        const int _alphabetCount = 26;    // For converting boardgroup character representation to number

        static ILoggingService Logger;

        public static Dictionary<int, Tuple<int, int>> LowHighBoardLabels;

        public Seating()
        {
        }

        /// <summary>
        /// Sets up "class" variables for participant and boardgroup coding
        /// </summary>
        static Seating()
        {
            Logger = LoggingProvider.GetClassLogger(typeof(Seating));
            CreateBoardGroupsList();
        }

        /// <summary>
        /// Boardgroup can be encoded as <see cref="int" /> or as <see cref="string" />. This method to convert the <see cref="int" /> encoding to a <see cref="string" />
        /// </summary>
        public static string ConvertBoardGroupToTwoLetterString(int boardgroupNumber, string zeroPlaceholder = "-")
        {
            // Zero means no boardgroup, so the placeholder is returned instead of a letter.
            if ( boardgroupNumber == 0 )
            {
                return zeroPlaceholder;
            }

            // 1..26 map to one letter, for example 3 -> "C".
            if ( 1 <= boardgroupNumber && boardgroupNumber <= _alphabetCount )
            {
                return boardgroupNumber.ToUpperCaseAscii().ToString();
            }

            // 27..52 map to a doubled letter, for example 29 -> 29 - 26 = 3 -> "CC".
            if ( 27 <= boardgroupNumber && boardgroupNumber <= 52 )
            {
                var twoLetterString = (boardgroupNumber - _alphabetCount).ToUpperCaseAscii().ToString();
                return twoLetterString + twoLetterString;
            }

            // From 53 upward the number is written as digits, so "AAA" style codes are not
            // produced here even though BoardGroups holds them.
            if ( 53 <= boardgroupNumber && boardgroupNumber <= int.MaxValue )
            {
                return boardgroupNumber.ToString();
            }

            // Only negative numbers reach this point.
            return String.Empty;
        }

        /// <summary>
        /// Boardgroup can be encoded as <see cref="int" /> or as <see cref="string" />. This method to convert this encoding to an <see cref="int" />
        /// </summary>
        /// <param name="boardgroup"></param>
        /// <returns>System.Int32</returns>
        public static int ConvertBoardgroupToNumber(string boardgroup)
        {
            // Null, empty and blank input all mean no boardgroup and map to 0.
            if ( boardgroup.IsNullOrWhiteSpace() )
            {
                return 0;
            }

            if ( boardgroup.IsNumber() )
            {
                return int.Parse(boardgroup);
            }

            // Letters are made case-insensitive before matching, so "b" and "B" give the same
            // number.
            boardgroup = boardgroup.Trim().ToUpper();
            // Check for valid letter string

            Match match = Regex.Match(boardgroup, @"^([A-Z])\1{0,1}$");
            // Only one letter or the same letter twice is accepted. "AB" and "AAA" give 0, the
            // same as no boardgroup.
            if ( !match.Success )
            {
                return 0;
            }

            if ( boardgroup.Length == 1 )
            {
                // ToAsciiNumber is expected to give 1..26 for A..Z, the inverse of
                // ConvertBoardGroupToTwoLetterString.
                return boardgroup[0].ToAsciiNumber();
            }

            // A doubled letter lands 26 higher, for example "CC" -> 3 + 26 = 29.
            return boardgroup[0].ToAsciiNumber() + _alphabetCount;
        }

        /// <summary>
        /// Rounds are 1-based. With 2 rounds per match, rounds 1-2 give match 1 and rounds 3-4 give
        /// match 2. A zero argument throws DivideByZeroException.
        /// </summary>
        public int GetMatchNumber ( int numberOfRoundsPerMatch )
        {
            return ( Round - 1 ) / numberOfRoundsPerMatch + 1;
        }

        /// <summary>
        /// Creates a <see cref="Seating"/> with the north-south and east-west pairs, the boardgroup and optionally the table, round and section.
        /// </summary>
        /// <param name="northSouth">The north-south pair.</param>
        /// <param name="eastWest">The east-west pair.</param>
        /// <param name="boardGroupNumber">The boardgroup number.</param>
        /// <param name="tableNumber">The table.</param>
        /// <param name="roundNumber">The round.</param>
        /// <param name="sectionNumber">The section.</param>
        public Seating ( int northSouth, int eastWest, int boardGroupNumber, int? tableNumber = null, int? roundNumber = null, int sectionNumber = NoSectionSpecified)
        {
            North = northSouth;
            East = eastWest;
            SetCommonProperties(tableNumber, roundNumber, boardGroupNumber, sectionNumber);
            CreateHash();
        }

        /// <summary>
        /// Used when creating <see cref="Seating"/>s from players as well as pairs
        /// </summary>
        public Seating ( int north, int south, int east, int west, int boardgroupNumber, int? tableNumber, int? roundNumber = null, int sectionNumber = NoSectionSpecified )
        {
            North = north;
            East = east;
            South = south;
            West = west;
            SetCommonProperties(tableNumber, roundNumber, boardgroupNumber, sectionNumber);
            CreateHash();
        }

        /// <summary>
        /// An empty seating has no pairs and boardgroup 0, so HasWaitTable is false for it.
        /// </summary>
        public static Seating EmptySeating ( int tableNumber = 0, int roundNumber = 0 )
        {
            return new Seating(NoPair, NoPair, 0, tableNumber, roundNumber);
        }

        private void SetCommonProperties(int? table, int? round, int boardGroup, int section)
        {
            // A missing table or round is stored as 0. IsNothing and IsComplete treat 0 as
            // unspecified.
            Table = table ?? 0;
            BoardGroup = boardGroup;
            Round = round ?? 0;
            Section = section;
        }
        /// <summary>
        /// The pair sitting N/S or a solo player sitting North
        /// </summary>
        /// <value>The pair number north south.</value>
        public int North { get; set; }
        /// <summary>
        /// The pair sitting E/W or a solo player sitting East
        /// </summary>
        /// <value>The pair number east west.</value>
        public int East { get; set; }

        /// <summary>
        /// A solo player sitting South.
        /// </summary>
        /// <value>The south.</value>
        public int South { get; set; }
        /// <summary>
        /// A solo player sitting West.
        /// </summary>
        /// <value>The west.</value>
        public int West { get; set; }

        /// <summary>
        /// Gets or sets the Table Number.
        /// </summary>
        /// <value>The table.</value>
        public int Table { get; set; }
        /// <summary>
        /// Gets or sets the round.
        /// </summary>
        /// <value>The round.</value>
        public int Round { get; set; }

        /// <summary>
        /// Gets or sets the board group.
        /// </summary>
        /// <value>The board group.</value>
        public int BoardGroup { get; set; }


        /// <summary>
        /// Gets or sets the section.
        /// </summary>
        /// <value>The section.</value>
        public int Section { get; set; }

        // Class variables
        public static Dictionary<int, string> BoardGroups { get; set; }

        public int NorthSouth { get { return North; } }
        public int EastWest { get { return East; } }

        [System.ComponentModel.DataAnnotations.Schema.NotMapped]
        public int LowBoardLabel { get; set; }

        [System.ComponentModel.DataAnnotations.Schema.NotMapped]
        public int HighBoardLabel { get; set; }

        [System.ComponentModel.DataAnnotations.Schema.NotMapped]
        public int AbsentNorthSouth { get; set; }

        [System.ComponentModel.DataAnnotations.Schema.NotMapped]
        public int AbsentEastWest { get; set; }

        /// <summary>
        /// Gets the board group enum by value.
        /// </summary>
        /// <param name="boardGroup">The board group.</param>
        /// <returns>System.Int32.</returns>
        public static int GetBoardGroupKeyByValue ( string boardGroup )
        {
            // Returns 0 when no entry matches. That is also the key of "0", so an unknown code
            // can't be told apart from boardgroup 0.
            return BoardGroups.Where(pair => pair.Value == boardGroup).Select(pair => pair.Key).FirstOrDefault();
        }

        /// <summary>
        /// Sets the north south and re-create the hash code
        /// </summary>
        /// <param name="value">The value.</param>
        public void SetNorthSouth ( int value )
        {
            North = value;
            CreateHash();
        }

        /// <summary>
        /// Sets the east west and re-create the hash code
        /// </summary>
        /// <param name="value">The value.</param>
        public void SetEastWest ( int value )
        {
            East = value;
            CreateHash();
        }

        /// <summary>
        /// Determines whether this instance has the specified participant number in any of its seats.
        /// </summary>
        /// <param name="participantNumber">The participant number.</param>
        /// <returns><c>true</c> if this instance has the participant; otherwise, <c>false</c>.</returns>
        public bool HasParticipant ( int participantNumber )
        {
            return North == participantNumber || East == participantNumber || South == participantNumber || West == participantNumber;
        }

        /// <summary>
        /// Gets a value indicating whether this instance has both a north-south and an east-west participant seated
        /// </summary>
        /// <value><c>true</c> if this instance has pairnumbers; otherwise, <c>false</c>.</value>
        public bool HasParticipants => NorthSouth != NoPair && EastWest != NoPair;

        /// <summary>
        /// Gets a value indicating whether this instance has a North-South participant
        /// </summary>
        /// <value><c>true</c> if this instance has north south pairnumber; otherwise, <c>false</c>.</value>
        public bool HasNorthSouthParticipant => NorthSouth != NoPair;

        /// <summary>
        /// Gets a value indicating whether this instance has a east-west participant
        /// </summary>
        /// <value><c>true</c> if this instance has east west pairnumber; otherwise, <c>false</c>.</value>
        public bool HasEastWestParticipant => EastWest != NoPair;

        /// <summary>
        /// Gets a value indicating whether this instance has south participant.
        /// </summary>
        /// <value><c>true</c> if this instance has south participant; otherwise, <c>false</c>.</value>
        public bool HasSouthParticipant => South > 0;

        /// <summary>
        /// Gets a value indicating whether this instance has west participant.
        /// </summary>
        /// <value><c>true</c> if this instance has west participant; otherwise, <c>false</c>.</value>
        public bool HasWestParticipant => West > 0;

        /// <summary>
        /// Gets a value indicating whether this instance has at least one participant, either in north-south or east-west.
        /// </summary>
        /// <value><c>true</c> if this instance has one pairnumber; otherwise, <c>false</c>.</value>
        public bool HasAtLeastOneParticipant => NorthSouth != NoPair || EastWest != NoPair;

        /// <summary>
        /// Gets a value indicating whether this instance has no table specified.
        /// </summary>
        /// <value><c>true</c> if this instance is nothing; otherwise, <c>false</c>.</value>
        public bool IsNothing => Table == 0;

        /// <summary>
        /// Gets the numbers of the participants that are seated.
        /// </summary>
        /// <returns>IEnumerable&lt;System.Int32&gt;.</returns>
        public IEnumerable<int> GetParticipants()
        {
            return new [] { North, East, South, West }.Where(participant => participant > 0 );
        }

        /// <summary>
        /// Switches the north-south with the east west
        /// </summary>
        public void SwitchSeating ()
        {
            // All four seats are captured before any is overwritten, so N/S and E/W swap as whole
            // pairs. The cached hash is not recomputed.
            var north = North;
            var east = East;
            var south = South;
            var west = West;
            North = east;
            South = west;
            East = north;
            West = south;
        }

        /// <summary>
        /// Only the N/S and E/W pair seats are checked. If the number sits in both, only North is
        /// cleared. The cached hash is not recomputed.
        /// </summary>
        public bool RemovePair ( int pairNumber )
        {
            var result = false;
            if ( North == pairNumber )
            {
                North = NoPair;
                result = true;
            }
            else if ( East == pairNumber )
            {
                East = NoPair;
                result = true;
            }

            return result;
        }

         private void CreateHash ( )
        {
            // Using prime numbers to create the hash
            //
            int l_Hash = 23;
            // Same fields as Equals except LowBoardLabel and HighBoardLabel. Seatings that are
            // equal therefore always share a hash. Multiplication may overflow and wrap, which is
            // harmless in the default unchecked context.
            l_Hash = ( l_Hash * 31 ) + North.GetHashCode();
            l_Hash = ( l_Hash * 31 ) + East.GetHashCode();
            l_Hash = ( l_Hash * 31 ) + South.GetHashCode();
            l_Hash = ( l_Hash * 31 ) + West.GetHashCode();
            l_Hash = ( l_Hash * 31 ) + Round.GetHashCode();
            l_Hash = ( l_Hash * 31 ) + Table.GetHashCode();
            l_Hash = ( l_Hash * 31 ) + BoardGroup.GetHashCode();
            l_Hash = ( l_Hash * 31 ) + Section.GetHashCode();

            _hash = l_Hash;
        }

        /// <summary>
        /// Creates the list of boardgroup numbers and their <see cref="string" /> representation
        /// </summary>
        static void CreateBoardGroupsList ( )
        {
            BoardGroups = new Dictionary<int, string>();

            // 0 < = > "0"
            //
            BoardGroups.Add(0, "0");

            // Fills keys 1..78: single letters at i, doubled letters at 26+i and tripled letters
            // at 52+i. For example 3 -> "C", 29 -> "CC", 55 -> "CCC".
            for (var i = 1 ; i <= _alphabetCount ; i++)
            {
                var single = Convert.ToChar(64 + i).ToString();
                var doubleIndex = _alphabetCount + i;
                var doubleChar = single + single;
                var tripleIndex = _alphabetCount + _alphabetCount + i;
                var tripleChar = doubleChar + single;

                BoardGroups.Add(i, single);
                BoardGroups.Add(doubleIndex, doubleChar);
                BoardGroups.Add(tripleIndex, tripleChar);
            }
        }

        /// <summary>
        /// Splits one pair seating into two team-table seatings per half. Pair p yields competitors
        /// 2p-1 and 2p, and table t becomes tables 2t-1 and 2t. With numberOfHalfs 2 this gives
        /// four seatings over rounds 2r-1 and 2r. With numberOfHalfs 1 the meetingpart picks which
        /// pair of seatings is produced.
        /// </summary>
        public IEnumerable<Seating> CreateTeamsSeatings(int numberOfHalfs, MeetingPart meetingpart = MeetingPart.NotSet, bool reverseBoardgroups = false, int sectionNumber = NoSectionSpecified )
        {
            // Whole-argument checks run first, so an invalid combination throws before any seating
            // is built.
            if ( numberOfHalfs == 1 && ( meetingpart == MeetingPart.NotSet) )
            {
                throw new ArgumentException("Meetingpart should be set when numberOfHalfs = 1");
            }

            if ( numberOfHalfs == 2 && ( meetingpart != MeetingPart.NotSet ) )
            {
                throw new ArgumentException("Meetingpart may not be set when numberOfhalfs = 2");
            }

            if ( numberOfHalfs == 1 && reverseBoardgroups )
            {
                throw new ArgumentException("Reverse boardgroups only possible for 2 halfs" );
            }

            var seatings = new List<Seating>();

            Seating teamSeating;

            // Make captains seat against eachother in the first half?
            //
            if ( numberOfHalfs == 2 || (meetingpart == MeetingPart.CaptainsCaptains_MatesMates ))
            {
                // First half: competitors 2p-1 of both sides meet at the odd table and competitors
                // 2p at the even table. For example NS 3, EW 5, table 2 gives 5-9 at table 3 and
                // 10-6 at table 4.
                teamSeating = new Seating
                {
                    Section     = sectionNumber,
                    North       = ( 2 * NorthSouth ) - 1,
                    East        = ( 2 * EastWest ) - 1,
                    Round       = numberOfHalfs == 1 ? Round : ( ( Round * numberOfHalfs ) - 1 ),
                    BoardGroup  = reverseBoardgroups ? BoardGroup * numberOfHalfs : numberOfHalfs == 1 ? BoardGroup : ( ( BoardGroup * numberOfHalfs ) - 1 ),
                    Table       = ( 2 * Table ) - 1
                };

                seatings.Add(teamSeating);

                teamSeating = new Seating
                {
                    Section     = sectionNumber,
                    North       = 2 * EastWest,
                    East        = 2 * NorthSouth,
                    Round       = numberOfHalfs == 1 ? Round : ( ( Round * numberOfHalfs ) - 1 ),
                    BoardGroup  = reverseBoardgroups ? BoardGroup * numberOfHalfs : numberOfHalfs == 1 ? BoardGroup : ( ( BoardGroup * numberOfHalfs ) - 1 ),
                    Table       = 2 * Table
                };

                seatings.Add(teamSeating);
            }

            // Make captains play their opposite mates?
            //
            if ( numberOfHalfs == 2 || (meetingpart == MeetingPart.CaptainsMates_CaptainsMates ))
            {
                // Second half: odd competitors meet even competitors of the other side, in round
                // 2r.
                teamSeating = new Seating
                {
                    Section     = sectionNumber,
                    North       = ( 2 * NorthSouth ) - 1,
                    East        = 2 * EastWest,
                    Round       = Round * numberOfHalfs,
                    BoardGroup  = reverseBoardgroups ? numberOfHalfs == 1 ? BoardGroup : (BoardGroup * numberOfHalfs ) - 1 : BoardGroup * numberOfHalfs,
                    Table       = ( 2 * Table ) - 1
                };

                seatings.Add(teamSeating);

                teamSeating = new Seating
                {
                    Section     = sectionNumber,
                    North       = ( 2 * EastWest ) - 1,
                    East        = 2 * NorthSouth,
                    Round       = Round * numberOfHalfs,
                    BoardGroup  = reverseBoardgroups ? numberOfHalfs == 1 ? BoardGroup : ( BoardGroup * numberOfHalfs ) - 1 : BoardGroup * numberOfHalfs,
                    Table       = 2 * Table
                };

                seatings.Add(teamSeating);
            }

            // Ordering by round then table makes the first half come out before the second.
            return seatings.OrderBy(s => s.Round).ThenBy(s => s.Table);
        }


        /// <summary>
        /// CalculatedBoardgroup is a fallback in case some other method failed. Use if this calculation is really necessary for some reason.
        /// The highest board label is used together with the lowest board label. From both numbers, the offset is subtracted from the highest boardnumber and
        /// then it is divided by the difference between the highest and lowest board + 1. An InvalidOperationException is thrown if this is not possible.
        /// This will happen if the difference (of number of boards per round) is not a factor of the highest board number.
        /// </summary>
        /// <param name="offset">The offset.</param>
        /// <returns>System.Int32.</returns>
        /// <exception cref="System.InvalidOperationException">Highboardlabel (minus offset) is not a factor of the numberOfBoardsPerRound.</exception>
        public int CalculatedBoardgroup(int offset)
        {
            // A stored boardgroup wins. The label calculation is only a fallback.
            if ( BoardGroup > 0 )
            {
                return BoardGroup;
            }

            // For example labels 9..12 give 4 boards per group, and with offset 0 high label 12
            // gives group 3.
            var numberOfBoardsPerGroup = HighBoardLabel - LowBoardLabel + 1;

            if (( HighBoardLabel - offset ) % numberOfBoardsPerGroup == 0)
            {
                return ( HighBoardLabel - offset ) / numberOfBoardsPerGroup;
            }

            var error = $"Highboardlabel (minus offset) is not a factor of the numberOfBoardsPerRound. HighBoardlabel = {HighBoardLabel}, Lowboardlabel = {LowBoardLabel}, Offset = {offset}, ";

            Logger.Error(error);
            throw new InvalidOperationException(error);
        }
        #region Captain's related methods
        /// <summary>
        /// Gets the pair number of the team's captain. In the first round of the first half, this is called the HomeCaptain.
        /// In the second round the HomePair becomes the OutgoingCaptain
        /// </summary>
        /// <param name="movement">The movement.</param>
        /// <param name="forHome">if set to <c>true</c> [for home].</param>
        /// <param name="pairnumberIncrease">The pairnumber increase.</param>
        /// <returns>System.Int32.</returns>
        /// <exception cref="System.InvalidOperationException">
        /// homeCaptainsPairNumber = 0
        /// or
        /// outCaptainsPairNumber = 0
        /// </exception>
        private int GetCaptainsPairNumber ( DomainTypes.BridgeMovement movement, bool forHome, int? pairnumberIncrease = null)
        {
            var homeCaptainsPairNumber = NoPair;
            var outCaptainsPairNumber = NoPair;

            // The team is the two listed pairs plus their team mates, so this covers the whole
            // four-pair team match.
            var pairNumbersInTeam = new[] { NorthSouth, NorthSouth.GetCompetititorNumberTeamMate(), EastWest, EastWest.GetCompetititorNumberTeamMate() }.ToList();
            pairNumbersInTeam.Sort();

            var numberOfMatches = movement.DetermineNumberOfMatches( pairnumberIncrease );
            var seatings = movement.GetSeatingsWithOnlyTheseParticipants(pairNumbersInTeam);

            // Throws if the movement has no seating with only these participants.
            var seating = seatings.First();

            // For some reason this doesn't work properly when the movement has a size other than of 4 or 2.
            // The Boardgroups of the Seatings do not match in these cases and it throws the wrong result.
            //
            var numberOfRounds = movement.NumberOfRoundsFromSeatings / numberOfMatches * 2;

            if ( numberOfRounds > 4 )
            {
                // In longer movements the boardgroups are paired (1st with 2nd, 3rd with 4th, and
                // so on). Only this seating's boardgroup pair is kept, so seatings from other
                // matches are ignored. An odd last group pairs with itself.
                var boardgroups = seatings.OrderBy(s => s.BoardGroup).Select(s => s.BoardGroup).Distinct().ToList();
                var indexOfOwnBoardgroup = boardgroups.IndexOf(BoardGroup);
                int otherBoardgroup;

                // If this seating's boardgroup is absent, IndexOf gives -1, which is odd, and the
                // lookup at -2 throws.
                if ( NumberExtensions.IsEven(indexOfOwnBoardgroup) )
                {
                    otherBoardgroup = indexOfOwnBoardgroup < boardgroups.Count - 1 ? boardgroups[ indexOfOwnBoardgroup + 1 ] : BoardGroup;
                }
                else
                {
                    otherBoardgroup = boardgroups[ indexOfOwnBoardgroup - 1 ];
                }

                seatings = seatings.Where(s => s.BoardGroup == BoardGroup || s.BoardGroup == otherBoardgroup).ToList();
            }

            // If just two teams, return first seating
            //
            if ( numberOfRounds == 2 )
            {
                //66-92 type pair numbers

                // Captains play in second round, Mates play in first round
                //
                if ( seating.NorthSouth.IsOdd() && seating.EastWest.IsOdd() )
                {
                    // Each branch maps an even competitor to its odd team mate, so both captains
                    // always come out odd-numbered.
                    homeCaptainsPairNumber = seating.NorthSouth;
                    outCaptainsPairNumber = seating.EastWest;
                }

                if ( seating.NorthSouth.IsOdd() && seating.EastWest.IsEven() )
                {
                    homeCaptainsPairNumber = seating.NorthSouth;
                    outCaptainsPairNumber = seating.EastWest.GetCompetititorNumberTeamMate();
                }

                if ( seating.NorthSouth.IsEven() && seating.EastWest.IsOdd() )
                {
                    homeCaptainsPairNumber = seating.EastWest;
                    outCaptainsPairNumber = seating.NorthSouth.GetCompetititorNumberTeamMate();
                }

                if ( seating.NorthSouth.IsEven() && seating.EastWest.IsEven() )
                {
                    homeCaptainsPairNumber = seating.EastWest.GetCompetititorNumberTeamMate();
                    outCaptainsPairNumber = seating.NorthSouth.GetCompetititorNumberTeamMate();
                }
            }

            // If four teams, the last round-seating have the captains playing each other
            //
            else if ( numberOfRounds == 4 )
            {
                //pairnumbers types : 11-12; 85-88
                //
                foreach ( var pairNumber in pairNumbersInTeam.OrderBy(element => element) )
                {
                    // Get first odd numbered pair
                    //
                    if ( !pairNumber.IsOdd() )
                    {
                        continue;
                    }

                    // Check if hes playing NS or EW
                    //
                    if ( seatings.Count(s => s.NorthSouth == pairNumber).IsEven())
                    {
                        homeCaptainsPairNumber = pairNumber;
                        // First() throws if the team has only one odd pair number.
                        outCaptainsPairNumber = pairNumbersInTeam.Where(nr => nr.IsOdd() && ( nr != homeCaptainsPairNumber )).First();
                    }
                    else
                    {
                        outCaptainsPairNumber = pairNumber;
                        homeCaptainsPairNumber = pairNumbersInTeam.Where(nr => nr.IsOdd() && ( nr != outCaptainsPairNumber )).First();
                    }

                    break;
                }
            }

            // If more than 4 teams, the pair in round one of the second half, the first odd pair Captains should play NS and the highest odd pair EW
            //
            else
            {
                // The lowest odd number is the home captain, or the out captain when forHome is
                // false. In that case the next loop overwrites the out captain with the highest
                // odd number.
                foreach ( var pairNumber in pairNumbersInTeam.OrderBy(element => element) )
                {
                    if ( !pairNumber.IsOdd() )
                    {
                        continue;
                    }

                    if ( forHome )
                    {
                        homeCaptainsPairNumber = pairNumber;
                    }
                    else
                    {
                        outCaptainsPairNumber = pairNumber;
                    }

                    break;
                }

                foreach ( var pairNumber in pairNumbersInTeam.OrderByDescending(element => element) )
                {
                    if ( !pairNumber.IsOdd() )
                    {
                        continue;
                    }

                    outCaptainsPairNumber = pairNumber;
                    break;
                }
            }

            // A result of 0 means no captain was found, so throw instead of returning it as a pair
            // number.
            if ( forHome )
            {
                if ( homeCaptainsPairNumber == NoPair )
                {
                    throw new InvalidOperationException("homeCaptainsPairNumber = 0");
                }

                return homeCaptainsPairNumber;
            }
            else
            {
                if ( outCaptainsPairNumber == NoPair )
                {
                    throw new InvalidOperationException("outCaptainsPairNumber = 0");
                }

                return outCaptainsPairNumber;
            }
        }

        public int GetHomeCaptainsPairnumber(DomainTypes.BridgeMovement movement, int? pairnumberIncrease = null )
        {
            return GetCaptainsPairNumber(movement, true, pairnumberIncrease);
        }

        public int GetOutCaptainsPairnumber(DomainTypes.BridgeMovement movement, int? pairnumberIncrease = null)
        {
            return GetCaptainsPairNumber(movement, false, pairnumberIncrease);
        }
        #endregion
        /// <summary>
        /// Checks if the pairnumbers in the seating (either n/s, e/w or both directions) are equal to the provided value
        /// </summary>
        /// <param name="index">The index.</param>
        /// <param name="direction">The direction.</param>
        /// <returns><c>true</c> if [any pairnumber equals] [the specified index]; otherwise, <c>false</c>.</returns>
        public bool AnyContestantEquals ( int index, PairDirection direction = PairDirection.NotSet )
        {
            switch ( direction )
            {
                case PairDirection.NorthSouth:
                    return new[] { North, South }.Any(contestant => contestant == index);

                case PairDirection.EastWest:
                    return new[] { East, West }.Any(contestant => contestant == index);

                default:
                    // NotSet checks all four seats.
                    return new[] { North, East, South, West }.Any(contestant => contestant == index);
            }
        }

        /// <summary>
        /// Gets a value indicating whether this instance has pairnumbers specified.
        /// </summary>
        /// <value><c>true</c> if this instance has contestants; otherwise, <c>false</c>.</value>
        public bool HasContestant => North > 0 || East > 0 || West > 0 || South > 0;


        /// <summary>
        /// Gets a value indicating whether this instance has a boardgroup.
        /// </summary>
        /// <value><c>true</c> if this instance has a boardgroup; otherwise, <c>false</c>.</value>
        public bool HasBoardgroup => BoardGroup > 0;


        /// <summary>
        /// Gets a value indicating whether this instance has wait table.
        /// </summary>
        /// <value><c>true</c> if this instance has wait table; otherwise, <c>false</c>.</value>
        public bool HasWaitTable
        {
            get
            {
                int[] pairs = HasSouthParticipant || HasWestParticipant ? new[] { North, East, South, West } : new[] { North, East };

                // A table with no participants and no boardgroup is empty, not a wait table.
                if ( pairs.All(p => p == 0) && BoardGroup == 0 )
                {
                    return false;
                }

                // Boards with no one seated count as a wait table.
                if ( pairs.All(p => p == 0) && BoardGroup > 0 )
                {
                    return true;
                }

                // Partly filled counts as a wait table only if at least one seat holds a
                // participant.
                if ( pairs.Any(p => p == 0) )
                {
                    return pairs.Any(p => p > 0);
                }

                return false;
            }
        }

        /// <summary>
        /// Gets a <see cref="string" /> with the ToString representation used in the footlines, so NS-EW:boardgroup
        /// </summary>
        /// <value>The tostring representation.</value>
        public string ToTableString(bool isIndividual = false, int length = 2)
        {
            // The "##" format prints 0 as blank, so empty seats show as spaces.
            return isIndividual ? $"{North,2:##},{South,2:##}-{East,2:##},{West,2:##}:{BoardGroup.ToUpperCaseAscii()}" : string.Format($"{{0,{length}:##}}-{{1,{length}:##}}:{{2}}", NorthSouth, EastWest, BoardGroup.ToUpperCaseAscii());
        }

        /// <summary>
        /// Gets a value indicating whether this instance is complete, meaning all pairs, round and table are specified
        /// </summary>
        /// <value><c>true</c> if this instance is complete; otherwise, <c>false</c>.</value>
        public bool IsComplete()
        {
            return North > 0 && East > 0 && Round > 0 && Table > 0;
        }

        /// <summary>
        /// Gets the contestants
        /// </summary>
        /// <value>The contestants.</value>
        public IEnumerable<int> GetParticipantNumbers()
        {
            var parts = new List<int> { North, South, East, West };

            return parts.Where(e => e > 0).ToList();
        }

        /// <summary>
        /// clones this instance.
        /// </summary>
        /// <param name="includeId">if set to <c>true</c> [include identifier].</param>
        /// <param name="skipTimeStamp">if set to <c>true</c> [skip time stamp].</param>
        /// <returns>Seating.</returns>
        public Seating Clone ( bool includeId = false, bool skipTimeStamp = false )
        {
            // The includeId and skipTimeStamp flags are not used. The board labels and absent
            // pairs are not copied, so the clone may not Equal the source.
            return new Seating(North, South, East, West, BoardGroup, Table, Round, Section );
        }

        /// <summary>
        /// This method is to set a table, bg, pairnumbers in another <see cref="Seating"/>
        /// </summary>
        /// <param name="recipient">The recipient.</param>
        /// <param name="skipTimeStamp">if set to <c>true</c> [skip time stamp].</param>
        public void GraftScalarPropertiesOn(Seating recipient, bool skipTimeStamp = false)
        {
            // Assigned through properties, so the recipient's cached hash is left unchanged.
            recipient.North = North;
            recipient.East = East;
            recipient.South = South;
            recipient.West = West;
            recipient.BoardGroup = BoardGroup;
            recipient.Table = Table;
            recipient.Round = Round;
            recipient.Section = Section;
        }

        /// <summary>
        /// Serves as a hash function for a particular type.
        /// </summary>
        /// <returns>A hash code for the current <see cref="T:System.Object"/>.</returns>
        public override int GetHashCode()
        {
            if ( !_hash.HasValue )
            {
                CreateHash();
            }

            return _hash.Value;
        }

        /// <summary>
        /// Determines whether the specified <see cref="object" /> is equal to this instance.
        /// </summary>
        /// <param name="obj">The <see cref="object" /> to compare with this instance.</param>
        /// <returns><c>true</c> if the specified <see cref="object" /> is equal to this instance; otherwise, <c>false</c>.</returns>
        public override bool Equals(object obj)
        {
            return Equals(obj as Seating);
        }

        /// <summary>
        /// Determines whether the specified <see cref="Seating" /> is equal to this instance.
        /// </summary>
        /// <param name="other">The <see cref="object" /> to compare with this instance.</param>
        /// <returns><c>true</c> if the specified <see cref="object" /> is equal to this instance; otherwise, <c>false</c>.</returns>
        public bool Equals(Seating other)
        {
            if ( other == null )
            {
                return false;
            }

            if ( ReferenceEquals(this, other) )
            {
                return true;
            }

            // The board labels take part in equality but not in the hash. Equal seatings still
            // share a hash, but seatings that differ only in labels hash the same.
            return North == other.North
                && East == other.East
                && South == other.South
                && West == other.West
                && Table == other.Table
                && Round == other.Round
                && BoardGroup == other.BoardGroup
                && Section == other.Section
                && LowBoardLabel == other.LowBoardLabel
                && HighBoardLabel == other.HighBoardLabel;
        }


        /// <summary>
        /// Implements the ==.
        /// </summary>
        /// <param name="left">The left.</param>
        /// <param name="right">The right.</param>
        /// <returns>The result of the operator.</returns>
        public static bool operator ==(Seating left, Seating right)
        {
            if ( ReferenceEquals(left, right) )
            {
                return true;
            }

            // A null left operand with a non-null right is unequal. The reverse case is handled by
            // Equals(null).
            if ( ReferenceEquals(left, null) )
            {
                return false;
            }

            return left.Equals(right);
        }

        /// <summary>
        /// Implements the !=.
        /// </summary>
        /// <param name="left">The left.</param>
        /// <param name="right">The right.</param>
        /// <returns>The result of the operator.</returns>
        public static bool operator !=(Seating left, Seating right)
        {
            if ( ReferenceEquals(left, right) )
            {
                return false;
            }

            if ( ReferenceEquals(left, null) )
            {
                return true;
            }

            return !left.Equals(right);
        }

        /// <summary>
        /// Returns a <see cref="string" /> that represents this instance.
        /// </summary>
        /// <returns>A <see cref="string" /> that represents this instance.</returns>
        public override string ToString()
        {
            return $"Table{Section}-{Table} Round {Round}: {North}-{East}:{BoardGroup}";
        }

        public string ToRightAdjustedString ( int nsAdjustment = 2, int? ewAdjustment = null,  int boardAdjustment = 0 )
        {
            // String.Format alignment: a positive width right-aligns and a negative width
            // left-aligns. The boardgroup is shown as a letter code, not as digits.
            return string.Format($"{{0,{nsAdjustment}}}-{{1,{ewAdjustment ?? nsAdjustment}}}:{{2,{boardAdjustment}}}", NorthSouth, EastWest, ConvertBoardGroupToTwoLetterString(BoardGroup));
        }

        public string ToRightAdjustedIndividualString(int nsAdjustment = 2, int? ewAdjustment = null, int boardAdjustment = 0)
        {
            return string.Format($"{{0,{nsAdjustment}}},{{1,{nsAdjustment}}}-{{2,{nsAdjustment}}},{{3,{ewAdjustment ?? nsAdjustment}}}:{{4,{boardAdjustment}}}", North, South, East, West, ConvertBoardGroupToTwoLetterString(BoardGroup));
        }
    }
}
