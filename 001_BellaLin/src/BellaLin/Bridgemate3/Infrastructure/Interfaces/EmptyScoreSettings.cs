/*
 * Supplies fixed score settings: each settable property reads as false, 0 or
 * DateScoreCalculationOption.NotSet and throws NotImplementedException when assigned, so no value
 * can be changed.
 */
namespace BellaLin.Bridgemate3.Infrastructure.Interfaces
{
    public class EmptyScoreSettings : IScoreSettings
    {
        public bool AcceptBackupScores
        {
            get => false;
            set => throw new NotImplementedException();
        }

        public bool PushBackupScoresToServer
        {
            get => false;
            set => throw new NotImplementedException();
        }

        public bool GiveAverageIfNoComparableScores
        {
            get => false;
            set => throw new NotImplementedException();
        }

        public DateScoreCalculationOption DateScoreCalculationOption
        {
            get => DateScoreCalculationOption.NotSet;
            set => throw new NotImplementedException();
        }

        /// <summary>
        /// Unlike the other members, reading DefaultSettings throws, so no default IScoreSettings
        /// is ever returned.
        /// </summary>
        public IScoreSettings DefaultSettings => throw new NotImplementedException();

        /// <summary>
        /// Reads 0 every time; the value is fixed, not stored.
        /// </summary>
        public int AveragePlusButlerImps { 
            get=>0;
            set=>throw new NotImplementedException(); 
        }

        public int AveragePlusCrossImps {
            get => 0;
            set => throw new NotImplementedException();
        }

        public bool ShowTotalCrossImps { 
            get => false;
            set => throw new NotImplementedException();
        }
    }
}
