/*
 * Immutable value pairing a card's suit, optional flag value and owning direction, set once by the
 * constructor and only read afterwards.
 */
using BellaLin.Bridge.Net5.Interfaces;

namespace DomainTypes
{
    public struct BridgeCards
    {
        private readonly Suit _suit;

        /// <summary>
        /// Nullable and stored without checks, so Value can return null.
        /// </summary>
        private readonly CardFlags? _value;

        private readonly PlayerDirection _owner;

        public BridgeCards(Suit suit, CardFlags? value, PlayerDirection owner)
        {
            _suit = suit;
            _value = value;
            _owner = owner;
        }

        public Suit Suit => _suit;
        public CardFlags? Value => _value;
        public PlayerDirection Owner => _owner;
    }
}
