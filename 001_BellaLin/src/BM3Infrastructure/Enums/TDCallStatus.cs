/*
 * Stages of a TD call: launched, in progress, resolved or deferred.
 */
namespace BM3Infrastructure.Enums;

public enum TDCallStatus
{
    NotSet = 0,
    Launched = 1,
    InProgress = 2,
    Resolved = 3,
    Deferred = 4,
}
