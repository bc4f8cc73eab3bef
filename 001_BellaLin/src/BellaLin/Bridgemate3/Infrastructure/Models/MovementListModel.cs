/*
 * Typed list of movements, built empty or from any sequence, as GetMovements does when it flattens
 * rounds.
 */
using System.Collections.Generic;

namespace BellaLin.Bridgemate3.Infrastructure.Models;

public class MovementListModel : ModelList<MovementModel>
{
    public MovementListModel() : base()
    {
    }

    public MovementListModel(IEnumerable<MovementModel> movements) : base(movements)
    {
    }
}
