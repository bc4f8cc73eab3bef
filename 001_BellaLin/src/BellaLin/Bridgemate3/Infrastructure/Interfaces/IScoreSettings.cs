namespace BellaLin.Bridgemate3.Infrastructure.Interfaces
{
    /// <summary>
    /// Score-calculation options. DefaultSettings gives the baseline values to fall back on.
    /// </summary>
    public interface IScoreSettings
    {
        public bool AcceptBackupScores { get; set; }
        public bool PushBackupScoresToServer { get; set; }
        public bool GiveAverageIfNoComparableScores { get; set; }
        /// <summary>
        /// Controls which date is used for daily club-wide score calculation.
        /// Eligibility (which boards to include) is unchanged — this only affects
        /// which daily-accumulation bucket each board's score is added to.
        /// </summary>
        public DateScoreCalculationOption DateScoreCalculationOption { get; set; }

        public IScoreSettings DefaultSettings { get; }

        /// <summary>
        /// Values for average-plus results under Butler and cross IMP scoring.
        /// </summary>
        public int AveragePlusButlerImps { get; set; }
        public int AveragePlusCrossImps { get; set; }
        public bool ShowTotalCrossImps { get; set; }
    }
}
