/*
 * Mutable struct that pairs a pair number with its B3I_ScoringSide value.
 */
using BM3Infrastructure.Enums;

namespace BellaLin.Bridgemate3.Infrastructure.ValueTypes
{
    public struct PairNumber
    {
        public int Number;

        public B3I_ScoringSide ScoringSide;
    }
}
