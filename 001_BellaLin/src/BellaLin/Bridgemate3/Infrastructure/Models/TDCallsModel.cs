using BellaLin.Bridgemate3.Infrastructure.Models.EventQueue;
using BellaLin.Framework.Net5.SpecialTypes;
using BM3Infrastructure.Enums;
using System;

namespace BellaLin.Bridgemate3.Infrastructure.Models
{
    /// <summary>
    /// Model for TDCalls received from a Bridgemate.
    /// </summary>
    /// <seealso cref="Model" />
    public class TDCallsModel : Model
    {
        /// <summary>
        /// Unknown round is a special case indicating no round is specified
        /// </summary>
        public const int UnknownRound = -1;
        private string _sectionLetterId;
        private int _tableNumberId;
        private B3I_Direction _direction;
        private bool _connected;
        private int _roundId;
        private long _timestamp;

        /// <summary>
        /// Initializes a new instance of the <see cref="TDCallsModel" /> class.
        /// </summary>
        /// <param name="sectionLetters">The section letter of the table.</param>
        /// <param name="tableNumber">The table number.</param>
        /// <param name="roundNumber">The round number.</param>
        public TDCallsModel(string sectionLetters, int tableNumber, int roundNumber = UnknownRound)
        {
            // A call made without a round gets UnknownRound, so it keys apart from every real
            // round at the same table.
            SectionLetterId = sectionLetters;
            TableNumberId = tableNumber;
            RoundId = roundNumber;
            // The call time is taken when the model is built, from the local clock, and stored as
            // whole seconds.
            Timestamp = UnixDateTime.ToUnixTimeSeconds(DateTime.Now);
        }
        /// <summary>
        /// Initializes a new instance of the <see cref="TDCallsModel"/> class.
        /// </summary>
        public TDCallsModel() { }

        /// <summary>
        /// Initializes a new instance of the <see cref="TDCallsModel"/> class.
        /// </summary>
        /// <param name="item">
        /// Message from queue
        /// </param>
        public TDCallsModel(CallTDEventQueueItem item)
        {
            if (item == null)
            {
                throw new ArgumentNullException(nameof(item));
            }

            SectionLetterId = item.SectionLetters;
            TableNumberId = item.TableNumber;
            // The round comes from the item as given, so it may still be UnknownRound.
            RoundId = item.RoundNumber;
            // The queue item's own time stamp is used, so the call keeps the time it was raised
            // rather than the time it was dequeued.
            Timestamp = UnixDateTime.ToUnixTimeSeconds(item.TimeStamp);
        }

        /// <summary>
        /// Gets the key that is used for the Records Host.
        /// </summary>
        /// <value>
        /// The key.
        /// </value>
        public override object Key => (SectionLetterId, TableNumberId, RoundId);

        /// <summary>
        /// Gets the section letter identifier.
        /// </summary>
        /// <value>
        /// The section letter identifier.
        /// </value>
        public string SectionLetterId
        {
            get { return _sectionLetterId; }
            set { _sectionLetterId = value; }
        }

        /// <summary>
        /// Gets the table number identifier.
        /// </summary>
        /// <value>
        /// The table number identifier.
        /// </value>
        public int TableNumberId
        {
            get { return _tableNumberId; }
            set { _tableNumberId = value; }
        }

        /// <summary>
        /// Gets or sets the direction.
        /// </summary>
        /// <value>
        /// The direction.
        /// </value>
        public B3I_Direction Direction
        {
            get { return _direction; }
            set { _direction = value; }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the client is connected.
        /// </summary>
        /// <value>
        /// <c>true</c> if connected; otherwise, <c>false</c>.
        /// </value>
        public bool Connected
        {
            get { return _connected; }
            set { _connected = value; }
        }

        /// <summary>
        /// Gets the round identifier.
        /// </summary>
        /// <value>
        /// The round identifier.
        /// </value>
        public int RoundId
        {
            get { return _roundId; }
            set { _roundId = value; }
        }

        /// <summary>
        /// Gets the time.
        /// </summary>
        /// <value>
        /// The time.
        /// </value>
        public long Timestamp
        {
            get { return _timestamp; }
            set { _timestamp = value; }
        }

        /// <summary>
        /// Formats whole seconds as 24-hour "HH:mm", so the date and seconds are dropped; a
        /// Timestamp of 3725 seconds after the epoch reads "01:02" only if FromUnixTimeSeconds
        /// gives no local offset.
        /// </summary>
        public string Time { get => UnixDateTime.FromUnixTimeSeconds(Timestamp).ToString("HH:mm"); }
        /// <summary>
        /// Section and table are joined with no separator, so section "A" with table 12 gives
        /// "A12"; a null section gives just the number.
        /// </summary>
        public string TableLabel { get => $"{this.SectionLetterId}{this.TableNumberId}"; }
    }
}
