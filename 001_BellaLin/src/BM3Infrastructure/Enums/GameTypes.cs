namespace BM3Infrastructure.Enums;

public enum GameTypes
{
    /// <summary>
    /// Spaced by 10 between game types.
    /// </summary>
    NotSetOrDefault = 0,     //     0	Not set / default value
    Pairs = 10,              //    10	Pairs
    Indvidual = 20,              //    20	Individual
	Teams						= 30,	//	30	Teams
}
