/*
 * Sync states between the server and the scoring file, with zero meaning unset.
 */
namespace BM3Infrastructure.Enums;

public enum ServerSyncStatus
{
    NotSet = 0,
    Synced = 1,
    Unknown = 2,
    ServerEmpty = 3,
    ScoringFileEmpty = 4,
    SubSet = 5,
    UnknownTables = 6,
    NotSynced = 7,
}
