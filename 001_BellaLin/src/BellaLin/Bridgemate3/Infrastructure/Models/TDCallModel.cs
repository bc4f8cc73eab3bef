/*
 * Models one TD call from a table, built from section letters and table number, from an event
 * queue item or from a transfer object. Each source sets section, table, round, time and status.
 * The key is the tuple of section, table and round. Time is stored as Unix seconds and shown as
 * hours and minutes.
 */
using System;
using BellaLin.Bridgemate3.Infrastructure.Models.EventQueue;
using BellaLin.Framework.Net5.SpecialTypes;

using BellaLin.Bridgemate.DataConnectorClasses.SharedDTO;

namespace BellaLin.Bridgemate3.Infrastructure.Models
{
    using System;
    using BM3Infrastructure.Enums;

    public class TDCallModel : Model
    {
        private int _id;
        private TDCallStatus _status;
        private string _sectionLetterId;
        private int _tableNumberId;
        private B3I_Direction _direction;
        private bool _connected = false;

        private int _roundId;
        /// <summary>
        /// Marks an unknown round; the first constructor uses it when no round number is passed.
        /// </summary>
        public const int UnknownRound = -1;

        private long _timestamp;

        public TDCallModel(string sectionLetters, int tableNumber, int roundNumber = UnknownRound)
        {
            this.SectionLetterId = sectionLetters;
            this.TableNumberId = tableNumber;
            this.RoundId = roundNumber;
            // The call time is the current local time, kept in whole seconds.
            this.Timestamp = UnixDateTime.ToUnixTimeSeconds(DateTime.Now);
        }

        public TDCallModel()
        {
        }

        public TDCallModel(CallTDEventQueueItem item)
        {
            if (item == null) throw new ArgumentNullException(nameof(item));

            this.SectionLetterId = item.SectionLetters;
            this.TableNumberId = item.TableNumber;
            this.Direction = item.BridgemateDirection;
            this.RoundId = item.RoundNumber;
            this.Timestamp = UnixDateTime.ToUnixTimeSeconds(item.TimeStamp);
            this.Status = item.TDCallStatus;
        }

        public TDCallModel(TdCallDTO dto)
        {
            if (dto == null) throw new ArgumentNullException(nameof(dto));

            this.SectionLetterId = dto.SectionLetters;
            this.TableNumberId = dto.TableNumber;
            // Direction is set to North here rather than read from the transfer object.
            this.Direction = B3I_Direction.North;
            this.RoundId = dto.RoundNumber;

            var now = DateTime.Now;
            // Only hour and minute come from the object; the date is today's local date and
            // seconds are zero, so 14:05 becomes today at 14:05:00.
            var timestamp = new DateTimeOffset(new DateTime(now.Year, now.Month, now.Day, dto.Hour, dto.Minute, 0));            
            this.Timestamp = UnixDateTime.ToUnixTimeSeconds(timestamp);

            this.Status = (TDCallStatus)dto.Status;
        }

        /// <summary>
        /// Two calls from the same section, table and round give equal keys, whatever their status
        /// or time.
        /// </summary>
        public override object Key => (this.SectionLetterId, this.TableNumberId, this.RoundId);

        public int Id { get => _id; set => _id = value; }
        public TDCallStatus Status { get => _status; set => _status = value; }
        public string SectionLetterId { get => _sectionLetterId; set => _sectionLetterId = value; }
        public int TableNumberId { get => _tableNumberId; set => _tableNumberId = value; }
        public B3I_Direction Direction { get => _direction; set => _direction = value; }
        public bool Connected { get => _connected; set => _connected = value; }

        public int RoundId { get => _roundId; set => _roundId = value; }
        public long Timestamp { get => _timestamp; set => _timestamp = value; }
        /// <summary>
        /// Converts the stored seconds back and formats them as 24-hour hours and minutes, such as
        /// 14:05.
        /// </summary>
        public string Time => UnixDateTime.FromUnixTimeSeconds(this.Timestamp).ToString("HH:mm");
        /// <summary>
        /// Section letters followed directly by the table number, so section A table 3 gives A3.
        /// </summary>
        public string TableLabel => $"{SectionLetterId}{TableNumberId}";
    }
}
