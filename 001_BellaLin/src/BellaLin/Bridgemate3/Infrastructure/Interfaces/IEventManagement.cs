/*
 * Declares asynchronous deletion of one event, identified by GUID and full path.
 */
using System.Threading.Tasks;

namespace BellaLin.Bridgemate3.Infrastructure.Interfaces
{
    public interface IEventManagement
    {
        Task<bool> DeleteEvent(string eventGuid, string fullPath);
    }
}
