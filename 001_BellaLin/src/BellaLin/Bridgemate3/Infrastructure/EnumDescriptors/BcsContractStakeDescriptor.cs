using BellaLin.Bridge.Net5.Interfaces;
using BellaLin.Framework.Net5.Extensions;
using BellaLin.Framework.Net5.SpecialTypes;

namespace BellaLin.Bridgemate3.Infrastructure.EnumDescriptors;

public class BcsContractStakeDescriptor : EnumDescriptor<ContractStake>
{
    protected static BcsContractStakeDescriptor? _instance;

    public static BcsContractStakeDescriptor Instance => _instance ??= new BcsContractStakeDescriptor();

    /// <summary>
    /// This constructor is public, unlike the other descriptors here, so callers can build more
    /// instances besides Instance.
    /// </summary>
    public BcsContractStakeDescriptor()
    {
    }

    protected override void FillDescriptions()
    {
        // NotSet and Normal both give an empty text, so an undoubled contract adds nothing after
        // the level and suit.
        ItemDictionary.AddOrUpdate(ContractStake.NotSet, "");
        ItemDictionary.AddOrUpdate(ContractStake.Normal, "");
        ItemDictionary.AddOrUpdate(ContractStake.Doubled, "x");
        ItemDictionary.AddOrUpdate(ContractStake.Redoubled, "xx");
    }
}
