namespace BM3Infrastructure.Enums;

public enum B3I_Denomination
{
    /// <summary>
    /// Ordered from lowest to highest, so numeric comparison ranks denominations; NoTrump at 5 is
    /// highest.
    /// </summary>
    Invalid = -1,		// -1 Invalid denomination
    NotSetOrDefault = 0,// 0 Not set or default value
	// Contract denominations from lowest to highest
    Clubs = 1,		// 1 Clubs
    Diamonds = 2,		// 2 Diamonds
    Hearts = 3,		// 3 Hearts
    Spades = 4,		// 4 Spades
    NoTrump = 5		// 5 No Trump
}
