using System.Collections.Generic;
using System.Linq;
using BellaLin.Bridge.Net5.Domain;
using BellaLin.Bridge.Net5.Extensions;
using BellaLin.Bridgemate3.Infrastructure.Models;
using DomainTypes;

namespace BellaLin.Bridgemate3.Infrastructure.Common;

/// <summary>
/// A movement.
/// </summary>
public class BcsMovement : BridgeMovement
{
    public BcsMovement(string name, string parentSystemName, IEnumerable<RoundModel> rounds)
    {
        Name = name;
        ParentSystemName = parentSystemName;

        // One seating per round, kept in the order the rounds are given; an empty rounds list
        // gives an empty movement.
        Seatings = rounds.Select(static round => round.CreateSeating()).ToList();
        // Group numbers are assigned only after the whole list is built, so every seating is known
        // when the groups are worked out.
        Seatings.AssignBoardGroupNumbers();
    }


    public List<Seating> Seatings { get; set; }

    public override string ParentSystemName { get; set; }

    /// <summary>
    /// Gets the seatings list, optionally for a board group only.
    /// </summary>
    /// <param name="boardGroupNumber">Default gives back all seatings, an open list.</param>
    /// <returns>the seatings list</returns>
    public override List<Seating> GetSeatingsList(int? boardGroupNumber = null)
        => Seatings.Where(seating => boardGroupNumber == null || seating.BoardGroup == boardGroupNumber!.Value).ToList();
}
