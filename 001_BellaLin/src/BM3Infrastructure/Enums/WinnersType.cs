/*
 * Number of winners: one or two, with zero as unset.
 */
namespace BM3Infrastructure.Enums;

public enum WinnersType
{
    NotSetOrDefault = 0,
    One = 1,
    Two = 2
}
