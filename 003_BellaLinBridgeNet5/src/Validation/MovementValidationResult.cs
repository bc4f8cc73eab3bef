/*
 * A movement validation result that adds optional numeric context (count, contestants, round,
 * table, boardgroup) to the message and error code kept by the base class. The two constructors
 * differ only in whether property names go to the base. Both store the context through the
 * property setters.
 */
using System.Collections.Generic;
using BellaLin.Framework.Net5.Validation;

namespace BellaLin.Bridge.Net5.Validation
{
	public class MovementValidationResult : ClassValidationResult<MovementValidationError>
	{
		/// <summary>
		/// Each context value is nullable, and the constructors default it to null when no value is
		/// supplied.
		/// </summary>
		private int? _count;
		public int? Count
		{
			get => _count;
            set
			{
				// Object.Equals on two nullable ints compares their values and treats two nulls as
				// equal, so the field is written only when the value changes. The same pattern is
				// repeated in every setter below.
				if (!Equals(value, _count))
				{
					_count = value;
				}

			}
		}

		private int? _contestant;
		public int? Contestant
		{
			get => _contestant;
            set
			{
				if (!Equals(value, _contestant))
				{
					_contestant = value;
				}

			}
		}

		private int? _contestant1;
		public int? Contestant1
		{
			get => _contestant1;
            set
			{
				if (!Equals(value, _contestant1))
				{
					_contestant1 = value;
				}

			}
		}

		private int? _contestant2;
		public int? Contestant2
		{
			get => _contestant2;
            set
			{
				if (!Equals(value, _contestant2))
				{
					_contestant2 = value;
				}

			}
		}

		private int? _round;
		public int? Round
		{
			get => _round;
            set
			{
				if (!Equals(value, _round))
				{
					_round = value;
				}

			}
		}

		private int? _table;
		public int? Table
		{
			get => _table;
            set
			{
				if (!Equals(value, _table))
				{
					_table = value;
				}

			}
		}

		private int? _boardgroup;
		public int? Boardgroup
		{
			get => _boardgroup;
            set
			{
				if (!Equals(value, _boardgroup))
				{
					_boardgroup = value;
				}

			}
		}
        
		/// <summary>
		/// The parameter names differ from the properties: contestantNumber sets Contestant,
		/// roundNumber sets Round, tableNumber sets Table, and boardgroupNumber sets Boardgroup.
		/// </summary>
		public MovementValidationResult(string errorMessage, MovementValidationError validationError, int? count = null, int? contestantNumber = null, 
		int? contestant1 = null, int? contestant2 = null, int? roundNumber = null, int? tableNumber = null, int? boardgroupNumber = null) 
			: base(errorMessage, validationError)
		{
			Count = count;
			Contestant = contestantNumber;
			Contestant1 = contestant1;
			Contestant2 = contestant2;
			Round = roundNumber;
			Table = tableNumber;
			Boardgroup = boardgroupNumber;
		}

		/// <summary>
		/// Same as the first constructor, except that the property names linked to the error are
		/// passed to the base along with the message and error code.
		/// </summary>
		public MovementValidationResult(string errorMessage, IEnumerable<string> propertyNames, MovementValidationError validationError, int? count = null, int? contestant = null, 
		int? contestant1 = null, int? contestant2 = null, int? round = null, int? table = null, int? boardgroup = null)
			: base(errorMessage, propertyNames, validationError)
		{
			Count = count;
			Contestant = contestant;
			Contestant1 = contestant1;
			Contestant2 = contestant2;
			Round = round;
			Table = table;
			Boardgroup = boardgroup;
        }
    }
}
