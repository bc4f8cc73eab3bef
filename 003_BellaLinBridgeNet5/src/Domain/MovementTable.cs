/*
 * Indexes one table's seatings by round number, answering with an empty seating for rounds that
 * have none. Seatings are filtered by table number alone, so seatings from different sections that
 * share this table number and round count as duplicates and make the constructor throw.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using BellaLin.Framework.Net5.Extensions;

namespace BellaLin.Bridge.Net5.Domain
{
    /// <summary>
    /// Represents a specific table within a collection of seating - seating information for a particular table
    /// </summary>
    public class MovementTable
    {
        private readonly Dictionary<int, Seating> _rounds;
        private readonly int _tableNumber;

        public MovementTable(int tableNumber, IEnumerable<Seating> seatings)
        {
            _tableNumber = tableNumber;

            var seatingList = seatings.Where(seating => seating.Table == tableNumber).ToList();

            // The check runs before ToDictionary, so a repeated round raises this message rather
            // than the dictionary's own duplicate-key error.
            if (!seatingList.Select(seating => seating.Round).AllValuesAreDifferent())
            {
                throw new ArgumentException("Seatings collection contains more than one seating per round.");
            }

            _rounds = seatingList.ToDictionary(seating => seating.Round, seating => seating);
        }

        public Seating this[int roundNumber]
        {
            // A missing round does not throw; it returns Seating.EmptySeating built from this
            // table number and the requested round.
            get { return _rounds.ContainsKey(roundNumber) ? _rounds[roundNumber] : Seating.EmptySeating(TableNumber, roundNumber); }
        }

        public int TableNumber
        {
            get { return _tableNumber; }
        }
    }
}
