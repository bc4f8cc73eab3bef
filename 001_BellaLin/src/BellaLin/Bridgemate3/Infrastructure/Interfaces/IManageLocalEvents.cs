/*
 * Declares asynchronous registration and unregistration of a local section for hybrid play, each
 * reporting success as a bool.
 */
using System.Threading.Tasks;

namespace BellaLin.Bridgemate3.Infrastructure.Interfaces
{
    public interface IManageLocalEvents
    {
        Task<bool> RegisterLocalSectionForHybridPlay(string sectionLetter, string onlineEventGuid, int roundDuration);
        Task<bool> UnregisterLocalSectionForHybridPlay(string sectionLetter);
    }
}
