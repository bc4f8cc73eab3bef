/*
 * A 64-bit flag set with one bit per hand and strain. Bits 0–15 give four suit bits (spades,
 * hearts, diamonds, clubs) for each of north, east, south and west. Bits 16–35 give five
 * double-dummy bits per seat, with no trump added after the four suits. AllSuits, DDSSuits and
 * Everything are combined masks built from these single bits.
 */
using System;

namespace BM3Infrastructure.Enums
{
    [Flags]
    public enum HandRecordFlags : long
    {
        none = 0,
        northSpadesFlag = 1 << 0,
        northHeartsFlag = 1 << 1,
        northDiamondsFlag = 1 << 2,
        northClubsFlag = 1 << 3,

        eastSpadesFlag = 1 << 4,
        eastHeartsFlag = 1 << 5,
        eastDiamondsFlag = 1 << 6,
        eastClubsFlag = 1 << 7,

        southSpadesFlag = 1 << 8,
        southHeartsFlag = 1 << 9,
        southDiamondsFlag = 1 << 10,
        southClubsFlag = 1 << 11,

        westSpadesFlag = 1 << 12,
        westHeartsFlag = 1 << 13,
        westDiamondsFlag = 1 << 14,
        westClubsFlag = 1 << 15,


        dd_northSpadesFlag = 1 << 16,
        dd_northHeartsFlag = 1 << 17,
        dd_northDiamondsFlag = 1 << 18,
        dd_northClubsFlag = 1 << 19,
        dd_northNoTrumpFlag = 1 << 20,

        dd_eastSpadesFlag = 1 << 21,
        dd_eastHeartsFlag = 1 << 22,
        dd_eastDiamondsFlag = 1 << 23,
        dd_eastClubsFlag = 1 << 24,
        dd_eastNoTrumpFlag = 1 << 25,

        dd_southSpadesFlag = 1 << 26,
        dd_southHeartsFlag = 1 << 27,
        dd_southDiamondsFlag = 1 << 28,
        dd_southClubsFlag = 1 << 29,
        dd_southNoTrumpFlag = 1 <<30,

        /// <summary>
        /// From bit 31 on, the shift is done on a long. An int 1 &lt;&lt; 31 is negative and would
        /// set every upper bit when widened to long. An int 1 &lt;&lt; 32 wraps back to 1, because
        /// the shift count is taken modulo 32.
        /// </summary>
        dd_westSpadesFlag = 1L <<31,
        dd_westHeartsFlag = 1L <<32,
        dd_westDiamondsFlag = 1L <<33,
        dd_westClubsFlag = 1L <<34,
        dd_westNoTrumpFlag = 1L <<35,

        /// <summary>
        /// Each term is a distinct single bit, so adding them gives the same result as OR-ing them:
        /// bits 0–15, value 0xFFFF.
        /// </summary>
        AllSuits = northSpadesFlag + northHeartsFlag + northDiamondsFlag + northClubsFlag + eastSpadesFlag
                    + eastHeartsFlag + eastDiamondsFlag + eastClubsFlag + southSpadesFlag + southHeartsFlag
                    + southDiamondsFlag + southClubsFlag + westSpadesFlag + westHeartsFlag + westDiamondsFlag
                    + westClubsFlag,

        /// <summary>
        /// Sums the 20 double-dummy bits 16 through 35, value 0xF_FFFF_0000.
        /// </summary>
        DDSSuits = dd_northSpadesFlag + dd_northHeartsFlag + dd_northDiamondsFlag + dd_northClubsFlag + dd_northNoTrumpFlag
                   + dd_eastSpadesFlag + dd_eastHeartsFlag + dd_eastDiamondsFlag + dd_eastClubsFlag + dd_eastNoTrumpFlag
                   + dd_southSpadesFlag + dd_southHeartsFlag + dd_southDiamondsFlag + dd_southClubsFlag + dd_southNoTrumpFlag
                   + dd_westSpadesFlag + dd_westHeartsFlag + dd_westDiamondsFlag + dd_westClubsFlag + dd_westNoTrumpFlag,

        /// <summary>
        /// Covers bits 0–35 together. Any bit above 35 lies outside every named flag.
        /// </summary>
        Everything = AllSuits | DDSSuits
    }
}
