/*
 * Wraps exactly one ScoreMethodFlags value, so a single scoring method is carried rather than a
 * combination. The constructor rejects values that HasSingleValue refuses, and the factory methods
 * give the common methods. The explicit cast from flags folds the VP variants and Patton into
 * TeamImp before that check. Equality and hashing use the flag value alone.
 */
namespace BellaLin.Bridge.Net5.Interfaces
{
    using System;
    using Framework.Net5.Extensions;

    public struct SingleScoreMethod : IEquatable<SingleScoreMethod>
    {
        private ScoreMethodFlags _scoreMethod;

        public static SingleScoreMethod MatchPoint()
        {
            return new SingleScoreMethod(ScoreMethodFlags.MatchPoint);
        }

        public static SingleScoreMethod ButlerImp()
        {
            return new SingleScoreMethod(ScoreMethodFlags.ButlerIMP);
        }

        public static SingleScoreMethod CrossImp()
        {
            return new SingleScoreMethod(ScoreMethodFlags.XIMP);
        }

        public static SingleScoreMethod TeamImp()
        {
            return new SingleScoreMethod(ScoreMethodFlags.TeamImp);
        }

        public static SingleScoreMethod BoardAMatch()
        {
            return new SingleScoreMethod(ScoreMethodFlags.BoardAMatch);
        }

        /// <summary>
        /// Only the five listed values are remapped; any other value, including a combination of
        /// flags, goes through the constructor and may throw ArgumentException.
        /// </summary>
        public static explicit operator SingleScoreMethod(ScoreMethodFlags scoreMethod)
        {
            switch (scoreMethod)
            {
                case ScoreMethodFlags.VPClassic:
                case ScoreMethodFlags.VPNBB2013:
                case ScoreMethodFlags.VPDiscrete:
                case ScoreMethodFlags.VPContinuous:
                case ScoreMethodFlags.Patton:
                    return new SingleScoreMethod(ScoreMethodFlags.TeamImp);
            }

            return new SingleScoreMethod(scoreMethod);
        }

        public static implicit operator ScoreMethodFlags(SingleScoreMethod scoreMethod)
        {
            return scoreMethod.ScoreMethod;
        }

        /// <summary>
        /// default(SingleScoreMethod) skips this check and holds the flag value 0.
        /// </summary>
        public SingleScoreMethod(ScoreMethodFlags scoreMethod)
        {
            if (!((int)scoreMethod).HasSingleValue())
            {
                throw new ArgumentException($"The scoremethod parameter {scoreMethod} has more than one flag set.");
            }

            this._scoreMethod = scoreMethod;
        }

        public ScoreMethodFlags ScoreMethod => this._scoreMethod;

        /// <summary>
        /// The hash is the flag's integer value, which agrees with Equals comparing only that
        /// value.
        /// </summary>
        public override int GetHashCode()
        {
            return (int)this.ScoreMethod;
        }

        public override bool Equals(object obj)
        {
            if (!(obj is SingleScoreMethod))
            {
                return false;
            }

            return this.Equals((SingleScoreMethod)obj);
        }

        public bool Equals(SingleScoreMethod other)
        {
            return this.ScoreMethod == other.ScoreMethod;
        }

        public static bool operator ==(SingleScoreMethod left, SingleScoreMethod right)
        {
            return left.Equals(right);
        }

        public static bool operator !=(SingleScoreMethod left, SingleScoreMethod right)
        {
            return !left.Equals(right);
        }
    }
}
