/*
 * Timer state per table, with a list type for it. Each state holds section, table and round, the
 * running and break flags, and the remaining seconds. Equality and hashing use only the
 * section-and-table key, so two states for the same table are equal whatever their timer values.
 */
using BellaLin.Framework.Net5.Extensions;

namespace BellaLin.Bridgemate3.Infrastructure.Models
{
    public class TimerStateListModel : ModelList<TimerStateModel>
    {
        public TimerStateListModel()
            : base()
        { }

        public TimerStateListModel(IEnumerable<TimerStateModel> timerStates) : base(timerStates) { }
    }
    public class TimerStateModel : Model, IEquatable<TimerStateModel>
    {
        public TimerStateModel() : base()
        { }

        /// <summary>
        /// A value tuple, so states with the same section and table have equal keys and hash codes.
        /// </summary>
        public override object Key => (SectionLetterId, TableNumberId);

        private string _sectionLetterId;
        public string SectionLetterId
        {
            get => _sectionLetterId;
            set => _sectionLetterId = value;
        }
        private int? _tableNumberId;
        public int? TableNumberId
        {
            get => _tableNumberId;
            set => _tableNumberId = value;
        }
        private int? _roundId;
        public int? RoundId
        {
            get => _roundId;
            set => _roundId = value;
        }
        public bool? Running { get; set; }
        public bool? Break { get; set; }
        public int? RemainingTime { get; set; }
        /// <summary>
        /// Converts the remaining seconds through ToInteger and a TimeSpan. For 3725 seconds the
        /// three getters give 1, 2 and 5. Hours drops whole days, so 90000 seconds gives 1.
        /// </summary>
        public int GetRemainingHours()
        {
            return TimeSpan.FromSeconds(RemainingTime.ToInteger()).Hours;
        }
        public int GetRemainingMinutes()
        {
            return TimeSpan.FromSeconds(RemainingTime.ToInteger()).Minutes;
        }
        public int GetRemainingSeconds()
        {
            return TimeSpan.FromSeconds(RemainingTime.ToInteger()).Seconds;
        }
        public override string ToString()
        {
            return $"Table:'{SectionLetterId}{TableNumberId}', " +
                   $"Round:'{RoundId}', " +
                   $"Remaining:'{RemainingTime}' ," +
                   $"Running:'{Running}' ," +
                   $"Break:'{Break}'";
        }

        /// <summary>
        /// Hashing and equality follow Key, so a state stays findable in a hash set only while its
        /// section and table are unchanged.
        /// </summary>
        public override int GetHashCode()
        {
            return Key.GetHashCode();
        }

        public bool Equals(TimerStateModel? other)
        {
            if (other == null) return false;

            return Key.Equals(other.Key);
        }

        public override bool Equals(object? obj)
        {
            // Null and objects that are not timer states are never equal to this one.
            return (obj is TimerStateModel other) && Equals(other);
        }

    }
}
