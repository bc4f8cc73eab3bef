/*
 * Wraps one ScoreMethodFlags value behind a private constructor, so apart from default, instances
 * come only from the static factories or from the explicit cast. The cast sends each accepted flag
 * to its factory and throws for anything else, and the implicit cast gives the stored flag back.
 * Equality, hashing and the == and != operators all compare just that stored flag.
 */
namespace BellaLin.Bridge.Net5.Interfaces
{
    public struct VictoryPointsScoreMethod : System.IEquatable<VictoryPointsScoreMethod>
    {
        #region Statics

        public static VictoryPointsScoreMethod Classic()
        {
            return new VictoryPointsScoreMethod(ScoreMethodFlags.VPClassic);
        }

        public static VictoryPointsScoreMethod Continuous()
        {
            return new VictoryPointsScoreMethod(ScoreMethodFlags.VPContinuous);
        }

        public static VictoryPointsScoreMethod Discrete()
        {
            return new VictoryPointsScoreMethod(ScoreMethodFlags.VPDiscrete);
        }

        public static VictoryPointsScoreMethod NBB2013()
        {
            return new VictoryPointsScoreMethod(ScoreMethodFlags.VPNBB2013);
        }

        public static VictoryPointsScoreMethod Patton()
        {
            return new VictoryPointsScoreMethod(ScoreMethodFlags.Patton);
        }

        /// <summary>
        /// Stores TeamImp; the explicit cast also routes BoardAMatch here, so casting BoardAMatch
        /// to this struct and back yields TeamImp rather than BoardAMatch.
        /// </summary>
        public static VictoryPointsScoreMethod NoVictoryPoints()
        {
            return new VictoryPointsScoreMethod(ScoreMethodFlags.TeamImp);
        }

        public static VictoryPointsScoreMethod NotSet()
        {
            return new VictoryPointsScoreMethod(ScoreMethodFlags.NotSet);
        }

        /// <summary>
        /// Only the exact single values listed are accepted; a combined flag value or any other
        /// method, such as MatchPoint, throws InvalidOperationException.
        /// </summary>
        public static explicit operator VictoryPointsScoreMethod(ScoreMethodFlags scoreMethod)
        {
            switch (scoreMethod)
            {
                case ScoreMethodFlags.VPClassic:
                    return Classic();
                case ScoreMethodFlags.VPContinuous:
                    return Continuous();
                case ScoreMethodFlags.VPDiscrete:
                    return Discrete();
                case ScoreMethodFlags.VPNBB2013:
                    return NBB2013();
                case ScoreMethodFlags.TeamImp:
                case ScoreMethodFlags.BoardAMatch:
                    return NoVictoryPoints();
                case ScoreMethodFlags.Patton:
                    return Patton();
                case ScoreMethodFlags.NotSet:
                    return NotSet();
                default:
                    throw new System.InvalidOperationException(string.Format(
                        "The value {0} cannot be cast to a VictoryPointsScoreMethod", scoreMethod));
            }
        }

        public static implicit operator ScoreMethodFlags(VictoryPointsScoreMethod scoreMethod)
        {
            return scoreMethod.ScoreMethod;
        }

        #endregion Statics

        #region Private fields

        /// <summary>
        /// The struct's only state; default(VictoryPointsScoreMethod) leaves it at the zero value
        /// of ScoreMethodFlags.
        /// </summary>
        private ScoreMethodFlags _scoreMethod;

        #endregion Private fields

        #region Constructors

        /// <summary>
        /// Private, so outside code obtains instances only through the factories, the cast or
        /// default.
        /// </summary>
        private VictoryPointsScoreMethod(ScoreMethodFlags scoreMethod)
        {
            _scoreMethod = scoreMethod;
        }

        #endregion Constructors

        #region Public properties

        public ScoreMethodFlags ScoreMethod
        {
            get { return _scoreMethod; }
        }

        #endregion Public properties

        #region standard overrides

        /// <summary>
        /// Uses the flag's integer value, so two instances that are equal by Equals always share a
        /// hash code.
        /// </summary>
        public override int GetHashCode()
        {
            return (int)ScoreMethod;
        }

        /// <summary>
        /// Returns false for null and for any other type, including a boxed ScoreMethodFlags with
        /// the same value, even though that value converts to this struct by cast.
        /// </summary>
        public override bool Equals(object obj)
        {
            if (!(obj is VictoryPointsScoreMethod))
            {
                return false;
            }
            return Equals((VictoryPointsScoreMethod)obj);
        }

        #endregion standard overrides

        #region IEquatable<VictoryPointsScoreMethod> Members

        public bool Equals(VictoryPointsScoreMethod other)
        {
            return ScoreMethod == other.ScoreMethod;
        }

        #endregion IEquatable<VictoryPointsScoreMethod> Members

        #region Operators

        /// <summary>
        /// Both operators delegate to Equals, so they compare only the stored flag.
        /// </summary>
        public static bool operator ==(VictoryPointsScoreMethod left, VictoryPointsScoreMethod right)
        {
            return left.Equals(right);
        }

        public static bool operator !=(VictoryPointsScoreMethod left, VictoryPointsScoreMethod right)
        {
            return !left.Equals(right);
        }

        #endregion Operators
    }
}
