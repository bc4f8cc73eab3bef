/*
 * Declares Wi-Fi scan start and stop, connecting and password storage; only StorePassword is
 * synchronous.
 */
using System.Threading.Tasks;

namespace BellaLin.Bridgemate3.Infrastructure.Interfaces
{
    public interface IWifiManagement
    {
        Task StartWifiScanning();
        Task StopWifiScanning();
        Task Connect();
        void StorePassword(string password);
    }
}
