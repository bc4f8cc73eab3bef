/*
 * Holds the outcome of a call to a Bridgemate server: the server type, a result code and an
 * optional exception. Success is derived from the code. The code starts as Executed unless a
 * constructor sets it.
 */
using BM3Infrastructure.Enums;
using BellaLin.Bridgemate3.Infrastructure.Extensions;
using static BellaLin.Bridgemate3.Infrastructure.ValueTypes.ServerInfo;

namespace BellaLin.Bridgemate3.Infrastructure.Models.CommunicationResults
{
    public abstract class CompositeCommunicationResult
    {
        protected CompositeCommunicationResult(BridgemateServerType serverType)
        {
            ServerType = serverType;
        }
        protected CompositeCommunicationResult(BridgemateServerType serverType, ResultCode resultCode)
        {
            ServerType = serverType;
            ResultCode = resultCode;
        }


        public BridgemateServerType ServerType { get; }
        public Exception? Exception { get; private set; }
        public bool HasException => Exception != null;
        /// <summary>
        /// Success is read from the current ResultCode each time, so it follows any later
        /// SetException call.
        /// </summary>
        public bool Success { get => !ResultCode.HasError(); }
        public ResultCode ResultCode { get; private set; } = ResultCode.Executed;

        /// <summary>
        /// The exception and the code are replaced together, so HasException and Success change at
        /// the same moment.
        /// </summary>
        public void SetException(ResultCode resultCode, Exception ex)
        {
            Exception = ex;
            ResultCode = resultCode;
        }
    }
}
