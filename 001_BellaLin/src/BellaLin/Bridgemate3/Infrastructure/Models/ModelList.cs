/*
 * Keeps models in a dictionary keyed by each model's Key, so the list acts as a set by key. Add
 * refuses a second model with an equal Key, while AddOrReplace swaps in the new instance.
 * Contains, GetById and Remove all match by Key, not by reference. Enumeration and the int indexer
 * follow the dictionary's order, and GetOrdered gives Key order.
 */
using BellaLin.Framework.Net5.Interfaces;
using BellaLin.Framework.Net5.Logging;

namespace BellaLin.Bridgemate3.Infrastructure.Models;

public class ModelList<TModel> : ISet<TModel> where TModel : Model
{
    /// <summary>
    /// Static fields of a generic class exist once per closed type, so each ModelList&lt;TModel&gt;
    /// type has its own set of these loggers.
    /// </summary>
    protected static ILoggingService DebugLogger = LoggingProvider.GetLogger("DebugLogger");

    protected static ILoggingService ErrorLogger = LoggingProvider.GetLogger("ErrorLogger");

    protected static ILoggingService CompositeErrorLogger = new CompositeLogger(DebugLogger, ErrorLogger);

    public ModelList()
    {
        _itemsDic = new Dictionary<object, TModel>();
    }

    public ModelList(IEnumerable<TModel> models) : this()
    {
        // ToList takes a snapshot first. When the input has equal Keys, the first one is kept and
        // the later ones are dropped, because Add returns false.
        foreach (TModel item in models.ToList())
            Add(item);
    }

    public int Count => _itemsDic.Count;

    public bool IsReadOnly => false;

    /// <summary>
    /// Returns null for an unknown key. The id must equal a model's Key, such as the (section,
    /// table, round) tuple of a BoardModel.
    /// </summary>
    public TModel GetById(object id)
    {
        if (_itemsDic.ContainsKey(id))
            return _itemsDic[id];
        else
            return null;
    }

    /// <summary>
    /// The index follows the dictionary's enumeration order, not insertion or Key order, and
    /// ElementAt walks from the start on each call.
    /// </summary>
    public TModel this[int index] => _itemsDic.ElementAt(index).Value;

    public int AddRange(IEnumerable<TModel> items)
    {
        int addedCount = 0;
        foreach (TModel item in items)
        {
            if (Add(item))
            {
                ++addedCount;
            }
        }
        return addedCount;
    }

    public virtual IEnumerable<TModel> GetOrdered()
    {
        // Uses the default comparer on object keys, so keys must implement IComparable. Tuple keys
        // compare element by element.
        return this.OrderBy(model => model.Key);
    }

    /// <summary>
    /// Returns false on a duplicate Key and leaves the stored model in place. AddRange counts only
    /// the true results.
    /// </summary>
    public bool Add(TModel item)
    {
        if (item == null)
            throw new ArgumentNullException(nameof(item));

        if (_itemsDic.ContainsKey(item.Key))
            return false;

        _itemsDic.Add(item.Key, item);
        return true;
    }

    public UpdateAction AddOrReplace(TModel model)
    {
        // Because Contains matches by Key, a different instance with an equal Key replaces the
        // stored one. A null model reaches Add and throws ArgumentNullException.
        if (Contains(model))
        {
            this.Remove(model);
            this.Add(model);
            return UpdateAction.Replaced;
        }
        else
        {
            this.Add(model);
            return UpdateAction.Added;
        }
    }


    public void Clear()
    {
        _itemsDic.Clear();
    }

    public bool Contains(TModel item)
    {
        if (item == null)
            return false;

        return _itemsDic.ContainsKey(item.Key);
    }

    public bool ContainsKey(object key)
    {
        return _itemsDic.ContainsKey(key);
    }

    public void CopyTo(TModel[] array, int arrayIndex)
    {
        if (array == null)
            throw new ArgumentNullException(nameof(array));
        if (arrayIndex < 0)
            throw new ArgumentOutOfRangeException(nameof(arrayIndex));
        if (array.Rank > 1)
            throw new ArgumentException("array is multidimensional.");
        if ((array.Length - arrayIndex) < this.Count)
            throw new ArgumentException("Not enough elements after index in the destination array.");

        for (int i = 0; i < Count; ++i)
        {
            array.SetValue(this[i], i + arrayIndex);
        }
    }

    public void ExceptWith(IEnumerable<TModel> other)
    {
        throw new NotImplementedException();
    }

    public IEnumerator<TModel> GetEnumerator()
    {
        return _itemsDic.Values.GetEnumerator();
    }

    public void IntersectWith(IEnumerable<TModel> other)
    {
        throw new NotImplementedException();
    }

    public bool IsProperSubsetOf(IEnumerable<TModel> other)
    {
        throw new NotImplementedException();
    }

    public bool IsProperSupersetOf(IEnumerable<TModel> other)
    {
        throw new NotImplementedException();
    }

    public bool IsSubsetOf(IEnumerable<TModel> other)
    {
        throw new NotImplementedException();
    }

    public bool IsSupersetOf(IEnumerable<TModel> other)
    {
        throw new NotImplementedException();
    }

    public bool Overlaps(IEnumerable<TModel> other)
    {
        throw new NotImplementedException();
    }

    /// <summary>
    /// Removes whichever stored model has an equal Key, even if item is a different instance.
    /// </summary>
    public bool Remove(TModel item)
    {
        if (item == null)
            return false;

        if (!_itemsDic.ContainsKey(item.Key))
            return false;

        _itemsDic.Remove(item.Key);
        return true;
    }

    public bool SetEquals(IEnumerable<TModel> other)
    {
        throw new NotImplementedException();
    }

    public void SymmetricExceptWith(IEnumerable<TModel> other)
    {
        throw new NotImplementedException();
    }

    public void UnionWith(IEnumerable<TModel> other)
    {
        throw new NotImplementedException();
    }

    /// <summary>
    /// Unlike the public Add, this explicit interface version throws on a duplicate Key, so callers
    /// going through ICollection&lt;T&gt; see the conflict.
    /// </summary>
    void ICollection<TModel>.Add(TModel item)
    {
        if (item == null)
            throw new ArgumentNullException(nameof(item));

        if (_itemsDic.ContainsKey(item.Key))
            throw new InvalidOperationException($"There is already a model with key '{item.Key}.");

        _itemsDic.Add(item.Key, item);
    }

    System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
    {
        return _itemsDic.Values.GetEnumerator();
    }

    public override string ToString()
    {
        return $"Count: {Count}";
    }

    public enum UpdateAction
    {
        NotSet,
        Added,
        Replaced
    }

    /// <summary>
    /// A model's Key must not change while it is stored. Entries are filed under the Key value at
    /// insertion, so changing, for example, a BoardModel's table number afterwards leaves Contains
    /// and Remove looking under the wrong key.
    /// </summary>
    private readonly Dictionary<object, TModel> _itemsDic;
}
