/*
 * Turns a typed bridge result line into a BridgeContract, or null when the text can't be read.
 * Parse chooses the path from the first character. P, N and ? give pass, not played and unknown.
 * Text with a percent sign goes to the artificial-score pattern. Anything else must match the full
 * contract regex, and a small switch helper turns each of its groups into a value. ParseDirection
 * is public and is also used inside the full-contract path, and the helpers accept two letter sets
 * for the same thing, such as K or C for clubs and SA or NT for no trump.
 */
namespace BellaLin.Bridge.Net5
{
    using System;
    using System.Text.RegularExpressions;
    using Domain;
    using Interfaces;

    public class BridgeContractParser
    {
        /// <summary>
        /// Anchored at both ends, so the upper-cased text must be exactly two of 40%, 50% or 60%
        /// with optional whitespace between; group 1 is the first score and group 2 the second.
        /// </summary>
        public static string ArtificialScorePattern = @"^(?<first>40%|50%|60%)\s*(?<second>40%|50%|60%)$";

        public static string NoPlayScorePattern = "NG|NP";

        public BridgeContract Parse(string contractString)
        {
            // Upper-casing here lets every later switch compare against capitals only; an empty or
            // whitespace-only input gives null before the Substring call below.
            var contract = contractString.Trim().ToUpper();
            if (contract.Length == 0)
            {
                return null;
            }

            var result = new BridgeContract();
            switch (contract.Substring(0,1))
            {
                // Only the first character is checked, so any text starting with P, such as PASS,
                // is read as a pass; the same holds for the ? case below.
                case "P":
                    result.Level = ContractLevel.Pass;
                    return result;

                case "N":
                    // This is a substring test against "NG|NP", so "N", "NG", "NP" and even "NG|"
                    // all count as not played, while any other N-text gives null.
                    if (NoPlayScorePattern.Contains(contract))
                    {
                        result.Level = ContractLevel.NotPlayed;
                        return result;
                    }

                    return null;

                case "?":
                    result.Level = ContractLevel.UnKnown;
                    return result;

                default:
                    // Any text with a percent sign is committed to the artificial path; if it
                    // fails that pattern the result is null, and the full regex is never tried.
                    if (contract.Contains("%"))
                    {
                        return this.ParseArtificialContract(contract);
                    }

                    break;
            }

            return this.ParseFullContract(contract);
        }

        /// <summary>
        /// Accepts pair codes (NS, NZ, EW, OW) and single seats, folding each seat into its pair;
        /// case and surrounding blanks are ignored, and null or unknown text gives NotSet.
        /// </summary>
        public PairDirection ParseDirection(string direction)
        {
            if (direction == null)
            {
                return PairDirection.NotSet;
            }

            var result = direction.Trim().ToUpper();
            switch (result)
            {
                case "NZ":
                case "NS":
                case "N":
                case "S":
                case "Z":
                    return PairDirection.NorthSouth;

                case "EW":
                case "OW":
                case "E":
                case "O":
                case "W":
                    return PairDirection.EastWest;

                default:
                    return PairDirection.NotSet;
            }
        }

        private BridgeContract ParseArtificialContract(string parseString)
        {
            var regex = new Regex(ArtificialScorePattern);
            var match = regex.Match(parseString);

            if (!match.Success)
            {
                return null;
            }

            // Both groups can only hold 40%, 50% or 60% on success, so ParseArtificialScore never
            // reaches its NotSet branch from here; for example 40% 60% gives AverageMinus then
            // AveragePlus.
            var first = ParseArtificialScore(match.Groups[1].Value);
            var second = ParseArtificialScore(match.Groups[2].Value);

            var result = new BridgeContract();
            result.SetArtificialResult(first, second);

            return result;
        }

        private ArtificialScoreType ParseArtificialScore(string parseString)
        {
            switch (parseString)
            {
                case "40%":
                    return ArtificialScoreType.AverageMinus;

                case "50%":
                    return ArtificialScoreType.Average;

                case "60%":
                    return ArtificialScoreType.AveragePlus;

                default:
                    return ArtificialScoreType.NotSet;
            }
        }

        private BridgeContract ParseFullContract(string parseString)
        {
            // Anchored only at the start, so text after the lead card is ignored. The groups in
            // order are level 1-7, denomination, optional stake (D/X doubled, R/XX redoubled),
            // optional seat or pair, result (C or = for made, +1 to +6, -1 to -13), then an
            // optional lead suit and lead card. For 3SA=, reading S alone as spades leaves A where
            // a result must be, so the regex backtracks to SA.
            var regex = new Regex(
                @"(?<level>^[1-7])(?<denomination>[kcrdhs]|(s?a)|(nt?))\s*(?<stake>([dr]|xx?)?)(?<direction>(n(z|s)?)|((e|o)w?)|[zsw])?\s*(?<result>[c=]|(\+[1-6])|(-([2-9]|1[0-3]?)))(?<leadsuit>[ckdrhs])?(?<leadcard>([a23456789tbjvqhk])|10)?",
                RegexOptions.IgnoreCase);
            var match = regex.Match(parseString);
            if (!match.Success)
            {
                return null;
            }

            string level = match.Groups["level"].Value;
            string denomination = match.Groups["denomination"].Value;
            string stake = match.Groups["stake"].Value;
            string direction = match.Groups["direction"].Value;
            string result = match.Groups["result"].Value;
            string leadsuit = match.Groups["leadsuit"].Value;
            string leadcard = match.Groups["leadcard"].Value;

            // The digit is cast straight to ContractLevel, so level 4 becomes the enum member
            // whose value is 4.
            var parsedLevel = (ContractLevel)int.Parse(level);
            var parsedDenomination = this.ParseDenomination(denomination);
            var parsedStake = this.ParseStake(stake);
            var parsedDirection = this.ParseDirection(direction);
            // Both values are read from the same text: a single seat such as N gives declarer
            // North and pair NorthSouth, while NS gives the pair only and leaves declarer NotSet.
            var parsedDeclarer = this.ParseDeclarer(direction);
            var parsedResult = this.ParseResult(result, parsedLevel);
            (Suit parsedLeadsuit, bool leadSuitParsed) = this.ParseLeadsuit(leadsuit);
            (CardFlags parsedLeadcard, bool leadCardParsed) = this.ParseLeadcard(leadcard);

            // A side must be known, so text with no direction at all fails here, as does a result
            // that puts the trick count outside 0 to 13.
            if (parsedResult == ContractTricksMade.NotSet
                || (parsedDeclarer == PlayerDirection.NotSet && parsedDirection == PairDirection.NotSet)
                || leadSuitParsed == false
                || leadCardParsed == false)
            {
                return null; 
            }

            return new BridgeContract(parsedLevel, parsedDenomination, parsedStake, parsedResult, parsedDirection, parsedDeclarer, false, parsedLeadsuit, parsedLeadcard);
        }

        private Interfaces.Denomination ParseDenomination(string denom)
        {
            var parsed = denom.Trim().ToUpper();
            switch (parsed)
            {
                case "C":
                case "K":
                    return Interfaces.Denomination.Clubs;

                case "D":
                case "R":
                    return Interfaces.Denomination.Diamonds;

                case "H":
                    return Interfaces.Denomination.Hearts;

                case "S":
                    return Interfaces.Denomination.Spades;

                case "SA":
                case "NT":
                case "A":
                case "N":
                    return Interfaces.Denomination.NoTrump;

                default:
                    return Interfaces.Denomination.NotSet;
            }
        }

        /// <summary>
        /// An empty group means no stake letter was written, which is an ordinary undoubled
        /// contract.
        /// </summary>
        private ContractStake ParseStake(string stake)
        {
            if (stake == string.Empty)
            {
                return ContractStake.Normal;
            }

            var parsed = stake.Trim().ToUpper();
            switch (parsed)
            {
                case "D":
                case "X":
                    return ContractStake.Doubled;

                case "R":
                case "XX":
                    return ContractStake.Redoubled;

                default:
                    return ContractStake.NotSet;
            }
        }

        private PlayerDirection ParseDeclarer(string direction)
        {
            var parsed = direction.Trim().ToUpper();
            switch (parsed)
            {
                case "N":
                    return PlayerDirection.North;

                case "Z":
                case "S":
                    return PlayerDirection.South;

                case "E":
                case "O":
                    return PlayerDirection.East;

                case "W":
                    return PlayerDirection.West;

                default:
                    return PlayerDirection.NotSet;
            }
        }

        /// <summary>
        /// Tricks taken are the level plus the six-trick book plus the result offset. For example,
        /// 4HXN-1 gives 4 + 6 - 1 = 9, while 1S-13 gives -6 and 7NT+1 gives 14; both of those are
        /// out of range, give NotSet, and make ParseFullContract return null.
        /// </summary>
        private ContractTricksMade ParseResult(string result, ContractLevel level)
        {
            if (level == ContractLevel.NotSet)
            {
                return ContractTricksMade.NotSet;
            }

            int resultValue;
            var parsed = result.Trim().ToUpper();
            if (parsed == "C" || parsed == "=")
            {
                resultValue = 0;
            }
            else
            {
                // int.Parse accepts the leading + or - that the regex keeps, so +2 gives 2 and -10
                // gives -10.
                resultValue = int.Parse(result);
                if (resultValue == 0)
                {
                    return ContractTricksMade.NotSet;
                }
            }

            var final = (int)level + 6 + resultValue;

            if (final < 0 || final > (int)ContractTricksMade.Thirteen)
            {
                return ContractTricksMade.NotSet;
            }

            return (ContractTricksMade)final;
        }

        /// <summary>
        /// The bool separates a valid empty lead (no suit written: NotSet with true) from an
        /// unknown letter (false), which ParseFullContract treats as a failure.
        /// </summary>
        private (Suit, bool) ParseLeadsuit(string suit)
        {
            Suit result;
            var parsed = true;
            
            switch (suit.ToUpper())
            {
                case "S":
                    result = Suit.Spades;
                    break;
                case "H":
                    result = Suit.Hearts;
                    break;
                case "D":
                case "R":
                    result = Suit.Diamonds;
                    break;
                case "C":
                case "K":
                    result = Suit.Clubs;
                    break;
                case " ":
                case "":
                    result = Suit.NotSet;
                    break;
                default:
                    result = Suit.NotSet;
                    parsed = false;
                    break;
            }

            return (result, parsed);
        }

        /// <summary>
        /// Some letters mean different things than in other fields. Here H and K both mean king, B
        /// and J jack, Q and V queen, and T or 10 ten. Empty gives Void with true.
        /// </summary>
        private (CardFlags, bool) ParseLeadcard(string card)
        {
            CardFlags result;
            var parsed = true;
            
            switch (card.ToUpper())
            {
                case "2":
                    result = CardFlags.Two;
                    break;
                case "3":
                    result = CardFlags.Three;
                    break;
                case "4":
                    result = CardFlags.Four;
                    break;
                case "5":
                    result = CardFlags.Five;
                    break;
                case "6":
                    result = CardFlags.Six;
                    break;
                case "7":
                    result = CardFlags.Seven;
                    break;
                case "8":
                    result = CardFlags.Eight;
                    break;
                case "9":
                    result = CardFlags.Nine;
                    break;
                case "10":
                case "T":
                    result = CardFlags.Ten;
                    break;
                case "B":
                case "J":
                    result = CardFlags.Jack;
                    break;
                case "Q":
                case "V":
                    result = CardFlags.Queen;
                    break;
                case "H":
                case "K":
                    result = CardFlags.King;
                    break;
                case "A":
                    result = CardFlags.Ace;
                    break;
                case " ":
                case "":
                    result = CardFlags.Void;
                    break;
                default:
                    result = CardFlags.Void;
                    parsed = false;
                    break;
            }

            return (result, parsed);
        }
    }
}
