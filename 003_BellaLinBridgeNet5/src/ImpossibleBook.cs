using System;
using System.Numerics;

namespace BellaLin.Bridge.Net5
{
	/// <summary>
	/// Base for deal generators that index bridge deals by number.
	/// 
	/// The basic assumption here is that cards are dealt in the
	/// standard fashion of NESW and Spades-Hearts-Diamonds-Clubs.
	/// </summary>
	public abstract class ImpossibleBook
	{
		/// <summary>
		/// The number of distinct deals, 52! / (13!)^4.
		/// </summary>
		public static readonly BigInteger NumberOfBridgeHands = BigInteger.Parse("53644737765488792839237440000");

		public abstract int[] GetDeal(BigInteger dealNumber);
	    
	    /// <summary>
	    /// Throws ArgumentException if the text is not an integer.
	    /// </summary>
	    public int[] GetDeal(string dealNumber)
        {
            BigInteger deal = 0;

            if (!BigInteger.TryParse(dealNumber, out deal))
            {
                throw new ArgumentException(dealNumber);
            }
            
            return GetDeal(deal);
        }
        
		public abstract BigInteger GetDealNumber(int[] deal);
	}

	/// <summary>
	/// This deal generator uses a deal indexing procedure.
	/// 
	/// The basic assumption here is that cards are dealt in the
	/// standard fashion of NESW and Spades-Hearts-Diamonds-Clubs.
	/// </summary>
	public class PavlicekBook : ImpossibleBook
	{
		/// <summary>
		/// Multiplies before dividing so val * numer / denom stays exact in integer arithmetic,
		/// e.g. (100, 13, 52) gives 25.
		/// </summary>
		private static BigInteger Fraction(BigInteger val, long numer, long denom)
		{
#pragma warning disable CA1305 // Specify IFormatProvider
			return BigInteger.Divide(BigInteger.Multiply(val, new BigInteger(numer)), new BigInteger(denom));
#pragma warning restore CA1305 // Specify IFormatProvider
		}

		public override int[] GetDeal(BigInteger dealNumber)
		{
			if (dealNumber >= NumberOfBridgeHands)
			{
				throw new ArgumentOutOfRangeException(dealNumber.ToString());
			}

			var deal = new int[52];
			BigInteger D = NumberOfBridgeHands;

			var remainingCards = new int[] { 13, 13, 13, 13 };

			// Goes from the last card down to the first. Each card's range D is split among the
			// players in proportion to the cards they still hold, and the player whose share
			// contains the number gets the card.
			for (int c = 52; c >= 1; c--)
            {
				for (int n=0; n<=3; n++)
                {
					var A = Fraction(D, remainingCards[n], c);

					if (dealNumber.CompareTo(A) < 0)
                    {
						deal[c-1] = n;
						D = A;
						remainingCards[n]--;
                        break;
					}

					// The number is made relative to the start of the next player's share.
					dealNumber = BigInteger.Subtract(dealNumber, A);
				}
            }

			return deal;
		}

		/// <summary>
		/// The reverse of GetDeal. For each card it adds the shares of all lower-numbered players,
		/// then narrows D to the owner's share. Each entry of deal must be 0 to 3, with thirteen
		/// cards per player.
		/// </summary>
		public override BigInteger GetDealNumber(int[] deal)
		{
			var number = new BigInteger(0);
			var D = NumberOfBridgeHands;

			var remainingCards = new int[] { 13, 13, 13, 13 };

			for (var c = 52; c >= 1; c--)
			{
				var n = 0;
				var u = 0;
				var k = deal[c-1];

				for (; n < k; n++)
					u += remainingCards[n];

				number += Fraction(D, u, c);
				D = Fraction(D, remainingCards[k], c);
				remainingCards[k]--;
            }

			return number;
		}
	}
}
