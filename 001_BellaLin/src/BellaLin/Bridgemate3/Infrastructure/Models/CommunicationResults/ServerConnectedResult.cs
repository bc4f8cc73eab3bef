/*
 * Connection result whose IsConnected is fixed at construction as the inverse of HasError on the
 * given code. A later SetException changes ResultCode and Success but leaves IsConnected as it
 * was.
 */
using BM3Infrastructure.Enums;
using BellaLin.Bridgemate3.Infrastructure.Extensions;
using static BellaLin.Bridgemate3.Infrastructure.ValueTypes.ServerInfo;

namespace BellaLin.Bridgemate3.Infrastructure.Models.CommunicationResults
{
    public class ServerConnectedResult : CompositeCommunicationResult
    {
        public ServerConnectedResult(BridgemateServerType serverType, ResultCode resultCode) : base(serverType, resultCode)
        {
            IsConnected = !resultCode.HasError();
        }

        public bool IsConnected { get; private set; }
    }
}
