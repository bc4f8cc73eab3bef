/*
 * Asks for a database export with a dataless request built on EmptyDataPayload.
 */
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Requests
{
    public class ExportDatabaseRequest : EmptyDataPayload
    {
        public ExportDatabaseRequest()
        {
        }
    }
}
