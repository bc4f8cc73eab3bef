using BellaLin.Bridge.Net5.Interfaces;
using BellaLin.Bridgemate3.Infrastructure.Models.EventQueue;
using BellaLin.Framework.Net5.Extensions;
using BM3Infrastructure.Enums;
using System.Text.Json.Serialization;

namespace BellaLin.Bridgemate3.Infrastructure.Models
{
    /// <summary>
    /// Player seat assignment for conceptual Session. 
    /// </summary>
    public class ParticipationModel : Model
    {
        /// <summary>
        /// Prefix used to mark system-generated player numbers so they never collide with real
        /// (numeric, typically 1-3 digit) player numbers and remain hidden from all displays.
        /// A leading asterisk is illegal in BM3 player numbers, so it is a safe discriminator.
        /// </summary>
        public const string GeneratedNumberPrefix = PlayerNumberRules.GeneratedNumberPrefix;

        /// <summary>
        /// Backing field for <see cref="SectionLetterId"/>
        /// </summary>
        private string _sectionLetterId;
        /// <summary>
        /// Backing field for <see cref="TableNumberId"/>
        /// </summary>
        private int _tableNumberId;
        /// <summary>
        /// Backing field for <see cref="RoundId"/>
        /// </summary>
        private int _roundId;
        /// <summary>
        /// Backing field for <see cref="Moment"/>
        /// </summary>
        private B3I_Moment _moment;
        /// <summary>
        /// Backing field for <see cref="Position"/>
        /// </summary>
        private B3I_Direction _position;
        /// <summary>
        /// Backing field for <see cref="Player"/>
        /// </summary>
        private PlayerModel? _playerModel;

        /// <summary>
        /// Create a unique generated identifier for the supplied section/table/round/position combination
        /// </summary>
        /// <param name="sectionLetters">The section id</param>
        /// <param name="tableNumber">The table number</param>
        /// <param name="roundNumber">The round number</param>
        /// <param name="direction">The direction/position at the table</param>
        /// <returns>A generated player number string that begins with <see cref="GeneratedNumberPrefix"/></returns>
        public static string GeneratedNumber(string sectionLetters, int tableNumber, int roundNumber, B3I_Direction direction)
        {
            return PlayerNumberRules.GenerateForSeat(sectionLetters, tableNumber, roundNumber, direction);
        }

        /// <summary>
        /// Create a unique generated identifier for the supplied participation
        /// </summary>
        /// <param name="participation">The participation whose seat identifies the number</param>
        /// <returns>A generated player number string that begins with <see cref="GeneratedNumberPrefix"/></returns>
        public static string GeneratedNumber(ParticipationModel participation)
        {
            return GeneratedNumber(participation.SectionLetterId, participation.TableNumberId,
                participation.RoundId, participation.Position);
        }

        /// <summary>
        /// Default constructor for serialization purposes
        /// </summary>
        public ParticipationModel()
        {
            Player = new PlayerModel();
        }

        /// <summary>
        /// Create an object from the supplied <see cref="SetPlayerDataEventQueueItem"/>
        /// </summary>
        /// <param name="item"></param>
        public ParticipationModel(SetPlayerDataEventQueueItem item) : this(item.PlayerNumber, item.SectionLetters, item.TableNumber,
            item.RoundNumber, item.Position, item.Source, item.Moment, item.FirstName, item.LastName, "")
        {
        }

        /// <summary>
        /// Create an object from the supplied <see cref="SetPlayerNumberEventQueueItem"/>
        /// </summary>
        /// <param name="item"></param>
        public ParticipationModel(SetPlayerNumberEventQueueItem item) : this(item.PlayerNumber, item.SectionLetters, item.TableNumber, item.RoundNumber,
            item.Position, item.Source, item.Moment, "", "", "")
        {
        }

        /// <summary>
        /// Construct an Participation model
        /// </summary>
        /// <param name="playerNumber">The player's official number</param>
        /// <param name="sectionLetters">The section letters</param>
        /// <param name="tableNumber">The table number</param>
        /// <param name="roundNumber">The round number</param>
        /// <param name="position">The N/E/S/W position at the table</param>
        /// <param name="source">The source of the update</param>
        /// <param name="moment">When this update was received</param>
        /// <param name="firstName">The first name from the tag scan</param>
        /// <param name="lastName">The last name from the tag scan</param>
        /// <param name="countryCode">The country code (typically member organization abbreviation like ACBL)</param>
        public ParticipationModel(string playerNumber, string sectionLetters, int tableNumber, int roundNumber, B3I_Direction position,
                        B3I_Source source, B3I_Moment moment = B3I_Moment.DuringPlay, string firstName = "", string lastName = "",
                        string countryCode = "")
        {
            // The player must exist before the name and country setters below, because those
            // setters write straight through to Player.
            Player = new PlayerModel(playerNumber, source, default);
            // Only the section is checked for null here. The other string arguments go straight to
            // the player.
            SectionLetterId = sectionLetters ?? throw new ArgumentNullException(nameof(sectionLetters));
            TableNumberId = tableNumber;
            RoundId = roundNumber;
            Position = position;
            Moment = moment;
            Source = source;
            PlayerFirstName = firstName;
            PlayerLastName = lastName;
            PlayerCountryCode = countryCode;
        }

        /// <summary>
        /// Flag indicating that player details (e.g., name, country code) are known
        /// </summary>
        public bool IncludePlayerDetails
        {
            // Details count as known only when a last name is present. A first name or country
            // code alone does not count.
            get { return !PlayerLastName.IsNullOrEmpty(); }
        }

        /// <summary>
        /// The section id
        /// </summary>
        public string SectionLetterId
        {
            get => _sectionLetterId;
            set => _sectionLetterId = value;
        }

        /// <summary>
        /// The table number
        /// </summary>
        public int TableNumberId
        {
            get => _tableNumberId;
            set => _tableNumberId = value;
        }

        /// <summary>
        /// The round number
        /// </summary>
        public int RoundId
        {
            get => _roundId;
            set => _roundId = value;
        }

        /// <summary>
        /// The event queue moment at which the player made their action
        /// </summary>
        public B3I_Moment Moment
        {
            get => _moment;
            set => _moment = value;
        }

        /// <summary>
        /// The direction of the the player should be seated or the N/E/S/W position in a pair
        /// </summary>
        public B3I_Direction Position
        {
            get => _position;
            set => _position = value;
        }

        /// <summary>
        /// When <c>true</c>, this participation should be tracked as a combi-table (duplicate) seat
        /// </summary>
        public bool? IsCombiTableParticipation { get; set; }

        /// <summary>
        /// The source of the data (the queue) that drove this update
        /// </summary>
        public B3I_Source Source { get; set; }

        /// <summary>
        /// The scoring side represented by <see cref="Position"/>
        /// </summary>
        public B3I_ScoringSide ScoringSide
        {
            get
            {
                // Any direction other than the four compass points maps to NotSetOrDefault.
                if (Position == B3I_Direction.North || Position == B3I_Direction.South)
                {
                    return B3I_ScoringSide.NorthSouth;
                }
                else if (Position == B3I_Direction.East || Position == B3I_Direction.West)
                {
                    return B3I_ScoringSide.EastWest;
                }
                else
                {
                    return B3I_ScoringSide.NotSetOrDefault;
                }
            }
        }

        /// <summary>
        /// The <see cref="PlayerInPairDirection"/> of the player in the pair
        /// </summary>
        public PlayerInPairDirection PlayerInPairDirection
        {
            get
            {
                // North and East share the first slot in a pair, and South and West the second.
                // This matches the player slots in ParticipantModel.
                if (Position == B3I_Direction.North || Position == B3I_Direction.East)
                {
                    return PlayerInPairDirection.NorthOrEast;
                }
                else if (Position == B3I_Direction.South || Position == B3I_Direction.West)
                {
                    return PlayerInPairDirection.SouthOrWest;
                }
                else
                {
                    return PlayerInPairDirection.NotSet;
                }
            }
        }

        /// <summary>
        /// True when this seat carries a system-generated hold number (see <see cref="GeneratedNumber(string, int, int, B3I_Direction)"/>)
        /// rather than a real official player number.
        /// </summary>
        public bool HasGeneratedNumber
        {
            get { return PlayerNumberRules.IsSeatGenerated(PlayerNumberId); }
        }

        /// <summary>
        /// The player number
        /// </summary>
        public string PlayerNumberId
        {
            get { return Player?.PlayerNumberId ?? ""; }
            // Setting is unsafe when Player is null, for example after Player = null. The
            // constructors always create a player.
            set { Player!.PlayerNumberId = value; }
        }

        /// <summary>
        /// Resolves what should be shown for this seat: if a real player number has been scanned in place
        /// it is returned as-is; otherwise the synthetic placeholder for this seat is returned.
        /// </summary>
        public string GetPlayerNumber()
        {
            // A blank or whitespace real number falls back to the placeholder, so this never
            // returns an empty string.
            if (!(Player?.PlayerNumberId).IsNullOrWhiteSpace())
            {
                return PlayerNumberId;
            }
            // The placeholder is built from this seat's own fields, so the same seat always yields
            // the same placeholder.
            return GeneratedNumber(SectionLetterId, TableNumberId, RoundId, Position);
        }

        /// <summary>
        /// The player's first name
        /// </summary>
        public string PlayerFirstName
        {
            get { return Player?.FirstName ?? string.Empty; }
            set { Player!.FirstName = value; }
        }

        /// <summary>
        /// The player's last name as read from the tags.  Realistically this is the surname.
        /// </summary>
        public string PlayerLastName
        {
            get { return Player?.LastName ?? string.Empty; }
            set { Player!.LastName = value; }
        }

        /// <summary>
        /// Get the composite name of the Participation in a way that is almost syntactically safe
        /// </summary>
        public string? CompositeName
        {
            get { return new[] { PlayerFirstName, PlayerLastName }.Concatenate(" "); }
        }

        /// <summary>
        /// If player names are supplied in just one string representation, use this method to separate them into
        /// first and last names.
        /// </summary>
        /// <param name="compositeName">Incident-supplied player name for a Participation</param>
        public void AssignFirstAndLastNames (string compositeName)
        {
            if (Player == null)
            {
                return;
            }
            Player.AssignFirstAndLastNames (compositeName);
        }

        /// <summary>
        /// The country code
        /// </summary>
        public string PlayerCountryCode
        {
            get { return Player?.CountryCode ?? string.Empty; }
            set { Player!.CountryCode = value; }
        }

        /// <summary>
        /// The player's first name in a searchable format
        /// </summary>
        public string? NormalizedPlayerFirstName
        {
            get { return PlayerFirstName.RemoveDiacritics(); }
        }

        /// <summary>
        /// The player's last name in a searchable format
        /// </summary>
        public string? NormalizedPlayerLastName
        {
            get { return PlayerLastName.RemoveDiacritics(); }
        }

        /// <summary>
        /// The country code in a searchable format
        /// </summary>
        public string? NormalizedPlayerCountryCode
        {
            get { return PlayerCountryCode.RemoveDiacritics(); }
        }

        /// <summary>
        /// A <see cref="PlayerModel"/> instance
        /// </summary>
        public PlayerModel? Player
        {
            get
            {
                return _playerModel;
            }
            set
            {
                if (value == null)
                {
                    _playerModel = value;
                    return;
                }
                // Every assigned player is stored as a copy, so the caller's instance and this
                // seat never share state. Edit the player through this property or through the
                // wrapper setters, not through the object that was passed in.
                _playerModel = value.Clone();                    // Just in case
            }

        }

        /// <summary>
        /// Get the key that conveys section, table, round, and direction.  The key will be unique across all
        /// classes derived from Model.  Derived classes are not permitted to override the <see cref="Key"/>
        /// property.
        /// </summary>
        public override object Key
        {
            // Moment is part of the key, so the same seat and round seen at different moments are
            // distinct entries.
            get { return (SectionLetterId, TableNumberId, RoundId, Moment, Position); }
        }

        /// <summary>
        /// Create a clone of this object.  Because value members on the class can be modified, the clone should
        /// have its own content.
        /// </summary>
        /// <param name="newPlayerNumberId">An override player id</param>
        /// <returns>A new object with the same values all value members.</returns>
        public ParticipationModel Clone(string? newPlayerNumberId = null)
        {
            ParticipationModel participation = (ParticipationModel)MemberwiseClone();
            // The player is cloned explicitly because MemberwiseClone would leave both
            // participations sharing one PlayerModel.
            participation.Player = Player!.Clone(newPlayerNumberId);
            if (newPlayerNumberId != null)
            {
                // Setting PlayerNumberId again runs the trimming setter on the cloned player. The
                // player clone already applied the same override.
                participation.PlayerNumberId = newPlayerNumberId;
            }
            return participation;
        }

        /// <summary>
        /// Returns true if no actual player has been assigned to this directional position in the Participation.
        /// If a player is assigned, this parameter will be false, even if the player number and names are all
        /// blank strings.
        /// </summary>
        public bool IsEmpty
        {
            // With no player object the seat is empty. With a player object, emptiness is decided
            // by the player's own IsEmpty.
            get { return Player?.IsEmpty ?? true; }
        }

        /// <summary>
        /// Definiční řetězec pro identifikaci instance
        /// </summary>
        /// <returns>Informace o osobě a skóre</returns>
        public override string ToString()
        {
            string seat = $"{SectionLetterId}{TableNumberId}-{Position}";
            // The fields are padded so ToString output lines up in columns in logs.
            return $"{seat,9}-R{RoundId,2} ({PlayerNumberId,10})";
        }
    }
}
