/*
 * Initialization result that adds an initialized flag and a list of section infos to a connection
 * result. It is built either from a plain code or from a server update result.
 */
using BM3Infrastructure.Enums;
using static BellaLin.Bridgemate3.Infrastructure.ValueTypes.ServerInfo;

namespace BellaLin.Bridgemate3.Infrastructure.Models.CommunicationResults
{
    public class ServerInitializationResult : ServerConnectedResult
    {
        public ServerInitializationResult(BridgemateServerType serverType, ResultCode resultCode, bool isInitialized = false) : base(serverType, resultCode)
        {
            // A server that did not connect is never reported as initialized, whatever flag the
            // caller passes.
            IsInitialized = IsConnected ? isInitialized : false;
            SectionInfos = new List<SectionInfo>();
        }
        public ServerInitializationResult(ServerUpdatedResult updatedResult) : base(updatedResult.ServerType, updatedResult.ResultCode)
        {
            IsInitialized = true;
            // A null section list becomes an empty one, so SectionInfos is not null after either
            // constructor.
            SectionInfos = updatedResult.UpdatedSections ?? new List<SectionInfo>();

            // On a failed update the exception is copied across, together with the code the base
            // already took from the update.
            if (!updatedResult.Success)
            {
                SetException(ResultCode, updatedResult.Exception);
            }
        }
        public bool IsInitialized { get; }
        public List<SectionInfo> SectionInfos { get; set; }
    }
}
