/*
 * Holds one RoundModel per round number and can build them from a flat set of movements by
 * grouping on round. GetRound finds one round by number, and GetMovements collects the movement
 * each round has for a chosen moment into a new list.
 */
using BM3Infrastructure.Enums;
using System.Collections.Generic;
using System.Linq;

namespace BellaLin.Bridgemate3.Infrastructure.Models
{
    public class RoundListModel : ModelList<RoundModel>
    {
        public RoundListModel()
            : base() { }

        public RoundListModel(IEnumerable<RoundModel> rounds)
            : base(rounds) { }

        /// <summary>
        /// Creates a collection of RoundModels from a collection of MovementsModel.
        /// </summary>
        /// <param name="movements"></param>
        public RoundListModel(IEnumerable<MovementModel> movements)
            : base()
        {
            // The grouping key is RoundId alone, so movements from different sections or tables
            // that share a round number go into the same RoundModel.
            var moves = movements.GroupBy(movement => movement.RoundId)
                .Select(movementsByRound =>
                new
                {
                    RoundNumber = movementsByRound.Key,
                    Movements = movementsByRound.ToList()
                });

            foreach (var move in moves)
            {
                // The round's section letters and table number come from the first movement of its
                // group; the section and table values of the other movements in the group are not
                // checked.
                var firstMove = move.Movements.First();
                var letters = firstMove.SectionLetterId;
                var tableId = firstMove.TableNumberId;
                var round = new RoundModel()
                {
                    SectionLetterId = letters,
                    TableNumberId = tableId,
                    RoundId = move.RoundNumber,
                    Movements = new MovementListModel(move.Movements),
                };
                Add(round);
            }
        }

        public RoundModel GetRound(int roundNumber)
        {
            // Returns null when no round has the number and throws when two rounds carry the same
            // number.
            return this.SingleOrDefault(r => r.RoundId == roundNumber);
        }

        public MovementListModel GetMovements(B3I_Moment moment = B3I_Moment.DuringPlay)
        {
            // GetMovement returns null for a round with no movement at that moment, so such rounds
            // pass null into the new list.
            return new MovementListModel(this.Select(r => r.GetMovement(moment)));
        }
    }
}
