/*
 * Holds the suit and card of a lead; only derived classes can change them after construction.
 */
using BellaLin.Bridge.Net5.Interfaces;

namespace BellaLin.Bridge.Net5.Domain
{
    public class Lead
    {
        public Lead(Suit suit, CardFlags card)
        {
            Suit = suit;
            Card = card;
        }

        public Suit Suit { get; protected set; }
        public CardFlags Card { get; protected set; }
    }
}
