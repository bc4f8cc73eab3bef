/*
 * Flattens a two-level dictionary into a ParticipantListModel. The outer key is a section id, and
 * the inner key is a tuple of a number and a scoring side. Each inner entry becomes one
 * participant holding its two players.
 */
using BellaLin.Bridge.Net5.Interfaces;
using BellaLin.Bridgemate3.Infrastructure.Models;
using BellaLin.Framework.Net5.Extensions;
using BM3Infrastructure.Enums;

namespace BellaLin.Bridgemate3.Infrastructure.Helpers
{
    public static class Conversions
    {
        public static ParticipantListModel ConvertToParticipants(Dictionary<string, Dictionary<(int, B3I_ScoringSide), Dictionary<PlayerInPairDirection, PlayerModel>>> pairsDic)
        {
            ParticipantListModel result = new();
            foreach (KeyValuePair<string, Dictionary<(int, B3I_ScoringSide), Dictionary<PlayerInPairDirection, PlayerModel>>> pairsPerSection in pairsDic)
            {
                string sectionId = pairsPerSection.Key;
                // Each tuple key's Item1 and Item2 are passed straight to the ParticipantModel
                // constructor, after the section id taken from the outer key.
                foreach (KeyValuePair<(int, B3I_ScoringSide), Dictionary<PlayerInPairDirection, PlayerModel>> pair in pairsPerSection.Value)
                {
                    ParticipantModel newParticipant = new(sectionId, pair.Key.Item1, pair.Key.Item2)
                    {
                        NorthOrEastPlayer = pair.Value.SafeGet(PlayerInPairDirection.NorthOrEast),
                        SouthOrWestPlayer = pair.Value.SafeGet(PlayerInPairDirection.SouthOrWest)
                    };
                    // Participants are appended in dictionary enumeration order, section by
                    // section. An empty outer dictionary returns an empty list.
                    result.Add(newParticipant);
                }
            }
            return result;
        }

    }
}
