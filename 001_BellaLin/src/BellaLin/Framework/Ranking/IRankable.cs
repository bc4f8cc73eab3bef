namespace BellaLin.Framework.Ranking;

/// <summary>
/// An entry that a ranking ranks by its RankableProperty.
/// </summary>
public interface IRankable<T>
{
    bool HasSharedRank { get; set; }
    bool HasSharedRankInSubGroup { get; set; }
    int Rank { get; set; }
    int SubGroupNumber { get; set; }
    int RankInSubGroup { get; set; }
    string? CustomSort { get; set; }
    string Identifier { get; }
    T RankableProperty { get; set; }
}
