/*
 * Outcome codes for a communication call: ten real results after the zero default, plus many alias
 * names.
 */
namespace BM3Infrastructure.Enums;

public enum CommunicationResult
{
    DefaultOrNotSet = 0,
    Success = 1,
    NoConnection = 2,
    Failed = 3,
    UnknownError = 4,
    NotSupported = 5,
    ValidationFailed = 6,
    ServerErrorMessage = 7,
    UnknownResponse = 8,
    ReadWriteException = 9,
    AlreadyBusy = 10,

    // The other names the client and its callers use for the same outcomes.
    None = DefaultOrNotSet,
    /// <summary>
    /// Each alias shares its target's number, so Ok == Success holds, and ToString on such a value
    /// may return any one of the names that share it.
    /// </summary>
    Ok = Success,
    Successful = Success,
    SUCCESS = Success,
    Executed = Success,
    Error = Failed,
    Fault = Failed,
    CommunicationError = Failed,
    UnspecifiedError = UnknownError,
    NotYetImplemented = NotSupported,
    Invalid = ValidationFailed,
    InvalidParameters = ValidationFailed,
    BAD_PARAMETER = ValidationFailed,
    OutOfRange = ValidationFailed,
    LimitExceeded = ValidationFailed,
    ConversionError = ValidationFailed,
    ApiReplyValidationError = ValidationFailed,
    SpecificError = ServerErrorMessage,
    GeneralError = UnknownResponse,
    UnknownResult = UnknownResponse,
    ConnectionRejected = ReadWriteException
}
