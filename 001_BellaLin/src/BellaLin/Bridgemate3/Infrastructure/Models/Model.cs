namespace BellaLin.Bridgemate3.Infrastructure.Models;

public abstract class Model
{
    /// <summary>
    /// ModelList uses Key as its dictionary key, so it must not change while the model is in a
    /// list, and it needs value equality (for example a tuple).
    /// </summary>
    public abstract object Key { get; }

    /// <summary>Allows sorting models that need to be processed in a certain order.</summary>
    public virtual int Rank { get; set; }

    /// <summary>Allows filtering models that belong to a certain section/table/round.</summary>
    public virtual string GroupingId { get; set; }

    public virtual bool HasClientUpdate { get; set; }

    public virtual bool HasServerUpdate { get; set; }

    public virtual bool IsDeleted { get; set; }

    public virtual Model Clone()
    {
        // This is a shallow copy, so list properties are shared between the clone and the
        // original.
        return (Model)MemberwiseClone();
    }

    public override string ToString()
    {
        // This throws if Key returns null.
        return Key.ToString();
    }

    public enum AddOrUpdateResult
    {
        NotSetOrDefault,
        Updated,
        Added
    };
}

public abstract class ParentModel<TChild> : Model where TChild : Model
{
    public abstract bool CanChildBeAdded(TChild child);
}
