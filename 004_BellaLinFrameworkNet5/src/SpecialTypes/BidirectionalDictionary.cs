using System.Collections.Generic;

namespace BellaLin.Framework.Net5.SpecialTypes
{
    /// <summary>
    /// One-to-one map: a value can stand under one key only, so Add refuses a value already mapped.
    /// </summary>
    public class BidirectionalDictionary<TKey, TValue> : Dictionary<TKey, TValue>
    {
        private readonly Dictionary<TValue, TKey> _reverse = new Dictionary<TValue, TKey>();

        public new void Add(TKey key, TValue value)
        {
            _reverse.Add(value, key);
            base.Add(key, value);
        }
    }
}
