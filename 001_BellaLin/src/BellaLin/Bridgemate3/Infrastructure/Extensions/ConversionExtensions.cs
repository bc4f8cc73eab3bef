/*
 * Converts between the server-type enum and B3I_Source, and flips a scoring side. ToSource throws
 * on an unlisted server type, but ToServerType falls back to NotSet, so unlisted sources silently
 * become NotSet.
 */
using System;
using BellaLin.Bridgemate3.Infrastructure;
using BellaLin.Bridgemate3.Infrastructure.ValueTypes;
using BM3Infrastructure.Enums;
using ServerType = BellaLin.Bridgemate3.Infrastructure.ValueTypes.ServerInfo.BridgemateServerType;

namespace BellaLin.Bridgemate3.Infrastructure.Extensions
{
    public static class ConversionExtensions
    {
        public static B3I_Source ToSource(this ServerType servertype)
        {
            switch (servertype)
            {
                case ServerType.BM2:
                    return B3I_Source.BM2;
                case ServerType.BM3:
                    return B3I_Source.BM3;
                case ServerType.App:
                    return B3I_Source.App;
                case ServerType.NotSet:
                    return B3I_Source.NotSet;
                case ServerType.Mock:
                    return B3I_Source.Mock;
            }
            // Reached only for values outside the five cases, such as an integer cast to the enum.
            throw new ArgumentOutOfRangeException(nameof(servertype));
        }
        public static B3I_ScoringSide Opposite(this B3I_ScoringSide scoringSide)
        {
            switch (scoringSide)
            {
                case B3I_ScoringSide.NorthSouth: return B3I_ScoringSide.EastWest;
                case B3I_ScoringSide.EastWest: return B3I_ScoringSide.NorthSouth;
                // Any other side, including NotSetOrDefault, yields NotSetOrDefault, so Opposite
                // twice restores only NorthSouth and EastWest.
                default: return B3I_ScoringSide.NotSetOrDefault;
            }
        }
        public static ServerType ToServerType(this B3I_Source source)
        {
            switch (source)
            {
                case B3I_Source.BM2: return ServerType.BM2;
                case B3I_Source.BM3: return ServerType.BM3;
                case B3I_Source.App: return ServerType.App;
                case B3I_Source.Mock: return ServerType.Mock;
                // Unlike ToSource, nothing throws here; B3I_Source.NotSet and any unlisted value
                // both land on NotSet.
                default: return ServerType.NotSet;

            }
        }
    }
}
