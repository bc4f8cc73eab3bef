namespace BM3Infrastructure.Enums;

/// <summary>
/// Families sit in numeric blocks with unassigned gaps between them. Add new types in a gap without
/// renumbering existing ones.
/// </summary>
public enum ScoringTypes
{
    NotSetOrDefault     = 0,     //  0    NotSetOrDefault

    MatchPoints = 10,    //  10    MatchPoints
    IMP2_Weighted = 20,    //  20    IMP2Weighted
    IMP2_10Percent = 21,    //  21    IMP210Percent
    IMP2_NoCorrection = 22,    //  22    IMP2 No Correction
    // 23 - 24 Unassigned
    IMP3_Weighted = 25,    //  25    IMP3 Weighted
    IMP3_10Percent = 26,    //  26    IMP3 10% Override
    IMP3_NoCorrection = 27,    //  27    IMP3 No Correction
    // 28 - 29 Unassigned
    XIMP2_Total = 30,    //  30    XIMP2_Total
    XIMP2_Average = 31,    //  31    XIMP2_Average
    // 32 - 34 Unassigned
    XIMP3_Total = 35,    //  35    XIMP3_Total
    XIMP3_Average = 36,    //  36    XIMP3_Average
    // 37 - 39 Unassigned
    TeamIMP = 40,    //  40    Team IMP
	TeamsVPDiscrete				= 50,	//  50    Teams Victory Point Discrete
	TeamsVPContinuous			= 51,	//  51    Teams Victory Point Continuous
    // 52 - 59 Unassigned
    Bam = 60,    //  Bam - each player has a different partner twice and opponents twice
	Patton						= 70,
}
