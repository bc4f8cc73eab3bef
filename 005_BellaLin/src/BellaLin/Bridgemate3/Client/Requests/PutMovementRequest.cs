/*
 * Serializes one movement entry: which pair or which four players sit at a section's table in a
 * round and moment, with optional team data. Create builds ParameterFlags from the arguments.
 * GetPayLoad always writes the flags byte, section, table, round and moment, then only the blocks
 * whose flag bits are set. Reading into this type throws.
 */
using System;
using System.IO;

using BM3Infrastructure.Enums;
using BM3Infrastructure.Helpers;
using BM3Infrastructure.Services.PacketServices;

using BellaLin.Bridgemate3.Infrastructure.Models;
using BellaLin.Framework.Net5.Extensions;

using static BM3Infrastructure.Enums.CommunicationResult;

namespace BellaLin.Bridgemate3.Client.Requests;

public class PutMovementRequest : DataPayload
{
    /// <summary>
    /// Bit values 1, 2, 4 and 8 of ParameterFlags; Create always sets the moment bit.
    /// </summary>
    public const int IncludeMomentFlag      = 1                 << 0;
    public const int IncludePairsFlag       = IncludeMomentFlag << 1;
    public const int IncludeIndividualsFlag = IncludePairsFlag  << 1;
    public const int IncludeTeamsFlag       = IncludeIndividualsFlag << 1;

    public string SectionLetterId { get; set; }

    public int             TableNumberId         { get; set; }
    public int             RoundId               { get; set; }
    public B3I_Moment      Moment                { get; set; }
    public int             PairNorthSouth        { get; set; }
    public int             PairEastWest          { get; set; }
    public int?            North                 { get; set; }
    public int?            South                 { get; set; }
    public int?            East                  { get; set; }
    public int?            West                  { get; set; }
    public int             TeamNS                { get; set; }
    public int             TeamEW                { get; set; }
    public string          TeamOpponentSection   { get; set; }
    public int             TeamOpponentTable     { get; set; }
    public int             TeamOpponentRound     { get; set; }

    /// <summary>
    /// The model's nullable opponent table and round become 0 when missing.
    /// </summary>
    public static PutMovementRequest Create(MovementModel movement)
        => Create(movement.SectionLetterId, movement.TableNumberId, movement.RoundId, movement.Moment, movement.PairNorthSouth, movement.PairEastWest,
                  movement.North, movement.East, movement.South, movement.West,
                  movement.TeamNS, movement.TeamEW,
                  movement.TeamOpponentSection, movement.TeamOpponentTable ?? 0, movement.TeamOpponentRound ?? 0);

    /// <summary>
    /// Seat parameters come in north, east, south, west order, unlike the property order below.
    /// Team values default to 0 and the opponent section to null.
    /// </summary>
    public static PutMovementRequest Create(string?         sectionLetterId, int tableNumberId, int roundId, B3I_Moment moment, int pairNorthSouth,
                                            int pairEastWest, int? north = null, int? east = null, int? south = null, int? west = null,
                                            int teamNS                   = 0, int teamEW       = 0,
                                            string? teamOpponentSection  = null, int teamOpponentTable = 0, int teamOpponentRound = 0)
    {
        DebugLogger.Debug($"{HELPER_NAME}.{nameof(PutMovementRequest)}.{nameof(Create)}({nameof(sectionLetterId)}: {sectionLetterId}," 
                          + $" {nameof(tableNumberId)}: {tableNumberId,2}, {nameof(roundId)}: {roundId,2}, {nameof(moment)}: {moment}, {nameof(pairNorthSouth)}: {pairNorthSouth,3}, {nameof(pairEastWest)}: {pairEastWest,3})");

        // Only north decides between pairs and individuals: if it is set, the four seats are sent
        // and the pair numbers are not, even when east, south or west are null. With north null
        // and teamNS 0 the flags are 1|2 = 3; with north 5 and teamNS 2 they are 1|4|8 = 13.
        var includeParameters = IncludeMomentFlag;

        if (north != null) { includeParameters |= IncludeIndividualsFlag;  } else { includeParameters |= IncludePairsFlag; }
        // Team data is sent only for a positive NS team number; TeamEW and the opponent fields are
        // ignored otherwise.
        if (teamNS > 0)    { includeParameters |= IncludeTeamsFlag;        }

        // A null opponent section is stored as an empty string.
        return new PutMovementRequest
               {
                   ParameterFlags = (byte)includeParameters,
                   SectionLetterId = sectionLetterId,
                   TableNumberId = tableNumberId,
                   RoundId = roundId,
                   Moment = moment,
                   PairNorthSouth = pairNorthSouth,
                   PairEastWest = pairEastWest,
                   North = north,
                   South = south,
                   East = east,
                   West = west,
                   TeamNS = teamNS,
                   TeamEW = teamEW,
                   TeamOpponentSection = teamOpponentSection ?? string.Empty,
                   TeamOpponentTable = teamOpponentTable,
                   TeamOpponentRound = teamOpponentRound
               };
    }

    public override byte[] GetPayLoad()
    {
        using var    ms  = new MemoryStream();
        using (var outputStream = new DataOutputStream(ms))
        {
            // The header is written unconditionally; the moment byte is sent even though its flag
            // bit is never tested here.
            outputStream.Write(ParameterFlags);
            outputStream.Write8(SectionLetterId);
            outputStream.Write(TableNumberId.ToBigEndian());
            outputStream.Write(RoundId.ToBigEndian());
            outputStream.Write((byte)Moment);

            // These blocks follow the flags byte, not the values, so a request from Create writes
            // exactly one of the pairs block or the individuals block.
            if (ParameterFlags.HasSetBits(IncludePairsFlag))
            {
                outputStream.Write(PairNorthSouth.ToBigEndian());
                outputStream.Write(PairEastWest.ToBigEndian());
            }

            if (ParameterFlags.HasSetBits(IncludeIndividualsFlag))
            {
                // Seats missing in an individuals request are written as 0, in north, east, south,
                // west order.
                outputStream.Write((North ?? 0).ToBigEndian());
                outputStream.Write((East  ?? 0).ToBigEndian());
                outputStream.Write((South ?? 0).ToBigEndian());
                outputStream.Write((West  ?? 0).ToBigEndian());
            }

            if (ParameterFlags.HasSetBits(IncludeTeamsFlag))
            {
                outputStream.Write(TeamNS.ToBigEndian());
                outputStream.Write(TeamEW.ToBigEndian());
                outputStream.Write8(TeamOpponentSection);
                outputStream.Write(TeamOpponentTable.ToBigEndian());
                outputStream.Write(TeamOpponentRound.ToBigEndian());
            }
        }

        return ms.ToArray();
    }

    /// <inheritdoc />
    public override void Read(IDataInputStream inputStream) => throw new NotImplementedException();
}
