/*
 * Reboot result that holds only the server type. Its ResultCode keeps the base default, Executed,
 * unless SetException changes it.
 */
using static BellaLin.Bridgemate3.Infrastructure.ValueTypes.ServerInfo;

namespace BellaLin.Bridgemate3.Infrastructure.Models.CommunicationResults
{
    public class ServerRebootedResult : CompositeCommunicationResult
    {
        public ServerRebootedResult(BridgemateServerType serverType) : base(serverType)
        { }
    }
}
