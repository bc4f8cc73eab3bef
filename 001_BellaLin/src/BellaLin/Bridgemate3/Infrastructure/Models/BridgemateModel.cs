/*
 * Holds the state of one terminal, including battery level, connection and lock flags, mode,
 * server type, TD calls and its settings. Its identity is the tuple of section letter, table
 * number and direction, and equality and hashing use only that tuple. The setter of each key part
 * also copies the value into Settings, so the settings object carries the same key as its owner.
 * Both constructors create Settings and an empty TDCalls list first, because the key setters write
 * through Settings.
 */
using System;
using System.Collections.Generic;
using System.Text.Json.Serialization;
using static BellaLin.Bridgemate3.Infrastructure.ValueTypes.ServerInfo;
using BM3Infrastructure.Enums;

namespace BellaLin.Bridgemate3.Infrastructure.Models
{
    public class BridgemateModel : Model, IEquatable<BridgemateModel>
    {
        #region Constructors

        /// <summary>
        /// This constructor is used by System.Text.Json. It creates Settings before any property is
        /// assigned from JSON, because the key setters write into it.
        /// </summary>
        [JsonConstructor]
        private BridgemateModel()
        {
            Settings = new BridgemateSettingsModel();
            TDCalls = [];
        }

        /// <summary>
        /// Only KeepAlive and Mode are set here. The key parts stay at null, 0 and the default
        /// direction until the caller assigns them.
        /// </summary>
        public BridgemateModel(ConnectionMode connectionMode, bool keepAlive)
        {
            Settings = new BridgemateSettingsModel();
            TDCalls = [];

            KeepAlive = keepAlive;
            Mode = connectionMode;
        }

        #endregion

        #region Properties

        /// <summary>
        /// ValueTuple compares element by element, so two models with the same key, for example
        /// ("A", 3, North), are equal regardless of battery, mode or other state.
        /// </summary>
        public override object Key => (SectionLetterId, TableNumberId, Direction);

        private string _sectionLetterId;

        public string SectionLetterId
        {
            get => _sectionLetterId;
            // The value is copied into the current Settings object only. If Settings is later
            // replaced, the new object keeps its own key until this setter runs again. The same
            // applies to the other two key parts.
            set
            {
                _sectionLetterId = value;
                Settings.SectionLetterId = SectionLetterId;
            }
        }

        private int _tableNumberId;

        public int TableNumberId
        {
            get => _tableNumberId;
            set
            {
                _tableNumberId = value;
                Settings.TableNumberId = TableNumberId;
            }
        }

        private B3I_Direction _direction;

        public B3I_Direction Direction
        {
            get => _direction;
            set
            {
                _direction = value;
                Settings.Direction = Direction;
            }
        }

        private string _mac;

        public string Mac
        {
            get => _mac;
            set => _mac = value;
        }

        public bool KeepAlive { get; set; }

        /// <summary>
        /// Unknown and None are aliases of NotSet, so all three compare equal and the Mode getter
        /// reports each of them as Online.
        /// </summary>
        public enum ConnectionMode
        {
            NotSet,
            Online,
            Offline,
            Unknown = NotSet,
            None = NotSet
        }

        private ConnectionMode _mode;

        public ConnectionMode Mode
        {
            // An unset mode reads as Online, so setting Unknown and reading it back gives Online.
            // Only Offline is reported as Offline.
            get =>
                (_mode == ConnectionMode.NotSet)
                    ? ConnectionMode.Online
                    : _mode;
            set => _mode = value;
        }

        private byte _batteryLevel;

        public byte BatteryLevel
        {
            get => _batteryLevel;
            set => _batteryLevel = value;
        }

        private bool _connectedState;

        public bool ConnectedState
        {
            get => _connectedState;
            set => _connectedState = value;
        }

        private bool _lockedState;

        public bool LockedState
        {
            get => _lockedState;
            set => _lockedState = value;
        }

        public BridgemateSettingsModel Settings { get; set; }

        public BridgemateServerType ServerType { get; set; }

        public List<TDCallModel> TDCalls { get; set; }

        #endregion

        /// <summary>
        /// The hash comes from the mutable key. Changing the section, table or direction while the
        /// model is in a hash-based collection leaves it filed under its old hash.
        /// </summary>
        public override int GetHashCode() => Key.GetHashCode();

        /// <summary>
        /// The section letter is compared with the default string equality, so "a" and "A" make
        /// different keys.
        /// </summary>
        public bool Equals(BridgemateModel other)
        {
            if (other is null)
            {
                return false;
            }

            return Key.Equals(other.Key);
        }

        /// <summary>
        /// Any object that is not a BridgemateModel, null included, is unequal. Otherwise this
        /// defers to the typed Equals.
        /// </summary>
        public override bool Equals(object obj) => obj is BridgemateModel b && Equals(b);
    }
}
