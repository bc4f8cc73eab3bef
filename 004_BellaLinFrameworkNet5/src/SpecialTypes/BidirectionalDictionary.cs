using System.Collections.Generic;

namespace BellaLin.Framework.Net5.SpecialTypes
{
    /// <summary>
    /// One-to-one map that looks up in both directions.
    /// </summary>
    public class BidirectionalDictionary<TKey, TValue> : Dictionary<TKey, TValue>
    {
        private readonly Dictionary<TValue, TKey> _reverse = new Dictionary<TValue, TKey>();

        public new void Add(TKey key, TValue value)
        {
            _reverse.Add(value, key);
            base.Add(key, value);
        }

        public TKey GetKey(TValue value) => _reverse[value];

        public bool TryGetKey(TValue value, out TKey key) => _reverse.TryGetValue(value, out key);
    }
}
