/*
 * Serializes one hand record with a fixed layout and no flags byte: the scoring group and board
 * numbers after ToBigEndian, sixteen suit strings, then twenty double-dummy values. Seats always
 * go North, East, South, West, and suit strings go Spades, Hearts, Diamonds, Clubs. Each seat's
 * double-dummy values add NoTrump after Clubs. The model overload of Create passes every field
 * positionally to the long overload, which builds a fresh HandRecordModel from them. Reading into
 * this type throws.
 */
using System;
using System.IO;

using BM3Infrastructure.Enums;
using BM3Infrastructure.Exceptions;
using BM3Infrastructure.Helpers;
using BM3Infrastructure.Services.PacketServices;

using BellaLin.Bridgemate3.Infrastructure.Models;

using static BM3Infrastructure.Enums.CommunicationResult;

namespace BellaLin.Bridgemate3.Client.Requests;

public class PutHandRecordRequest : DataPayload
{
    /// <summary>
    /// Default for each of the twenty double-dummy parameters of the long Create, so any value a
    /// caller leaves out is sent as 255.
    /// </summary>
    public const byte NoDoubleDummyValue = byte.MaxValue;

    /// <summary>
    /// GetPayLoad reads every field from this model; the parameterless constructor makes sure it is
    /// never null on a fresh instance.
    /// </summary>
    public HandRecordModel HandrecordModel { get; set; }

    /// <summary>
    /// The request gets a new model filled from handRecord's values rather than the passed
    /// instance, so later changes to handRecord do not reach the payload.
    /// </summary>
    public static PutHandRecordRequest Create(HandRecordModel handRecord)
    {
        // Arguments are positional and must keep the parameter order of the long overload exactly,
        // seat by seat and suit by suit; swapping two of the same type would compile and silently
        // move a holding or a value.
        return Create(handRecord.ScoringGroupId, handRecord.BoardNumberId,
                      handRecord.NorthSpades, handRecord.NorthHearts, handRecord.NorthDiamonds, handRecord.NorthClubs,
                      handRecord.EastSpades, handRecord.EastHearts, handRecord.EastDiamonds, handRecord.EastClubs,
                      handRecord.SouthSpades, handRecord.SouthHearts, handRecord.SouthDiamonds, handRecord.SouthClubs,
                      handRecord.WestSpades, handRecord.WestHearts, handRecord.WestDiamonds, handRecord.WestClubs,
                      handRecord.dd_NorthSpades, handRecord.dd_NorthHearts, handRecord.dd_NorthDiamonds, handRecord.dd_NorthClubs, handRecord.dd_NorthNoTrump,
                      handRecord.dd_EastSpades, handRecord.dd_EastHearts, handRecord.dd_EastDiamonds, handRecord.dd_EastClubs, handRecord.dd_EastNoTrump,
                      handRecord.dd_SouthSpades, handRecord.dd_SouthHearts, handRecord.dd_SouthDiamonds, handRecord.dd_SouthClubs, handRecord.dd_SouthNoTrump,
                      handRecord.dd_WestSpades, handRecord.dd_WestHearts, handRecord.dd_WestDiamonds, handRecord.dd_WestClubs, handRecord.dd_WestNoTrump);
    }

    /// <summary>
    /// Every hand and double-dummy parameter is optional: suit strings default to empty and
    /// double-dummy values to NoDoubleDummyValue, so Create(1, 5) gives a record for scoring group
    /// 1, board 5 with sixteen empty strings and twenty values of 255.
    /// </summary>
    public static PutHandRecordRequest Create(int scoringGroupId, int boardNumberId,
                                              string nSpades = "", string nHearts = "", string nDiamonds = "", string nClubs = "",
                                              string eSpades = "", string eHearts = "", string eDiamonds = "", string eClubs = "",
                                              string sSpades = "", string sHearts = "", string sDiamonds = "", string sClubs = "",
                                              string wSpades = "", string wHearts = "", string wDiamonds = "", string wClubs = "",
                                              byte nddSpades = NoDoubleDummyValue, byte nddHearts = NoDoubleDummyValue, byte nddDiamonds = NoDoubleDummyValue, byte nddClubs = NoDoubleDummyValue, byte nddNoTrump = NoDoubleDummyValue,
                                              byte eddSpades = NoDoubleDummyValue, byte eddHearts = NoDoubleDummyValue, byte eddDiamonds = NoDoubleDummyValue, byte eddClubs = NoDoubleDummyValue, byte eddNoTrump = NoDoubleDummyValue,
                                              byte sddSpades = NoDoubleDummyValue, byte sddHearts = NoDoubleDummyValue, byte sddDiamonds = NoDoubleDummyValue, byte sddClubs = NoDoubleDummyValue, byte sddNoTrump = NoDoubleDummyValue,
                                              byte wddSpades = NoDoubleDummyValue, byte wddHearts = NoDoubleDummyValue, byte wddDiamonds = NoDoubleDummyValue, byte wddClubs = NoDoubleDummyValue, byte wddNoTrump = NoDoubleDummyValue)
    {
        // Each argument maps to the model field of the same seat and suit; the dd_ fields take the
        // double-dummy values.
        return new PutHandRecordRequest
               {
                   HandrecordModel = new HandRecordModel
                                     {
                                         ScoringGroupId = scoringGroupId,
                                         BoardNumberId  = boardNumberId,
                                         NorthSpades    = nSpades, NorthHearts = nHearts, NorthDiamonds = nDiamonds, NorthClubs = nClubs,
                                         EastSpades     = eSpades, EastHearts  = eHearts, EastDiamonds  = eDiamonds, EastClubs  = eClubs,
                                         SouthSpades    = sSpades, SouthHearts = sHearts, SouthDiamonds = sDiamonds, SouthClubs = sClubs,
                                         WestSpades     = wSpades, WestHearts  = wHearts, WestDiamonds  = wDiamonds, WestClubs  = wClubs,
                                         dd_NorthSpades = nddSpades, dd_NorthHearts  = nddHearts, dd_NorthDiamonds  = nddDiamonds, dd_NorthClubs  = nddClubs, dd_NorthNoTrump  = nddNoTrump,
                                         dd_EastSpades  = eddSpades, dd_EastHearts   = eddHearts, dd_EastDiamonds   = eddDiamonds, dd_EastClubs   = eddClubs, dd_EastNoTrump   = eddNoTrump,
                                         dd_SouthSpades = sddSpades, dd_SouthHearts  = sddHearts, dd_SouthDiamonds  = sddDiamonds, dd_SouthClubs  = sddClubs, dd_SouthNoTrump  = sddNoTrump,
                                         dd_WestSpades  = wddSpades, dd_WestHearts   = wddHearts, dd_WestDiamonds   = wddDiamonds, dd_WestClubs   = wddClubs, dd_WestNoTrump   = wddNoTrump
                                     }
               };
    }

    /// <summary>
    /// Create's object initializer replaces this model, so it only matters for instances built
    /// directly.
    /// </summary>
    public PutHandRecordRequest() => HandrecordModel = new HandRecordModel();

    public override byte[] GetPayLoad()
    {
        using var    ms  = new MemoryStream();
        // The writer is disposed at the end of this block, before ms.ToArray reads the bytes out.
        using (var outputStream = new DataOutputStream(ms))
        {
            // The two ids are the only values converted with ToBigEndian; everything after them is
            // written as is.
            outputStream.Write(HandrecordModel.ScoringGroupId.ToBigEndian());
            outputStream.Write(HandrecordModel.BoardNumberId.ToBigEndian());

            // North's four holdings, each a separate Write8 string in Spades, Hearts, Diamonds,
            // Clubs order; East, South and West below follow the same pattern.
            outputStream.Write8(HandrecordModel.NorthSpades);
            outputStream.Write8(HandrecordModel.NorthHearts);
            outputStream.Write8(HandrecordModel.NorthDiamonds);
            outputStream.Write8(HandrecordModel.NorthClubs);

            outputStream.Write8(HandrecordModel.EastSpades);
            outputStream.Write8(HandrecordModel.EastHearts);
            outputStream.Write8(HandrecordModel.EastDiamonds);
            outputStream.Write8(HandrecordModel.EastClubs);

            outputStream.Write8(HandrecordModel.SouthSpades);
            outputStream.Write8(HandrecordModel.SouthHearts);
            outputStream.Write8(HandrecordModel.SouthDiamonds);
            outputStream.Write8(HandrecordModel.SouthClubs);

            outputStream.Write8(HandrecordModel.WestSpades);
            outputStream.Write8(HandrecordModel.WestHearts);
            outputStream.Write8(HandrecordModel.WestDiamonds);
            outputStream.Write8(HandrecordModel.WestClubs);

            // Double-dummy values follow all sixteen strings, five per seat in Spades, Hearts,
            // Diamonds, Clubs, NoTrump order, each passed straight to Write.
            outputStream.Write(HandrecordModel.dd_NorthSpades);
            outputStream.Write(HandrecordModel.dd_NorthHearts);
            outputStream.Write(HandrecordModel.dd_NorthDiamonds);
            outputStream.Write(HandrecordModel.dd_NorthClubs);
            outputStream.Write(HandrecordModel.dd_NorthNoTrump);

            outputStream.Write(HandrecordModel.dd_EastSpades);
            outputStream.Write(HandrecordModel.dd_EastHearts);
            outputStream.Write(HandrecordModel.dd_EastDiamonds);
            outputStream.Write(HandrecordModel.dd_EastClubs);
            outputStream.Write(HandrecordModel.dd_EastNoTrump);

            outputStream.Write(HandrecordModel.dd_SouthSpades);
            outputStream.Write(HandrecordModel.dd_SouthHearts);
            outputStream.Write(HandrecordModel.dd_SouthDiamonds);
            outputStream.Write(HandrecordModel.dd_SouthClubs);
            outputStream.Write(HandrecordModel.dd_SouthNoTrump);

            outputStream.Write(HandrecordModel.dd_WestSpades);
            outputStream.Write(HandrecordModel.dd_WestHearts);
            outputStream.Write(HandrecordModel.dd_WestDiamonds);
            outputStream.Write(HandrecordModel.dd_WestClubs);
            outputStream.Write(HandrecordModel.dd_WestNoTrump);
        }

        return ms.ToArray();
    }

    /// <summary>
    /// Only the write direction is implemented; calling Read throws NotImplementedException.
    /// </summary>
    public override void Read(IDataInputStream inputStream) => throw new NotImplementedException();
}
