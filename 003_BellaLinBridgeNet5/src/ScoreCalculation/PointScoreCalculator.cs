/*
 * Computes bridge point scores for contracts and, in a static constructor, builds two lookups: a
 * per-level-and-denomination table of scores by stake, tricks taken and vulnerability, and a map
 * from every reachable signed score to flags describing it. CalculateScore rejects unscored
 * levels, stores the contract and vulnerability in instance fields, and then picks the normal,
 * doubled or redoubled calculator by stake. For a made contract, each calculator ends in
 * GetTrickRenumerationWithBonus; otherwise it returns a down-trick penalty. The helpers read
 * _contract and _isVulnerable instead of taking parameters, so CalculateScore must set both first,
 * and overlapping calls on one instance would share them.
 */
using System;
using System.Collections.Generic;
using BellaLin.Bridge.Net5.Domain;
using BellaLin.Bridge.Net5.Interfaces;
using BellaLin.Framework.Net5.Extensions;
using BellaLin.Framework.Net5.SpecialTypes;

namespace BellaLin.Bridge.Net5.ScoreCalculation
{
    public partial class PointScoreCalculator
    {
        /// <summary>
        /// Contract currently being scored; CalculateScore assigns it before any private helper
        /// runs.
        /// </summary>
        BridgeContract _contract;

        /// <summary>
        /// Tricks subtracted from TricksMade before counting tricks above the contract.
        /// </summary>
        public const int TricksBase = 6;

        /// <summary>
        /// Points per trick for each denomination; clubs and diamonds score 20, the others 30.
        /// </summary>
        public const int ClubTrick = 20;
        public const int DiamondTrick = 20;
        public const int HeartTrick = 30;
        public const int SpadeTrick = 30;
        public const int NoTrumpTrick = 30;
        /// <summary>
        /// Extra points added once for a no-trump contract, on top of the per-trick points.
        /// </summary>
        public const int NoTrumpAddition = 10;

        /// <summary>
        /// Per-trick penalty for an undoubled contract that goes down; it is already negative, so
        /// multiplying by DownTricks gives a negative score.
        /// </summary>
        public const int DownTrickVulnerable = -100;
        public const int DownTrickNonVulnerable = -50;

        /// <summary>
        /// Contracted trick points at or above this choose the game base instead of PartScoreBase.
        /// </summary>
        public const int GameThreshold = 100;
        public const int PartScoreBase = 50;
        public const int GameBaseVulnerable = 500;
        public const int GameBaseNonVulnerable = 300;

        /// <summary>
        /// Slam bonuses, added only when BridgeContract reports a small or grand slam.
        /// </summary>
        public const int SmallSlamBonusVulnerable = 750;
        public const int SmallSlamBonusNonVulnerable = 500;
        public const int GrandSlamBonusVulnerable = 1500;
        public const int GrandSlamBonusNonVulnerable = 1000;

        /// <summary>
        /// Flat addition to a made doubled contract; redoubling multiplies it by RedoubledFactor.
        /// </summary>
        public const int DoubledBonus = 50;
        /// <summary>
        /// The doubled multiplier on contracted trick points; redoubling applies RedoubledFactor on
        /// top, giving four times the undoubled trick points.
        /// </summary>
        public const int DoubledFactor = 2;
        public const int RedoubledFactor = 2;

        /// <summary>
        /// Points per overtrick when doubled; for a redoubled contract, the overtrick count passed
        /// in is already doubled.
        /// </summary>
        public const int DoubledOvertrickVulnerable = 200;
        public const int DoubledOvertrickNonVulnerable = 100;

        /// <summary>
        /// Penalty for the first doubled down trick, which is charged whenever at least one trick
        /// is lost.
        /// </summary>
        public const int FirstDoubledDownTrickVulnerable = 200;
        public const int FirstDoubledDownTrickNonVulnerable = 100;

        /// <summary>
        /// How many down tricks after the first are charged at the second-tier rate: one when
        /// vulnerable, two when not.
        /// </summary>
        public const int RepeatSecondDoubledDownTrickVulnerable = 1;
        public const int RepeatSecondDoubledDownTrickNonVulnerable = 2;

        public const int SecondDoubledDownTrickVulnerable = 300;
        public const int SecondDoubledDownTrickNonVulnerable = 200;

        /// <summary>
        /// Rate for every doubled down trick beyond the first and the second-tier ones.
        /// </summary>
        public const int FurtherDoubledDownTrickNonVulnerable = 300;
        public const int FurtherDoubledDownTrickVulnerable = 300;

        /// <summary>
        /// Vulnerability used by the helpers; set from the argument or the contract in
        /// CalculateScore.
        /// </summary>
        bool _isVulnerable;

        /// <summary>
        /// Precomputed scores keyed by (level, denomination); each array is indexed [stake, tricks
        /// made, NonVulnerableIndex or VulnerableIndex].
        /// </summary>
        static Dictionary<CompositeKey, int[,,]> s_scores;
        /// <summary>
        /// Maps each reachable score, and its negation, to flags recording whether it occurs for
        /// made or failed contracts and at which vulnerability.
        /// </summary>
        static Dictionary<int, PointScoreCheckFlags> s_acceptableScores;

        /// <summary>
        /// Third index into each s_scores array.
        /// </summary>
        const int NonVulnerableIndex = 0;
        const int VulnerableIndex = 1;

        /// <summary>
        /// Fills both static lookups once, before any static member or instance of the class is
        /// used.
        /// </summary>
        static PointScoreCalculator()
        {
            CacheScores();
        }

        /// <summary>
        /// Scores every combination of level One to Seven, Clubs to NoTrump, each stake and 0 to 13
        /// tricks at both vulnerabilities. It does this by mutating one shared BridgeContract and
        /// reusing one calculator instance.
        /// </summary>
        static void CacheScores()
        {
            BridgeContract contract = new BridgeContract();
            int score;
            CompositeKey key;
            // The array is sized 4 stakes by 14 trick counts by 2 vulnerabilities; the casts of
            // stake and tricksMade must fall inside these bounds.
            int[, ,] stakeScore = new int[4, 14, 2];
            PointScoreCalculator scoreCalculator = new PointScoreCalculator();

            s_acceptableScores = new Dictionary<int, PointScoreCheckFlags>();
            s_scores = new Dictionary<CompositeKey, int[, ,]>();

            // Passed Board
            AddScore(0, BridgeContract.PassedBoard(PairDirection.NotSet), PointScoreCheckFlags.ScoreExists | PointScoreCheckFlags.NonVulnerable | PointScoreCheckFlags.Vulnerable | PointScoreCheckFlags.ForMadeContracts);

            // The loops depend on the enums being contiguous from One to Seven and from Clubs to
            // NoTrump, because they advance with ++.
            for (ContractLevel level = ContractLevel.One; level <= ContractLevel.Seven; level++)
            {
                contract.Level = level;
                for (Denomination denomination = Denomination.Clubs; denomination <= Denomination.NoTrump; denomination++)
                {
                    // A new array is needed for each denomination; reusing one would leave every
                    // key in s_scores pointing at the same, last-written array.
                    stakeScore = new int[4, 14, 2];
                    contract.Denomination = denomination;

                    key = new CompositeKey((int)level, (int)denomination);
                    for (ContractStake stake = ContractStake.Normal; stake <= ContractStake.Redoubled; stake++)
                    {
                        contract.Stake = stake;
                        for (ContractTricksMade tricksMade = ContractTricksMade.Zero; tricksMade <= ContractTricksMade.Thirteen; tricksMade++)
                        {
                            contract.TricksMade = tricksMade;
                            // The vulnerability is passed explicitly, so the contract's own
                            // IsVulnerable does not affect the cached value.
                            score = scoreCalculator.CalculateScore(contract, false);
                            stakeScore[(int)stake, (int)tricksMade, NonVulnerableIndex] = score;

                            AddScore(score, contract, PointScoreCheckFlags.NonVulnerable);

                            score = scoreCalculator.CalculateScore(contract, true);
                            stakeScore[(int)stake, (int)tricksMade, VulnerableIndex] = score;

                            AddScore(score, contract, PointScoreCheckFlags.Vulnerable);
                        }
                    }

                    // Add throws on a duplicate key; each (level, denomination) pair is visited
                    // once, so none occurs here.
                    s_scores.Add(key, stakeScore);
                }
            }
        }

        /// <summary>
        /// Records a score with ScoreExists, a made or failed flag chosen by the sign of the
        /// contract result, and the given vulnerability flag. Flags accumulate across calls, so a
        /// score reached in several ways carries the union.
        /// </summary>
        static void AddScore(int score, BridgeContract contract, PointScoreCheckFlags vulnerabilityFlag)
        {
            // A score of 0 maps to itself, so its negative entry is the same key.
            if (!s_acceptableScores.ContainsKey(score))
            {
                s_acceptableScores.Add(score, PointScoreCheckFlags.ScoreExists);
                s_acceptableScores.SafeAdd(-1 * score, PointScoreCheckFlags.ScoreExists);
            }
            // A negative result marks the score as occurring for failed contracts; zero or
            // positive marks it as occurring for made contracts.
            if (contract.Result.ToInteger() < 0)
            {
                s_acceptableScores[score] = s_acceptableScores[score].SetFlag(PointScoreCheckFlags.ForFailedContracts);
            }
            else
            {
                s_acceptableScores[score] = s_acceptableScores[score].SetFlag(PointScoreCheckFlags.ForMadeContracts);
            }

            s_acceptableScores[score] = s_acceptableScores[score].SetFlag(vulnerabilityFlag);

            // Copies the accumulated flags to the negated score after every call, so both signs
            // always report the same flags.
            s_acceptableScores[-1 * score] = s_acceptableScores[score];
        }

        /// <summary>
        /// Flips the sign of GetScoreForDeclaringSide's result when contract.HasDefended is set,
        /// using the contract's own vulnerability.
        /// </summary>
        public static int GetScoreAccoringToScoringSide(BridgeContract contract)
        {
            int score = GetScoreForDeclaringSide(contract, contract.IsVulnerable);
            if (contract.HasDefended)
            {
                return -1 * score;
            }

            return score;
        }

        /// <summary>
        /// Returns the score for the given direction. If the side has defended the contract the score is changed automatically.
        /// </summary>
        /// <returns>The score for direction.</returns>
        /// <param name="contract">Contract.</param>
        /// <param name="direction">Direction.</param>
        public int GetScoreForDirection(BridgeContract contract, PairDirection direction)
        {
            // Passing null leaves the vulnerability choice to GetScoreForDeclaringSide.
            int score = GetScoreForDeclaringSide(contract, null);

            // Any direction other than DeclaringSide receives the negated score, so the two pairs'
            // results sum to zero.
            if (contract.DeclaringSide == direction)
            {
                return score;
            }
            else
            {
                return -1 * score;
            }
        }

        /// <summary>
        /// Checks whether the score is acceptable and somebody could actually reach this score.
        /// </summary>
        public static PointScoreCheckFlags CheckScore(int score)
        {
            // Scores absent from the precomputed map fall back to DoesNotExist; both signs of
            // every cached score are present.
            return s_acceptableScores.SafeGet(score, PointScoreCheckFlags.DoesNotExist);
        }

        /// <summary>
        /// Returns the score for the declaring side based on the stake, level, etc.
        /// </summary>
        /// <returns>The score for declaring side.</returns>
        /// <param name="contract">Contract.</param>
        /// <param name="isVulnerable">If set to <c>true</c> is vulnerable.</param>
        public int CalculateScore(BridgeContract contract, bool? isVulnerable = null)
        {
            // NotPlayed and Artificial levels throw. Pass returns 0 before the instance fields are
            // touched, so they keep their previous values.
            if (contract.Level == ContractLevel.NotPlayed)
            {
                throw new ArgumentException("A not played board has no score.");
            }

            if (contract.Level == ContractLevel.Artificial)
            {
                throw new ArgumentException("A board with an artificial result has no score.");
            }

            if (contract.Level == ContractLevel.Pass)
            {
                return 0;
            }



            _contract = contract;
            // A null argument means the contract's own IsVulnerable is used.
            _isVulnerable = isVulnerable ?? contract.IsVulnerable;

            int score;
            switch (contract.Stake)
            {
                case ContractStake.Normal:
                    {
                        score = CalculateNormalScore();
                        break;
                    }
                case ContractStake.Doubled:
                    {
                        score = CalculateDoubledScore();
                        break;
                    }
                case ContractStake.Redoubled:
                    {
                        score = CalculateRedoubledScore();
                        break;
                    }
                default:
                    {
                        throw new InvalidOperationException("Invalid stake");
                    }
            }

            // The stake calculators always score from the declarer's view; this negation converts
            // the result when HasDefended is set.
            if (contract.HasDefended)
            {
                score = -1 * score;
            }

            return score;
        }

        /// <summary>
        /// Undoubled scoring. For example, four hearts with 10 tricks gives 4*30=120 contracted
        /// points and (10-6)*30=120 trick points; 120 reaches GameThreshold, so non-vulnerable the
        /// result is 120+300=420.
        /// </summary>
        int CalculateNormalScore()
        {


            if (_contract.IsMade())
            {
                // This counts all tricks above TricksBase, not only those beyond the contract
                // level, and that count is what reaches the total trick points.
                int overTricks = (int)_contract.TricksMade - TricksBase;
                int contractLevel = (int)_contract.Level;

                switch (_contract.Denomination)
                {
                    case Denomination.Clubs:
                        {
                            return GetTrickRenumerationWithBonus(contractLevel * ClubTrick, overTricks * ClubTrick);
                        }
                    case Denomination.Diamonds:
                        {
                            return GetTrickRenumerationWithBonus(contractLevel * DiamondTrick, overTricks * DiamondTrick);
                        }
                    case Denomination.Hearts:
                        {
                            return GetTrickRenumerationWithBonus(contractLevel * HeartTrick, overTricks * HeartTrick);
                        }
                    case Denomination.Spades:
                        {
                            return GetTrickRenumerationWithBonus(contractLevel * SpadeTrick, overTricks * SpadeTrick);
                        }
                    case Denomination.NoTrump:
                        {
                            // NoTrumpAddition goes into both arguments. For three no-trump with 9
                            // tricks, contracted is 10+90=100 (game) and total is 10+3*30=100,
                            // which gives 400 non-vulnerable.
                            return GetTrickRenumerationWithBonus(NoTrumpAddition + (contractLevel * NoTrumpTrick), NoTrumpAddition + (overTricks * NoTrumpTrick));
                        }
                    default:
                        {
                            throw new System.InvalidOperationException("Unknown denomination");
                        }
                }
            }
            else
            {
                // DownTricks comes from BridgeContract; the product is negative because the
                // per-trick constants are negative.
                if (!_isVulnerable)
                {
                    return _contract.DownTricks() * DownTrickNonVulnerable;
                }
                else
                {
                    return _contract.DownTricks() * DownTrickVulnerable;
                }
            }
        }

        /// <summary>
        /// Only contractedTricksPoints decides between the game and part-score base;
        /// totalTrickPoints is what actually goes into the result. Slam bonuses are added
        /// afterwards, checking small slam before grand slam.
        /// </summary>
        int GetTrickRenumerationWithBonus(int contractedTricksPoints, int totalTrickPoints)
        {
            int baseRenumeration;
            int bonus;

            // Nested conditional: at or above GameThreshold, the base depends on vulnerability;
            // below it, PartScoreBase applies regardless.
            baseRenumeration = contractedTricksPoints >= GameThreshold ? _isVulnerable ? GameBaseVulnerable : GameBaseNonVulnerable : PartScoreBase;

            bonus = totalTrickPoints + baseRenumeration;

            if (_contract.IsSmallSlam())
            {
                return bonus + (_isVulnerable ? SmallSlamBonusVulnerable : SmallSlamBonusNonVulnerable);
            }
            else if (_contract.IsGrandSlam())
            {
                return bonus + (_isVulnerable ? GrandSlamBonusVulnerable : GrandSlamBonusNonVulnerable);
            }
            else
            {
                return bonus;
            }
        }

        /// <summary>
        /// Doubled scoring. Two spades doubled with 9 tricks, non-vulnerable: contracted
        /// 2*2*30=120, overtricks 1 worth 100, total 120+50+100=270; 120 is game, so 270+300=570.
        /// </summary>
        int CalculateDoubledScore()
        {
            if (_contract.IsMade())
            {
                int overTricks;
                int trickRenumeration;

                int contractLevel = (int)_contract.Level;
                // Unlike the undoubled path, this counts only the tricks beyond the contract
                // level.
                overTricks = (int)_contract.TricksMade - (int)_contract.Level - TricksBase;

                switch (_contract.Denomination)
                {
                    case Denomination.Clubs:
                        {
                            //Aufgrund der Umrechnung Level*Faktor*20 kann Faktor immer 2 sein
                            trickRenumeration = DoubledFactor * contractLevel * ClubTrick;
                            return GetTrickRenumerationWithBonus(trickRenumeration, trickRenumeration + DoubledBonus + CalculateDoubledOvertricks(overTricks));
                        }
                    case Denomination.Diamonds:
                        {
                            trickRenumeration = DoubledFactor * contractLevel * DiamondTrick;
                            return GetTrickRenumerationWithBonus(trickRenumeration, trickRenumeration + DoubledBonus + CalculateDoubledOvertricks(overTricks));
                        }
                    case Denomination.Hearts:
                        {
                            trickRenumeration = DoubledFactor * contractLevel * HeartTrick;
                            return GetTrickRenumerationWithBonus(trickRenumeration, trickRenumeration + DoubledBonus + CalculateDoubledOvertricks(overTricks));
                        }
                    case Denomination.Spades:
                        {
                            trickRenumeration = DoubledFactor * contractLevel * SpadeTrick;
                            return GetTrickRenumerationWithBonus(trickRenumeration, trickRenumeration + DoubledBonus + CalculateDoubledOvertricks(overTricks));
                        }
                    case Denomination.NoTrump:
                        {
                            // The no-trump addition is doubled along with the trick points.
                            trickRenumeration = DoubledFactor * contractLevel * NoTrumpTrick + DoubledFactor * NoTrumpAddition;
                            return GetTrickRenumerationWithBonus(trickRenumeration, trickRenumeration + DoubledBonus + CalculateDoubledOvertricks(overTricks));
                        }
                    default:
                        {
                            throw new System.InvalidOperationException("Invalid denomination");
                        }
                }
            }
            else
            {
                // A failed doubled contract ignores denomination and uses only the down-trick
                // schedule.
                return CalculateDoubledDownTricks();
            }
        }

        /// <summary>
        /// Plain multiplication by the vulnerability rate; redoubled callers pass twice the
        /// overtrick count.
        /// </summary>
        int CalculateDoubledOvertricks(int overTricks)
        {
            if (!_isVulnerable)
            {
                return overTricks * DoubledOvertrickNonVulnerable;
            }
            else
            {
                return overTricks * DoubledOvertrickVulnerable;
            }
        }

        /// <summary>
        /// Returns a non-positive penalty built in tiers. Vulnerable, 3 down: 200+300+300 gives
        /// -800. Non-vulnerable, 4 down: 100+2*200+300 gives -800.
        /// </summary>
        int CalculateDoubledDownTricks()
        {
            // Guards against charging the first-trick penalty when nothing was lost.
            if (_contract.DownTricks() == 0)
            {
                return 0;
            }

            int penalty = 0;

            penalty += _isVulnerable ? FirstDoubledDownTrickVulnerable : FirstDoubledDownTrickNonVulnerable;
            if (_isVulnerable)
            {
                penalty += CalculateSecondDoubledDownTricks(RepeatSecondDoubledDownTrickVulnerable, SecondDoubledDownTrickVulnerable);
                // The loop runs for the down tricks left after the first and the second-tier ones;
                // its upper bound is below 1 for small counts, so it adds nothing then.
                for (int trick = 1; trick <= _contract.DownTricks() - 1 - RepeatSecondDoubledDownTrickVulnerable; trick++)
                {
                    penalty += FurtherDoubledDownTrickVulnerable;
                }
            }
            else
            {
                penalty += CalculateSecondDoubledDownTricks(RepeatSecondDoubledDownTrickNonVulnerable, SecondDoubledDownTrickNonVulnerable);
                for (int trick = 1; trick <= _contract.DownTricks() - 1 - RepeatSecondDoubledDownTrickNonVulnerable; trick++)
                {
                    penalty += FurtherDoubledDownTrickNonVulnerable;
                }
            }
            return -1 * penalty;
        }

        /// <summary>
        /// Charges up to repeat down tricks after the first at doubledDownScore. If fewer tricks
        /// were lost, it charges only DownTricks-1 of them, which is zero for one down.
        /// </summary>
        int CalculateSecondDoubledDownTricks(int repeat, int doubledDownScore)
        {
            int score;
            if (repeat + 1 <= _contract.DownTricks())
            {
                score = doubledDownScore * repeat;
            }
            else
            {
                // For example, non-vulnerable with 2 down: repeat is 2, so 3 <= 2 fails and the
                // charge is 200*(2-1)=200.
                score = doubledDownScore * (_contract.DownTricks() - 1);
            }
            return score;
        }

        /// <summary>
        /// Redoubled scoring, which applies RedoubledFactor to contracted points, the doubled bonus
        /// and the overtrick count. One club redoubled with 7 tricks, non-vulnerable: 2*2*20=80,
        /// total 80+100+0=180, below game, so 180+50=230.
        /// </summary>
        int CalculateRedoubledScore()
        {
            if (_contract.IsMade())
            {
                int contractLevel = (int)_contract.Level;
                int trickRenumeration, overTricks;
                overTricks = (int)_contract.TricksMade - (int)_contract.Level - TricksBase;

                switch (_contract.Denomination)
                {
                    case Denomination.Clubs:
                        {
                            trickRenumeration = RedoubledFactor * DoubledFactor * contractLevel * ClubTrick;
                            // The overtrick count is doubled before CalculateDoubledOvertricks
                            // applies the doubled per-trick rate.
                            return GetTrickRenumerationWithBonus(trickRenumeration, trickRenumeration + RedoubledFactor * DoubledBonus + CalculateDoubledOvertricks(RedoubledFactor * overTricks));
                        }
                    case Denomination.Diamonds:
                        {
                            trickRenumeration = RedoubledFactor * DoubledFactor * contractLevel * DiamondTrick;
                            return GetTrickRenumerationWithBonus(trickRenumeration, trickRenumeration + RedoubledFactor * DoubledBonus + CalculateDoubledOvertricks(RedoubledFactor * overTricks));
                        }
                    case Denomination.Hearts:
                        {
                            trickRenumeration = RedoubledFactor * DoubledFactor * contractLevel * HeartTrick;
                            return GetTrickRenumerationWithBonus(trickRenumeration, trickRenumeration + RedoubledFactor * DoubledBonus + CalculateDoubledOvertricks(RedoubledFactor * overTricks));
                        }
                    case Denomination.Spades:
                        {
                            trickRenumeration = RedoubledFactor * DoubledFactor * contractLevel * SpadeTrick;
                            return GetTrickRenumerationWithBonus(trickRenumeration, trickRenumeration + RedoubledFactor * DoubledBonus + CalculateDoubledOvertricks(RedoubledFactor * overTricks));
                        }
                    case Denomination.NoTrump:
                        {
                            trickRenumeration = RedoubledFactor * DoubledFactor * contractLevel * NoTrumpTrick + NoTrumpAddition * RedoubledFactor * DoubledFactor;
                            return GetTrickRenumerationWithBonus(trickRenumeration, trickRenumeration + RedoubledFactor * DoubledBonus + CalculateDoubledOvertricks(RedoubledFactor * overTricks));
                        }
                    default:
                        {
                            throw new System.InvalidOperationException("Invalid denomination");
                        }
                }
            }
            else
            {
                // A failed redoubled contract scores exactly twice the doubled penalty for the
                // same number of down tricks.
                return RedoubledFactor * CalculateDoubledDownTricks();
            }
        }
    }
}
