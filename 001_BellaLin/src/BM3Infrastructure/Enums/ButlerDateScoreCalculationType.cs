/*
 * Butler score correction choices, with zero meaning unset.
 */
namespace BM3Infrastructure.Enums;

public enum ButlerDateScoreCalculationType
{
    NotSet = 0,
    NoCorrrection = 1,
    OmitWeighted10Percent = 2,
    Weighted = 3
}
