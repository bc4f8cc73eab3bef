namespace BM3Infrastructure.Enums;

public enum CommunicationResult
{
    /// <summary>
    /// Zero means no outcome recorded yet, which is distinct from Success.
    /// </summary>
    DefaultOrNotSet = 0,
    Success = 1,
    NoConnection = 2,
    Failed = 3,
    UnknownError = 4,
    NotSupported = 5,
    ValidationFailed = 6
}
