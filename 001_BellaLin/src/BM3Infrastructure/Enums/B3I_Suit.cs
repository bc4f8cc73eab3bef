namespace BM3Infrastructure.Enums;

public enum B3I_Suit
{
    /// <summary>
    /// Suit numbers match the Clubs to Spades values in B3I_Denomination.
    /// </summary>
    Invalid = -1,		// -1 This is an invalid suit
    NotSetOrDefault = 0,// 0 Not set or default value
    Clubs = 1,		// 1 Clubs
    Diamonds = 2,		// 2 Diamonds
    Hearts = 3,		// 3 Hearts
    Spades = 4		// 4 Spades
}
