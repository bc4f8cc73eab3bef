/*
 * Models one bridge table, identified by its section letters plus its table number, with its
 * rounds, its Bridgemate devices and settings shared by all of them. Pending work is signalled
 * through request flags and two round numbers where zero means nothing is pending. HasClientUpdate
 * and HasSpecialUpdate summarise these flags. Equality, hashing and the key all rest on the
 * section and number pair.
 */
using BM3Infrastructure.Enums;

namespace BellaLin.Bridgemate3.Infrastructure.Models;

public class BridgeTableModel : Model, IEquatable<BridgeTableModel>
{
    /// <summary>
    /// Zero in UpdateFromRound or DeleteMovementFromRound means no update and no movement deletion
    /// are pending.
    /// </summary>
    public const int NoUpdates = 0;
    /// <summary>
    /// IsGhostTable compares table numbers against this value.
    /// </summary>
    public const int GhostTableThreshold = 3501;
    private string? _sectionLetterId;
    private int _tableNumberId;
    private int _updateFromRound;
    private int _deleteMovementFromRound;

    /// <summary>
    /// Chains to the parameterless constructor first, so the rounds, devices and settings
    /// collections exist before the identity is set.
    /// </summary>
    public BridgeTableModel(string? sectionLetters, int tableNumber) : this()
    {
        SectionLetterId = sectionLetters;
        TableNumberId = tableNumber;
    }
    public BridgeTableModel()
    {
        Rounds = new RoundListModel();
        Bridgemates = new BridgemateListModel();
        SettingsForAllBridgemates = new Dictionary<string, string?>();
    }
    
    public string? SectionLetterId { get => _sectionLetterId; set => _sectionLetterId = value; }
    
    public int TableNumberId { get => _tableNumberId; set => _tableNumberId = value; }
    
    public int GroupNumber { get; set; }

    /// <summary>
    /// Reads true whenever UpdateFromRound is non-zero. Setting false resets it to NoUpdates, and
    /// setting true does nothing, so an update is raised only by assigning UpdateFromRound.
    /// </summary>
    public override bool HasClientUpdate { get => UpdateFromRound != BridgeTableModel.NoUpdates ; set { if (!value) _updateFromRound = BridgeTableModel.NoUpdates; } }
    
    public int UpdateFromRound { get => _updateFromRound; set => _updateFromRound = value; }
    
    public int DeleteMovementFromRound
    {
        get => _deleteMovementFromRound; set => _deleteMovementFromRound = value;
    }

    /// <summary>
    /// The number is left-aligned in a field two characters wide: section "A" with table 5 gives
    /// "A5 ", and table 12 gives "A12".
    /// </summary>
    public string?  FormattedLabel => $"{SectionLetterId}{TableNumberId,-2}";

    public bool DeletionRequested { get; set; }
    public bool SettingsUpdateRequested { get; set; }
    public bool ResetRequested { get; set; }
    public bool MovementDeletionRequested => DeleteMovementFromRound != NoUpdates;
    public bool HasNamesChangesOnly { get; set; }
    public bool KeepAliveUpdateRequested { get; set; }
    /// <summary>
    /// HasNamesChangesOnly and KeepBridgematesAlive are not part of this check.
    /// </summary>
    public bool HasSpecialUpdate => DeletionRequested || SettingsUpdateRequested || ResetRequested || MovementDeletionRequested || KeepAliveUpdateRequested;

    public bool KeepBridgematesAlive { get; set; }
    public RoundListModel Rounds { get; set; }
    public Dictionary<string, string?> SettingsForAllBridgemates { get; set; }
    public BridgemateListModel Bridgemates { get; set; }
    /// <summary>
    /// The key is the same section and number pair that Equals compares.
    /// </summary>
    public override object? Key => (SectionLetterId, TableNumberId);

    public MovementListModel GetMovements()
    {
        // Flattens the movements of all rounds, in round order, into a new list.
        return new MovementListModel(Rounds.SelectMany(round => round.Movements));
    }

    public void SetMovements(RoundListModel rounds)
    {
        Rounds = rounds;
    }

    public void AddBridgemate(Dictionary<string, string?> settings, B3I_Direction direction = B3I_Direction.North)
    {
        // The device takes the table's section, number and current KeepBridgematesAlive value at
        // creation. Later changes on the table do not reach devices that were already added.
        var bm = new BridgemateModel(BridgemateModel.ConnectionMode.NotSet, KeepBridgematesAlive) { SectionLetterId = SectionLetterId, TableNumberId = TableNumberId, Direction = direction};
        bm.Settings = new BridgemateSettingsModel(SectionLetterId, TableNumberId, direction, settings);
        Bridgemates.Add(bm);
    }

    public RoundModel? GetRound(int roundNumber)
    {
        // Returns null when no round has this number and throws when two rounds share it.
        return Rounds.SingleOrDefault(round => round.RoundId == roundNumber);
    }

    public BridgemateModel? GetBridgemate(B3I_Direction direction = B3I_Direction.North)
    {
        // The direction defaults to North. Returns null when no device is seated there and throws
        // if two are.
        return Bridgemates.SingleOrDefault(bm => bm.Direction == direction);
    }

    /// <summary>
    /// Ghost tables have a tableNumber >= GhostTableThreshold
    /// </summary>
    public bool IsGhostTable()
    {
        return TableNumberId >= GhostTableThreshold;
    }
    public  bool Equals(BridgeTableModel? other)
    {
        if (other is null)
        { 
            // `this` is never null inside an instance method, so a null argument always gives
            // false.
            return this is null;
        }

        return other.TableNumberId == TableNumberId && other.SectionLetterId == SectionLetterId;
    }
    /// <summary>
    /// A non-null object of another type returns false.
    /// </summary>
    public override bool Equals(object? obj) => Equals(obj as BridgeTableModel);

    /// <summary>
    /// Tables with equal section and number share a number, so hashing matches Equals. The same
    /// number in different sections collides but still compares unequal.
    /// </summary>
    public override int GetHashCode() => TableNumberId;

    /// <summary>
    /// Unlike FormattedLabel, the number is not padded here.
    /// </summary>
    public override string ToString() => $"{SectionLetterId}{TableNumberId}";
}
