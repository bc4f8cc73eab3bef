/*
 * Represents a bridge seat as an immutable pairing of a pair direction and a player direction,
 * built only through the static factories, the named static properties or implicit conversions
 * from either enum. A player direction yields its partnership together with the seat, while a pair
 * direction yields the partnership with the player left as NotSet. Implicit conversions back to
 * either enum read one field, so the type can stand in wherever the plain enums are expected.
 * Equality, hashing and the operators compare both fields as values.
 */
using System;

namespace BellaLin.Bridge.Net5.Interfaces
{
    /// <summary>
    /// Single implementation of a direction that can be either a player or a pair direction value
    /// </summary>
    public class PairOrPlayerDirection : IEquatable<PairOrPlayerDirection>
    {
        /// <summary>
        /// The player is fixed to NotSet, so NorthSouth built here differs from North, which
        /// carries (NorthSouth, North).
        /// </summary>
        public static PairOrPlayerDirection CreateFromPairDirection(PairDirection direction)
        {
            return new PairOrPlayerDirection(direction, PlayerDirection.NotSet);
        }

        /// <summary>
        /// Each read builds a fresh instance, so two reads are equal by value but not the same
        /// reference.
        /// </summary>
        public static PairOrPlayerDirection North { get { return CreateFromPlayerDirection(PlayerDirection.North); } }
        public static PairOrPlayerDirection East { get { return CreateFromPlayerDirection(PlayerDirection.East); } }
        public static PairOrPlayerDirection South { get { return CreateFromPlayerDirection(PlayerDirection.South); } }
        public static PairOrPlayerDirection West { get { return CreateFromPlayerDirection(PlayerDirection.West); } }
        public static PairOrPlayerDirection NorthSouth { get { return CreateFromPairDirection(PairDirection.NorthSouth); } }
        public static PairOrPlayerDirection EastWest { get { return CreateFromPairDirection(PairDirection.EastWest); } }
        public static PairOrPlayerDirection NotSet { get { return CreateFromPlayerDirection(PlayerDirection.NotSet); } }

        /// <summary>
        /// North and South map to NorthSouth, East and West to EastWest, and NotSet to NotSet on
        /// both fields, which makes the NotSet property equal to
        /// CreateFromPairDirection(PairDirection.NotSet).
        /// </summary>
        public static PairOrPlayerDirection CreateFromPlayerDirection(PlayerDirection direction)
        {
            PairDirection pairDirection;
            switch (direction)
            {
                case PlayerDirection.North:
                case PlayerDirection.South:
                    pairDirection = PairDirection.NorthSouth;
                    break;
                case PlayerDirection.East:
                case PlayerDirection.West:
                    pairDirection = BellaLin.Bridge.Net5.Interfaces.PairDirection.EastWest;
                    break;
                case PlayerDirection.NotSet:
                    pairDirection = BellaLin.Bridge.Net5.Interfaces.PairDirection.NotSet;
                    break;
                // Reached only by integers cast to PlayerDirection that match no named member.
                default:
                    throw new ArgumentOutOfRangeException(string.Format("The value of the 'direction' parameter must be North, South, East or West but is {0}.", direction));
            }

            return new PairOrPlayerDirection(pairDirection, direction);
        }

        /// <summary>
        /// Both constructors are private, so callers can only get instances through the factories
        /// and conversions.
        /// </summary>
        private PairOrPlayerDirection() { }
        private PairDirection _pairDirection;
        private PlayerDirection _playerDirection;

        public PlayerDirection PlayerDirection
        {
            get { return _playerDirection; }
        }


        public PairDirection PairDirection
        {
            get { return _pairDirection; }
        }

        private PairOrPlayerDirection(PairDirection pairDirection, PlayerDirection playerDirection)
        {
            _pairDirection = pairDirection;
            _playerDirection = playerDirection;
        }

        /// <summary>
        /// Converts the PairOrPlayerDirection to the lower level enum PlayerDirection
        /// </summary>
        /// <param name="sharedDirection">passes a PairOrPlayerDirection, passes the PlayerDirection property</param>
        /// <returns>the PlayerDirection property</returns>
        public static implicit operator PlayerDirection(PairOrPlayerDirection sharedDirection)
        {
            // A null reference converts to NotSet instead of throwing; the comparison uses the
            // overloaded == operator below.
            if (sharedDirection == null)
            {
                return PlayerDirection.NotSet;
            }

            return sharedDirection._playerDirection;
        }

        /// <summary>
        /// Converts the PairOrPlayerDirection to the lower level enum PairDirection
        /// </summary>
        /// <param name="sharedDirection">passes a PairOrPlayerDirection, passes the PairDirection property</param>
        /// <returns>the PairDirection property</returns>
        public static implicit operator PairDirection(PairOrPlayerDirection sharedDirection)
        {
            if (sharedDirection == null)
            {
                return PairDirection.NotSet;
            }

            return sharedDirection._pairDirection;
        }

        /// <summary>
        /// Converts the PairDirection to the higher level implementation PairOrPlayerDirection
        /// </summary>
        /// <param name="direction">Passes a PairDirection,</param>
        /// <returns>a new instance of PairOrPlayerDirection</returns>
        public static implicit operator PairOrPlayerDirection(PairDirection direction)
        {
            return CreateFromPairDirection(direction);
        }

        /// <summary>
        /// Converts the PlayerDirection to the higher level implementation PairOrPlayerDirection
        /// </summary>
        /// <param name="direction">Passes a PlayerDirection,</param>
        /// <returns>a new instance of PairOrPlayerDirection</returns>
        public static implicit operator PairOrPlayerDirection(PlayerDirection direction)
        {
            return CreateFromPlayerDirection(direction);
        }

        public override int GetHashCode()
        {
            // Overflow is fine, just wrap
            int hash = 23;
            unchecked
            {
                // With the seed 23 this gives 22103 + 31 × pair + player, so equal field pairs
                // always hash alike, matching Equals.
                hash = hash * 31 + (int)_pairDirection;
                hash = hash * 31 + (int)_playerDirection;
            }
            return hash;
        }

        public override bool Equals(object obj)
        {
            // Any object of another type becomes null through "as" and so compares unequal.
            return Equals(obj as PairOrPlayerDirection);
        }

        public bool Equals(PairOrPlayerDirection other)
        {
            // This goes through the overloaded ==, which returns true for a null other via
            // ReferenceEquals before it ever calls Equals again.
            if (other == null) return false;

            if (Object.ReferenceEquals(this, other)) return true;

            // Both fields must match, so a pair-only value never equals a seat of that pair.
            return
              this._playerDirection == other._playerDirection &&
              this._pairDirection == other._pairDirection;
        }

        public static bool operator ==(PairOrPlayerDirection left, PairOrPlayerDirection right)
        {
            // Two nulls, or the same instance, are equal without touching Equals.
            if (ReferenceEquals(left, right)) return true;

            // A null left with a non-null right is unequal; a non-null left defers to Equals,
            // which handles a null right.
            if (ReferenceEquals(left, null)) return false;

            return left.Equals(right);
        }

        public static bool operator !=(PairOrPlayerDirection left, PairOrPlayerDirection right)
        {
            // Mirrors == step by step, so != always returns the negation of ==.
            if (ReferenceEquals(left, right)) return false;

            if (ReferenceEquals(left, null)) return true;

            return !(left.Equals(right));
        }
    }
}
