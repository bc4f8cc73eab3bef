/*
 * Describes a scoring group: an id that is also its Key, the scoring method, and the sections and
 * hand records that belong to it. Name joins the letters of its sections.
 */
using BM3Infrastructure.Enums;
using System.Linq;
using System.Text.Json.Serialization;

namespace BellaLin.Bridgemate3.Infrastructure.Models;

public class ScoringGroupModel : Model
{
    public ScoringGroupModel(int id, ScoringTypes scoringType) : this()
    {
        this.ScoringGroupId = id;
        this.ScoringGroupMethod = scoringType;
    }

    /// <summary>
    /// Creates the empty lists so Sections and HandRecords are not null before deserialized data
    /// fills them.
    /// </summary>
    [JsonConstructor]
    protected ScoringGroupModel()
    {
        this.Sections = new SectionListModel();
        this.HandRecords = new HandRecordListModel();
    }

    private int _scoringGroupId;
    public int ScoringGroupId
    {
        get { return _scoringGroupId; }
        set { _scoringGroupId = value; }
    }

    private ScoringTypes _scoringGroupMethod;
    public ScoringTypes ScoringGroupMethod
    {
        get { return _scoringGroupMethod; }
        set { _scoringGroupMethod = value; }
    }

    public SectionListModel Sections { get; set; }

    public HandRecordListModel HandRecords { get; set; }

    public override object Key
    {
        get { return this.ScoringGroupId; }
    }

    /// <summary>
    /// Sections A and B give "A+B"; with no sections DefaultIfEmpty yields a single empty string,
    /// so Name is empty rather than null.
    /// </summary>
    public string? Name => string.Join("+", this.Sections.Select(s => s.SectionLetterId).DefaultIfEmpty(""));
}
