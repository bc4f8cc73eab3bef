/*
 * Holds the immutable outcome of a player write: the communication result and any participations
 * returned with it.
 */
using BM3Infrastructure.Enums;

namespace BellaLin.Bridgemate3.Infrastructure.Models;

public sealed class PlayerWriteResult
{
    private PlayerWriteResult(CommunicationResult result, bool participationsAreExpanded, List<ParticipationModel> participations)
    {
        Result = result;
        ParticipationsAreExpanded = participationsAreExpanded;
        // A null list becomes empty, so Participations is never null.
        Participations = participations ?? [];
    }

    /// <summary>
    /// Participations are kept only on success. The expanded flag needs a non-empty list, so
    /// Success with an empty list gives false. Any other result goes through Failure and drops the
    /// list.
    /// </summary>
    public static PlayerWriteResult From(CommunicationResult result, List<ParticipationModel>? participations = null)
        => result == CommunicationResult.Success
            ? new PlayerWriteResult(CommunicationResult.Success, participations is not null && participations.Count > 0, participations)
            : Failure(result);

    /// <summary>
    /// Success passed in here becomes Failed, so a result built by Failure never reports Succeeded.
    /// </summary>
    public static PlayerWriteResult Failure(CommunicationResult result)
        => new(result == CommunicationResult.Success ? CommunicationResult.Failed : result, false, null);

    public CommunicationResult Result { get; }
    public bool Succeeded => Result == CommunicationResult.Success;
    public bool ParticipationsAreExpanded { get; }
    public List<ParticipationModel> Participations { get; }
}
