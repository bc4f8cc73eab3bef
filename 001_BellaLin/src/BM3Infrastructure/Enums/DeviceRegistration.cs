/*
 * Device registration requests and result flags, and server endpoint choices.
 */
using System;

namespace BM3Infrastructure.Enums;

public enum DeviceRegistrationOption
{
    Register = 0,
    Unregister = 1,
    Inquiry = 2,
    Inquire = Inquiry
}

[Flags]
public enum DeviceRegistrationResult
{
    NotRegistered = 0,
    Registered    = 1,
    Reserved1     = 2,
    Reserved2     = 4,
    Reserved3     = 8,
    Reserved4     = 16,
    Reserved5     = 32,
    Error         = 64,
    Busy          = 128,
    /// <summary>
    /// ReservedMask is 1 | 64 | 128 = 193, covering Registered, Error and Busy rather than the
    /// Reserved bits.
    /// </summary>
    ReservedMask  = Registered | Error | Busy,
    Success       = Registered,
    SuccessRegistration = Registered,
    /// <summary>
    /// SuccessUnregistration is zero, and HasFlag with a zero argument is true for every value.
    /// </summary>
    SuccessUnregistration = NotRegistered,
    Fail          = Error,
}

public enum Endpoint
{
    NotSet = 0,
    Develop = 1,
    Test = 2,
    Production = 3,
    None = NotSet,
    Development = Develop
}
