/*
 * Maps six PlayerRegistrationStatus values to human-readable descriptions, held in the base
 * class's ItemDictionary and reached through one shared descriptor object.
 */
using BellaLin.Framework.Net5.Extensions;
using BellaLin.Framework.Net5.SpecialTypes;

namespace BellaLin.Bridgemate3.Infrastructure.Interfaces
{
    public class PlayerRegistrationDescriptor : EnumDescriptor<PlayerRegistrationStatus>
    {
        private static PlayerRegistrationDescriptor _instance;

        /// <summary>
        /// Creates the descriptor on the first call and returns that same object on every later
        /// call.
        /// </summary>
        public static PlayerRegistrationDescriptor Instance()
        {
            if (_instance == null)
            {
                _instance = new PlayerRegistrationDescriptor();
            }
            return _instance;
        }

        /// <summary>
        /// Fills ItemDictionary with the six description texts. When this runs is decided by the
        /// base class. AddOrUpdate keys each text by its status, so a status appears once even if
        /// the fill runs again.
        /// </summary>
        protected override void FillDescriptions()
        {
            ItemDictionary.AddOrUpdate(PlayerRegistrationStatus.RegisteredThroughDataWithNumber, "Registered with valid number.");
            ItemDictionary.AddOrUpdate(PlayerRegistrationStatus.RegisteredThroughDataWithoutNumber, "Registered without a number.");
            ItemDictionary.AddOrUpdate(PlayerRegistrationStatus.RegisteredByScoringProgram, "Registered by the scoring program.");
            ItemDictionary.AddOrUpdate(PlayerRegistrationStatus.RegisteredThroughNumber, "Registered by entering the number.");
            ItemDictionary.AddOrUpdate(PlayerRegistrationStatus.RegisteredWithUnknownNumber, "Unknown player number");
            ItemDictionary.AddOrUpdate(PlayerRegistrationStatus.Unregistered, "Not registered yet.");
        }
    }
}
