/*
 * Timing relative to play; Open and NotSet share zero.
 */
namespace BM3Infrastructure.Enums;

public enum B3I_Moment
{
    NotSet = 0,
    BeforePlay = 10,
    DuringPlay = 20,
    AfterPlay = 30,
    Open = NotSet,
}
