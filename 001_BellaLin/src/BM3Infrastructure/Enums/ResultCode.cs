namespace BM3Infrastructure.Enums;

/// <summary>
/// Numbers are shown in the comments; keep them stable.
/// </summary>
public enum ResultCode
{
    NotSetOrDefault = 0, //  0 NotSetOrDefault
    NotConnected = 1, //  1 CommandList not connected
    NotInitialized = 2, //  2 CommandList not initialized
    NotUpdated = 3, //  3 Not updated
    Enqueued = 4, //  4 Enqueued for output
    Executed = 5, //  5 Command successfully executed
    ServerError = 6, //  6 Server error
    ExternalError = 7, //  7 External (error)
    EntryDoesNotExist = 8, //  8 Entry does not exist
    NonConsecutiveUpdate = 9, //  9 Non consecutive update
    TimeOut = 10, // 10 Time out
    NotImplemented = 11, // 11 Feature Not Implemented
    NotExecuted = 12, // 12 Not executed
    EntryAlreadyPresent = 13, // 13 Entry already present
    NotAuthorized = 14, // 14 Not authorized
    OK = Executed,
    NoConnection = NotConnected,
    NotSupported = NotImplemented,
    ResultError = ExternalError,
}
