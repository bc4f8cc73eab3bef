/*
 * Device generation, whose values 2 and 3 match the model number.
 */
namespace BM3Infrastructure.Enums;

public enum BridgemateType
{
    NotSet = 0,
    Bridgemate2 = 2,
    Bridgemate3 = 3
}
