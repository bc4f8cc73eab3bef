/*
 * Maps each B3I_Source value to a display label, most of them taken from the resources. It uses
 * the same pattern as the other descriptors: a lazily created single Instance, a private
 * constructor, and a FillDescriptions override that enters one label per value into
 * ItemDictionary.
 */
using BellaLin.Framework.Net5.Extensions;
using BellaLin.Framework.Net5.SpecialTypes;
using BellaLin.Bridgemate3.Infrastructure.Properties;
using BM3Infrastructure.Enums;

namespace BellaLin.Bridgemate3.Infrastructure.EnumDescriptors
{
    public class B3I_SourceDescriptor : EnumDescriptor<B3I_Source>
    {
        protected static B3I_SourceDescriptor _instance;

        public static B3I_SourceDescriptor Instance
        {
            get
            {
                if (_instance == null)
                {
                    _instance = new B3I_SourceDescriptor();
                }

                return _instance;
            }
        }

        private B3I_SourceDescriptor() : base()
        {
        }

        protected override void FillDescriptions()
        {
            ItemDictionary.AddOrUpdate(B3I_Source.App, Resources.Source_App);
            ItemDictionary.AddOrUpdate(B3I_Source.BM2, Resources.Source_BM2);
            ItemDictionary.AddOrUpdate(B3I_Source.BM3, Resources.Source_BM3);
            ItemDictionary.AddOrUpdate(B3I_Source.Play, Resources.Source_Play);
            ItemDictionary.AddOrUpdate(B3I_Source.ScoringProgram, Resources.Source_Program);
            ItemDictionary.AddOrUpdate(B3I_Source.BCS, Resources.Source_BCS);
            // Mock and NotSet use fixed literals rather than resources, so their labels stay the
            // same in every resource language; an unset source shows as "?".
            ItemDictionary.AddOrUpdate(B3I_Source.Mock, "Mock");
            ItemDictionary.AddOrUpdate(B3I_Source.NotSet, "?");
        }
    }
}
