/*
 * Declares the base settings contract, which holds only a settable last-updated timestamp.
 */
using System;

namespace BellaLin.Bridgemate3.Infrastructure.Interfaces
{
    public interface IBridgemateSettings
    {
        System.DateTime LastUpdated { get; set; }
    }
}
