/*
 * Suspicion states; values 2 and 3 have no name.
 */
namespace BM3Infrastructure.Enums;

public enum SuspicionLevel
{
    None = 0,
    Suspected = 1,
    Allayed = 4,
    SuspicionAllayed = 5
}
