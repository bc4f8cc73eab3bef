/*
 * Numbers differ from BridgemateType: Bridgemate3 is 2 here but 3 there, so a cast between the two
 * changes the name.
 */
namespace BM3Infrastructure.Enums;

public enum CommandSet
{
    NotSet = 0,
    Bridgemate2 = 1,
    Bridgemate3 = 2,
    App = 3,
    Multiple = 4,
    Mock = 5
}
