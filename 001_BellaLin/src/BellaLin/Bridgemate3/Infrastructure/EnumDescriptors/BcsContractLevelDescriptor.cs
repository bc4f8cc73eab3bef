/*
 * Maps each ContractLevel value to the short text used for it by filling the descriptor's item
 * dictionary with one entry per level, and hands out one shared object through Instance.
 */
using BellaLin.Bridge.Net5.Interfaces;
using BellaLin.Framework.Net5.Extensions;
using BellaLin.Framework.Net5.SpecialTypes;

namespace BellaLin.Bridgemate3.Infrastructure.EnumDescriptors;

public class BcsContractLevelDescriptor : EnumDescriptor<ContractLevel>
{
    protected static BcsContractLevelDescriptor? _instance;

    /// <summary>
    /// Created on first read and kept in _instance, so later reads reuse the same object and its
    /// filled texts.
    /// </summary>
    public static BcsContractLevelDescriptor Instance => _instance ??= new BcsContractLevelDescriptor();

    /// <summary>
    /// Private, so code outside the class gets the descriptor only through Instance.
    /// </summary>
    private BcsContractLevelDescriptor()
    {
    }

    protected override void FillDescriptions()
    {
        // AssignedMatchScore and Artificial both show as "ARB", so the text alone cannot tell these two levels apart when
        // read back.
        ItemDictionary.AddOrUpdate(ContractLevel.AssignedMatchScore, "ARB");
        ItemDictionary.AddOrUpdate(ContractLevel.Artificial, "ARB");
        // Plain levels map to their digit, so One through Seven read back as "1" to "7".
        ItemDictionary.AddOrUpdate(ContractLevel.Five, "5");
        ItemDictionary.AddOrUpdate(ContractLevel.Four, "4");
        ItemDictionary.AddOrUpdate(ContractLevel.NotPlayed, "NG");
        ItemDictionary.AddOrUpdate(ContractLevel.NotSet, "");
        ItemDictionary.AddOrUpdate(ContractLevel.One, "1");
        ItemDictionary.AddOrUpdate(ContractLevel.Pass, "PASS");
        ItemDictionary.AddOrUpdate(ContractLevel.Seven, "7");
        ItemDictionary.AddOrUpdate(ContractLevel.Six, "6");
        ItemDictionary.AddOrUpdate(ContractLevel.Three, "3");
        ItemDictionary.AddOrUpdate(ContractLevel.ToBePlayed, "?");
        ItemDictionary.AddOrUpdate(ContractLevel.Two, "2");
        // UnKnown uses "???", which differs from ToBePlayed's single "?", so these two levels stay
        // separate when read back.
        ItemDictionary.AddOrUpdate(ContractLevel.UnKnown, "???");
        ItemDictionary.AddOrUpdate(ContractLevel.Weighted, "GEW");
        // NoOpponent, AbsentPair and NotScheduled all show " - " with surrounding spaces, unlike NotSet,
        // which shows an empty text.
        ItemDictionary.AddOrUpdate(ContractLevel.NoOpponent, " - ");
        ItemDictionary.AddOrUpdate(ContractLevel.AbsentPair, " - ");
        ItemDictionary.AddOrUpdate(ContractLevel.NotScheduled, " - ");
    }
}
