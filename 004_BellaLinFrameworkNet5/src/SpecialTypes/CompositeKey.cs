using System;

namespace BellaLin.Framework.Net5.SpecialTypes
{
    /// <summary>
    /// Dictionary key of two numbers, equal by value; (a, b) differs from (b, a).
    /// </summary>
    public record CompositeKey(int Key1, int Key2);

    /// <summary>
    /// Key of two numbers stored smallest first, so (a, b) equals (b, a).
    /// </summary>
    public record OrderedCompositeKey
    {
        public OrderedCompositeKey(int key1, int key2)
        {
            Key1 = Math.Min(key1, key2);
            Key2 = Math.Max(key1, key2);
        }

        public int Key1 { get; }
        public int Key2 { get; }
    }
}
