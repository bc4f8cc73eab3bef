namespace BM3Infrastructure.Enums;

public enum B3I_ContractLevel
{
    /// <summary>
    /// Only 1 to 7 are bid levels, equal to the number bid. 40 to 92 are non-played outcomes, so
    /// check the range before using the value as a level.
    /// </summary>
    Invalid = -1,       // -1 Invalid contract level
    NotSet = 0,	//  0 Not set or default value
    AverageMinus = 40,  // 40 Average Minus
    Average = 50,  // 50 Average
    AveragePlus = 60,  // 60 Average Plus
    Pass = 90,  // 90 Pass
    NotPlayed = 91,  // 91 Not Played
    LatePlay = 92,	//	92 Late Play (for scores subject to later consultation)
    MinusAverage = AverageMinus,
    ToBePlayed = LatePlay,
	// 1-7 Contract levels
    One = 1,
    Two = 2,
    Three = 3,
    Four = 4,
    Five = 5,
    Six = 6,
    Seven = 7,
}
