/*
 * Enum forms of server variable keys and values; ToProtocolString turns them into strings.
 */
namespace BM3Infrastructure.Enums;

public enum ServerVariableKeys
{
    NotSet = 0,
    LogLevel = 1,
    TestFixedString = 2,
    TestString = 3, 
}

public enum ServerVariableValues
{
    NotSet = 0,
    Trace = 1,
    Info = 2,
}
