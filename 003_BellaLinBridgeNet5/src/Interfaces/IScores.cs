/*
 * Declares a weighted point score that can be cloned, and two extensions that add either a decimal
 * fraction or a bridge contract.
 */
using BellaLin.Bridge.Net5.Domain;

namespace BellaLin.Bridge.Net5.Interfaces
{
    public interface IRelativeWeightedScore : IWeightedScore
    {
        decimal Fraction {get; set;}
    }

    public interface IWeightedScore
    {
        int PointScore { set; get; }


        int Weight {get; set;}

        /// <summary>
        /// The clone is typed as the base interface, so callers must cast it to reach Fraction or
        /// Contract.
        /// </summary>
        IWeightedScore Clone();
    }

    public interface IExtendedWeightedScore : IWeightedScore
    {
        BridgeContract Contract {get; set;}
    }
}
