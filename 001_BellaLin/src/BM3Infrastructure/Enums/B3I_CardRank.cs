/*
 * Card ranks with Two through Ace numbered 2 to 14, so comparing values orders the ranks; value 1
 * has no name.
 */
namespace BM3Infrastructure.Enums;

public enum B3I_CardRank
{
    Invalid = -1,		// -1 Invalid rank
    NotSetOrDefault = 0,	//  0 Not set or default value
    Two = 2,			//  2
    Three,			    //  3
    Four,				//  4
    Five,				//  5
    Six,				//  6
    Seven,				//  7
    Eight,				//  8
    Nine,				//  9
    Ten,				// 10
    Jack,				// 11
    Queen,				// 12
    King,				// 13
    Ace,				// 14
}
