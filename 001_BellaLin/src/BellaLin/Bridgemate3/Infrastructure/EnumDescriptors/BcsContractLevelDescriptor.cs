using BellaLin.Bridge.Net5.Interfaces;
using BellaLin.Framework.Net5.Extensions;
using BellaLin.Framework.Net5.SpecialTypes;

namespace BellaLin.Bridgemate3.Infrastructure.EnumDescriptors;

public class BcsContractLevelDescriptor : EnumDescriptor<ContractLevel>
{
    protected static BcsContractLevelDescriptor? _instance;

    public static BcsContractLevelDescriptor Instance => _instance ??= new BcsContractLevelDescriptor();

    private BcsContractLevelDescriptor()
    {
    }

    /// <summary>
    /// Entries go in through AddOrUpdate, so a value listed twice keeps its last text.
    /// </summary>
    protected override void FillDescriptions()
    {
        // ARB and AR both show as "ARB", so the text alone cannot tell these two levels apart when
        // read back.
        ItemDictionary.AddOrUpdate(ContractLevel.ARB, "ARB");
        ItemDictionary.AddOrUpdate(ContractLevel.AR, "ARB");
        ItemDictionary.AddOrUpdate(ContractLevel.V5, "5");
        ItemDictionary.AddOrUpdate(ContractLevel.V4, "4");
        ItemDictionary.AddOrUpdate(ContractLevel.N, "NG");
        ItemDictionary.AddOrUpdate(ContractLevel.NotSet, "");
        ItemDictionary.AddOrUpdate(ContractLevel.V1, "1");
        ItemDictionary.AddOrUpdate(ContractLevel.V_Pas, "PASS");
        ItemDictionary.AddOrUpdate(ContractLevel.V7, "7");
        ItemDictionary.AddOrUpdate(ContractLevel.V6, "6");
        ItemDictionary.AddOrUpdate(ContractLevel.V3, "3");
        ItemDictionary.AddOrUpdate(ContractLevel.V_Unknown, "?");
        ItemDictionary.AddOrUpdate(ContractLevel.V2, "2");
        ItemDictionary.AddOrUpdate(ContractLevel.Q, "???");
        ItemDictionary.AddOrUpdate(ContractLevel.G, "GEW");
        // V_NoData, V_NotSet and Unknown all show " - " with surrounding spaces, unlike NotSet,
        // which shows an empty text.
        ItemDictionary.AddOrUpdate(ContractLevel.V_NoData, " - ");
        ItemDictionary.AddOrUpdate(ContractLevel.V_NotSet, " - ");
        ItemDictionary.AddOrUpdate(ContractLevel.Unknown, " - ");
    }
}
