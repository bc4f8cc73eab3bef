/*
 * Byte bit flags saying which of up to six positional filter fields a call includes; the named
 * combinations and aliases reuse the same six bits.
 */
using System;

namespace BM3Infrastructure.Enums;

[Flags]
public enum IncludedParameters : byte
{
    None = 0,
    FirstOnly = 1,
    SecondOnly = 2,
    ThirdOnly = 4,
    FourthOnly = 8,
    FifthOnly = 16,
    SixthOnly = 32,

    UpToSecond =                                        FirstOnly | SecondOnly,
    UpToThird =                           UpToSecond  | FirstOnly | SecondOnly | ThirdOnly,
    UpToFourth =                (UpToThird | UpToSecond | FirstOnly | SecondOnly | ThirdOnly | FourthOnly),
    /// <summary>
    /// The UpTo values are 3, 7, 15 and 31; All equals UpToFifth, 31, so it leaves out SixthOnly
    /// and PlayerNumberId (32).
    /// </summary>
    UpToFifth =          (UpToFourth | UpToThird | UpToSecond | FirstOnly | SecondOnly | ThirdOnly | FourthOnly | FifthOnly),

    SecondAndThird =                                                   SecondOnly | ThirdOnly              ,

    // The names the client's calls give the positions: each call numbers its own filter fields.
    First = FirstOnly, Second = SecondOnly, Third = ThirdOnly, Fourth = FourthOnly,
    FirstParameters = FirstOnly, FirstTwoParameters = UpToSecond, FirstThreeParameters = UpToThird,
    FirstFourParameters = UpToFourth, All = UpToFifth,
    /// <summary>
    /// Aliases share bits: RoundId, Direction and LastName are all 4, so a flag test cannot tell
    /// them apart, and TableNumberId | Direction is 6, equal to SecondAndThird.
    /// </summary>
    SectionLetterId = FirstOnly, TableNumberId = SecondOnly, RoundId = ThirdOnly, Direction = ThirdOnly,
    Position = FourthOnly, Moment = FifthOnly, PlayerNumberId = SixthOnly,
    TeamId = FirstOnly,
    FirstName = SecondOnly, LastName = ThirdOnly, CountryCode = FourthOnly,
};
