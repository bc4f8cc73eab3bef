using System;
using System.Collections.Concurrent;
using System.Collections.Generic;

namespace BellaLin.Framework.Net5.SpecialTypes
{
    public class EnumDescriptionItem<TEnum>
    {
        public EnumDescriptionItem(TEnum value, string description)
        {
            Value = value;
            Description = description;
        }

        public TEnum Value { get; }
        public string Description { get; }
    }

    /// <summary>
    /// Base of the enum descriptors. A derived class fills Items or ItemDictionary in FillDescriptions,
    /// which the base constructor calls; entries in ItemDictionary win over Items.
    /// </summary>
    public abstract class EnumDescriptor<TEnum>
    {
        protected EnumDescriptor()
        {
            Initialize();
        }

        /// <summary>
        /// Refills the descriptions, e.g. so resource texts follow a changed culture.
        /// </summary>
        protected void Initialize()
        {
            Items.Clear();
            ItemDictionary.Clear();
            FillDescriptions();
            foreach (var item in Items)
            {
                ItemDictionary.TryAdd(item.Value, item.Description);
            }
        }

        protected List<EnumDescriptionItem<TEnum>> Items { get; } = new List<EnumDescriptionItem<TEnum>>();

        protected ConcurrentDictionary<TEnum, string> ItemDictionary { get; } = new ConcurrentDictionary<TEnum, string>();

        protected abstract void FillDescriptions();

        /// <summary>
        /// A value without a description gives the enum member's name.
        /// </summary>
        public string GetDescription(TEnum value) => GetDescription(value, value.ToString());

        public string GetDescription(TEnum value, string defaultText)
        {
            return ItemDictionary.TryGetValue(value, out var description) ? description : defaultText;
        }
    }
}
