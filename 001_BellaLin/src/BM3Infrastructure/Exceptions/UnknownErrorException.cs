/*
 * Exception whose message and CallerMemberName property both carry the member name passed to its
 * constructor.
 */
using System;

namespace BM3Infrastructure.Exceptions;

public class UnknownErrorException : Exception
{
    public UnknownErrorException(string callerMemberName)
        : base($"Unknown exception in {callerMemberName}")
    {
        CallerMemberName = callerMemberName;
    }

    public string CallerMemberName { get; private set; }
}
