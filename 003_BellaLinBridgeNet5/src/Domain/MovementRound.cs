using System;
using System.Collections.Generic;
using System.Linq;
using BellaLin.Framework.Net5.Extensions;
using BellaLin.Framework.Net5.SpecialTypes;

namespace BellaLin.Bridge.Net5.Domain
{
    /// <summary>
    /// Seatings of a single round, keyed by section and table.
    /// </summary>
    public class MovementRound
    {
        #region Properties

        private readonly Dictionary<CompositeKey, Seating> _tables;

        private readonly int _roundNumber;

        #endregion // Properties

        #region Methods
        /// <summary>
        /// Gets the Seatings
        /// </summary>
        public List<Seating> _seatings { get; set; }
        /// <summary>
        /// Initializes a new instance of the <see cref="MovementRound" /> class.
        /// </summary>
        /// <param name="roundNumber">The round number.</param>
        /// <param name="seatings">The seatings.</param>
        /// <exception cref="System.ArgumentException">Seatings collection contains more than one seating per table.</exception>
        public MovementRound(int roundNumber, IEnumerable<Seating> seatings)
        {
            _roundNumber = roundNumber;

            // Seatings for other rounds are dropped without error.
            var seatingList = seatings.Where(seating => seating.Round == roundNumber).ToList();

            // Duplicate section and table pairs are rejected here with a clearer message than
            // ToDictionary would give.
            if (!seatingList.Select(seating => new CompositeKey(seating.Section, seating.Table)).AllValuesAreDifferent())
            {
                throw new ArgumentException("Seatings collection contains more than one seating per table.");
            }

            _tables = seatingList.ToDictionary(seating => new CompositeKey(seating.Section, seating.Table), seating => seating);
            _seatings = seatingList;
        }

        /// <summary>
        /// Gets the <see cref="Seating"/> at the specified table and section. If a seating is not found, then an empty seating is returned.
        /// </summary>
        public Seating this[int tableNumber, int sectionNumber]
        {
            get
            {
                // Arguments come table first, but the key is section first to match the
                // constructor.
                var key = new CompositeKey(sectionNumber, tableNumber);
                // A missing table gives a new empty seating built from table and round only, never
                // null.
                return _tables.ContainsKey(key) ? _tables[key] : Seating.EmptySeating(tableNumber, RoundNumber);
            }
        }

        public List<Seating> GetOrderedTables(int sectionNumber = 0)
        {
            // Section defaults to 0. This reads the settable _seatings list rather than _tables,
            // so a reassigned list changes this result but not the indexer.
            return _seatings.Where(seating => seating.Section == sectionNumber).OrderBy(seating => seating.Table).ToList();
        }

        #endregion // Methods

        public int RoundNumber
        {
            get { return _roundNumber; }
        }
    }
}
