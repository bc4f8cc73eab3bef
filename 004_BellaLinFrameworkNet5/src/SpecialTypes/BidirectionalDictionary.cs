using System.Collections.Generic;

namespace BellaLin.Framework.Net5.SpecialTypes
{
    /// <summary>
    /// The map BridgeMovement numbers its seatings in; it only adds to it.
    /// </summary>
    public class BidirectionalDictionary<TKey, TValue> : Dictionary<TKey, TValue>
    {
    }
}
