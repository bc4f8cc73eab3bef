/*
 * Holds one terminal's settings as string key/value pairs, tagged with the same section, table and
 * direction key that BridgemateModel uses. NumberOfSettings returns an explicitly assigned count
 * if there is one, and otherwise the number of dictionary entries.
 */
using System;
using System.Collections.Generic;
using BM3Infrastructure.Enums;

namespace BellaLin.Bridgemate3.Infrastructure.Models
{
    public class BridgemateSettingsModel : Model
    {
        #region Constructors

        public BridgemateSettingsModel() => Settings = [];

        /// <summary>
        /// The call to this() first creates an empty dictionary, which is then replaced by the
        /// given one. A null dictionary throws ArgumentNullException before any key part is set.
        /// </summary>
        public BridgemateSettingsModel(
            string sectionLetter, int tableNumber,
            B3I_Direction direction,
            Dictionary<string, string> settings)
            : this()
        {
            Settings = settings ?? 
                throw new ArgumentNullException(nameof(settings));

            SectionLetterId = sectionLetter;
            TableNumberId = tableNumber;
            Direction = direction;
        }

        #endregion

        #region Properties

        /// <summary>
        /// The tuple has the same shape as BridgemateModel's Key, and BridgemateModel's key setters
        /// keep the two in step.
        /// </summary>
        public override object Key => (SectionLetterId, TableNumberId, Direction);
        public string SectionLetterId { get; set; }
        public int TableNumberId { get; set; }
        private B3I_Direction direction;

        public B3I_Direction Direction
        {
            get => direction;
            set => direction = value;
        }
        private int? _numberOfSettings;

        public int NumberOfSettings
        {
            // An assigned count takes precedence over the actual entries. For example, after
            // assigning 5 to a dictionary with 3 entries, reading gives 5. The value reverts to
            // the live count only if the backing field is null, and this setter cannot store null.
            get => _numberOfSettings ?? Settings.Count;
            set => _numberOfSettings = value;
        }

        public Dictionary<string, string> Settings { get; set; }

        #endregion
    }
}
