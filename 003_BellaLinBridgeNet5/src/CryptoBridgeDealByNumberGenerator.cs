/*
 * Produces random bridge deals. A cryptographic random source draws a uniformly distributed deal
 * number, a PavlicekBook decodes it into 52 player indices, and those indices become per-player,
 * per-suit card masks in a BridgeHandrecord. Both the random source and the book are created once
 * per instance and reused by every call.
 */
using System;
using System.Numerics;
using System.Security.Cryptography;
using System.Collections.Generic;

using static BellaLin.Bridge.Net5.Interfaces.Suit;
using static BellaLin.Bridge.Net5.Interfaces.PlayerDirection;
using static BellaLin.Bridge.Net5.Interfaces.CardFlags;

using BellaLin.Bridge.Net5.Domain;
using DomainTypes;
using BellaLin.Bridge.Net5.Interfaces;

namespace BellaLin.Bridge.Net5
{
	public class CryptoBridgeDealByNumberGenerator
	{
		private RandomNumberGenerator _cryptoProvider;
		private PavlicekBook _dealGenerator;
		
		public CryptoBridgeDealByNumberGenerator()
		{
			_cryptoProvider = RandomNumberGenerator.Create();
			_dealGenerator = new PavlicekBook();
		}

		public BridgeHandrecord GetRandomHandrecord()
		{
			var result = new BridgeHandrecord();
			var deal = GetRandomDeal();

			// Every seat and suit pair starts as Void, so the |= below can gather rank bits and a
			// suit that receives no cards stays Void.
			var handrecords = new Dictionary<(PlayerDirection, Suit), CardFlags>();

			foreach (var suit in new Suit [] { Suit.Clubs, Suit.Diamonds, Suit.Hearts, Suit.Spades })
			{
				foreach (var direction in new [] { PlayerDirection.North, PlayerDirection.East, PlayerDirection.South, PlayerDirection.West })
					handrecords.Add((direction, suit), CardFlags.Void);
			}

			var cardIndex = 0;

			// Ranks form the outer loop and suits the inner one, so index 0 is the Two of Clubs,
			// index 1 the Two of Diamonds, and index 51 the Ace of Spades. Deal values 0 to 3 map
			// to North, East, South and West.
			foreach (var cardRank in new CardFlags [] { Two, Three, Four, Five, Six, Seven, Eight, Nine, Ten, Jack, Queen, King, Ace })
			{
				foreach (var suit in new Suit [] { Suit.Clubs, Suit.Diamonds, Suit.Hearts, Suit.Spades })
				{
					var belongsTo = deal[cardIndex];
					cardIndex++;

					switch (belongsTo)
					{
                        case 0: handrecords[(North, suit)] |= cardRank; break;
                        case 1: handrecords[(East, suit)] |= cardRank; break;
						case 2: handrecords[(South, suit)] |= cardRank; break;
						case 3: handrecords[(West, suit)] |= cardRank; break;
						default: throw new InvalidOperationException($"Invalid belongsTo value: {belongsTo}");
					}
				}
			}

			foreach (var record in handrecords)
				result.SetSuit(record.Key.Item1, record.Key.Item2, record.Value);
							
			return result;
		}
		
		public BigInteger GetBridgeDealNumber()
		{
			// uniformly generate a number between 0 and NumberOfBridgeHands
			var n = ImpossibleBook.NumberOfBridgeHands + new BigInteger(1);
			// n starts above the limit so that the loop runs at least once.
			var randomBytes = new byte[13];

			while (n >= ImpossibleBook.NumberOfBridgeHands)
			{
				// Generate random bytes
				_cryptoProvider.GetBytes(randomBytes);
				// BigInteger reads the bytes as little-endian two's complement. Clearing the top
				// byte keeps the value non-negative and below 2^96, about 7.92e28. Values at or
				// above the deal count, about 5.36e28, are drawn again, which keeps the result
				// uniform. Roughly 68% of draws are accepted.
				randomBytes[12] = 0;

				n = new BigInteger(randomBytes);
			}
			
			return n;
		}
		
		public int[] GetRandomDeal()
		{
			var randomDealNumber = GetBridgeDealNumber();
			return _dealGenerator.GetDeal(randomDealNumber);
		}

	}

}
