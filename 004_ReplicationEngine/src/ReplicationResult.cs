/*
 * Defines an identity key for work items and a counters object for replication results. ItemKey
 * has value equality on its GUID and integer ID, with matching ==, !=, GetHashCode, a copying
 * Clone and a Deconstruct. RecordStatistics adds per-outcome row counts to the progress fields
 * inherited from ExportProgress and derives totals from them. For example, with Equal 10, Added 2,
 * Changed 0, Deleted 0 and Failed 3, GetTotalChanges is 5, GetTotalRecords is 15, and HasWrites
 * and HasFailedRecords are true. With only Failed 3, HasWrites is false while HasAnyActivity is
 * true.
 */
using System;
using System.Collections.Generic;
using System.Text;

/// <summary>
///     Represents a unique identifier composed of a <see cref="Guid">GUID</see> and a numeric ID.
/// </summary>
public sealed class ItemKey : IEquatable<ItemKey>
{
    /// <summary>
    /// Both fields can be changed through SetGuid and SetSequence, which changes Equals and
    /// GetHashCode, so a key must not be changed while it sits in a hashed collection.
    /// </summary>
    private Guid _guid;

    private int _id;

    public ItemKey(Guid guid, int id)
    {
        _guid = guid;
        _id = id;
    }

    /// <summary>
    /// Copy constructor used by Clone; it copies both fields, so the clone equals the original but
    /// is a different object.
    /// </summary>
    protected ItemKey(ItemKey other)
    {
        _guid = other._guid;
        _id = other._id;
    }

    /// <summary>
    /// A fixed type tag that Equals compares and GetHashCode mixes in.
    /// </summary>
    protected Type GetKeyType() => typeof(ItemKey);

    /// <summary>
    ///     Gets the GUID part of the unique identifier.
    /// </summary>
    public Guid GetGuid()
    {
        return _guid;
    }

    public void SetGuid(Guid newValue)
    {
        _guid = newValue;
    }

    /// <summary>
    ///     Gets the numeric ID part of the unique identifier.
    /// </summary>
    public int GetSequence()
    {
        return _id;
    }

    public void SetSequence(int newValue)
    {
        _id = newValue;
    }

    /// <summary>
    ///     Returns a string representation of the object.  The output includes the GUID and integer ID.
    /// </summary>
    public override string ToString()
    {
        var sb = new StringBuilder("UniqueId { ");
        sb.Append("GUID = ");
        if (AppendFields(sb))
        {
            sb.Append(' ');
        }

        sb.Append('}');
        return sb.ToString();
    }

    protected bool AppendFields(StringBuilder builder)
    {
        // Throws InsufficientExecutionStackException when the stack is nearly exhausted, rather
        // than overflowing.
        System.Runtime.CompilerServices.RuntimeHelpers.EnsureSufficientExecutionStack();
        builder.Append("GUID: ");
        builder.Append(GetGuid().ToString());
        builder.Append(", ID: ");
        builder.Append(GetSequence().ToString());
        return true;
    }

    public static bool operator !=(ItemKey a, ItemKey b) => !(a == b);

    /// <summary>
    /// ReferenceEquals returns true when both operands are null; a null left side with a non-null
    /// right side gives false, and otherwise Equals decides.
    /// </summary>
    public static bool operator ==(ItemKey itemKey, ItemKey b)
    {
        return ReferenceEquals(itemKey, b)
               || itemKey is not null && itemKey.Equals(b);
    }

    public override int GetHashCode()
    {
        // Combines the type, GUID and ID hashes in that order, so keys that are equal always
        // produce the same hash.
        return (EqualityComparer<Type>.Default.GetHashCode(GetKeyType()) * -1521134295
                + EqualityComparer<Guid>.Default.GetHashCode(_guid)) * -1521134295 +
               EqualityComparer<int>.Default.GetHashCode(_id);
    }

    /// <summary>
    /// Any object that is not an ItemKey becomes null here and compares unequal.
    /// </summary>
    public override bool Equals(object obj) => Equals(obj as ItemKey);

    public bool Equals(ItemKey other)
    {
        return ReferenceEquals(this, other)
            || other is not null
            && GetKeyType() == other.GetKeyType()
            && EqualityComparer<Guid>.Default.Equals(_guid, other._guid)
            && EqualityComparer<int>.Default.Equals(_id, other._id)
            ;
    }

    public ItemKey Clone() => new(this);

    /// <summary>
    /// Enables positional deconstruction, as in var (guid, id) = key.
    /// </summary>
    public void Deconstruct(out Guid guid, out int id)
    {
        guid = GetGuid();
        id = GetSequence();
    }
}

/// <summary>
///     Holds statistics related to a database replication operation, tracking how many rows
///     were equal, added, changed, deleted or failed, along with configuration flags.
/// </summary>
public sealed class RecordStatistics : ExportProgress
{
    /// <summary>
    ///     Gets or sets the count of rows that were identical between source and target.
    /// </summary>
    public long EqualRecords
    {
        get;
        set;
    }

    /// <summary>
    ///     Gets or sets the number of records that were inserted during replication.
    /// </summary>
    public long AddedRecords
    {
        get;
        set;
    }

    /// <summary>
    ///     Gets or sets the count of rows whose values changed after replication.
    /// </summary>
    public long ChangedRecords
    {
        get;
        set;
    }

    /// <summary>
    ///     Gets or sets the number of rows that were deleted from the target table.
    /// </summary>
    public long DeletedRecords
    {
        get;
        set;
    }

    /// <summary>
    ///     Gets or sets the count of rows that failed to replicate (error conditions).
    /// </summary>
    public long FailedRecords
    {
        get;
        set;
    }

    /// <summary>
    ///     Gets or sets whether the replication is additive.
    /// </summary>
    public bool Additive
    {
        get;
        set;
    }

    /// <summary>
    ///     Gets or sets the operation performed.
    /// </summary>
    public string Operation
    {
        get;
        set;
    }

    /// <summary>
    ///     Resets the processed, added and deleted counters to zero.
    /// </summary>
    public void ResetCounters()
    {
        // Clears the progress and byte counters and the added and deleted counts; EqualRecords,
        // ChangedRecords, FailedRecords, Additive and Operation keep their values, so
        // GetTotalChanges can still be above zero after a reset.
        RecordsProcessed = 0;
        BytesProcessed = 0;
        BytesPerRecord = 0;
        AddedRecords = 0;
        DeletedRecords = 0;
    }

    /// <summary>
    ///     Determines whether any non‑equal records were processed.
    /// </summary>
    /// <returns><c>true</c> if at least one added, changed or deleted row exists; otherwise <c>false</c>.</returns>
    public bool HasWrites() => AddedRecords + ChangedRecords + DeletedRecords > 0;

    /// <summary>
    ///     Determines whether any records were added, changed, deleted or failed.
    /// </summary>
    public bool HasAnyActivity() => GetTotalChanges() > 0;

    /// <summary>
    ///     Computes the total number of records processed (equal + failed + changes).
    /// </summary>
    /// <returns>The cumulative count across all categories.</returns>
    public long GetTotalRecords() => EqualRecords + GetTotalChanges();

    /// <summary>
    ///     Calculates the total number of added, changed, deleted and failed rows.
    /// </summary>
    /// <returns>The sum of added, changed, deleted and failed rows.</returns>
    public long GetTotalChanges() => AddedRecords + ChangedRecords + DeletedRecords + FailedRecords;

    /// <summary>
    ///     Determines whether any failed replication operations occurred.
    /// </summary>
    public bool HasFailedRecords() => FailedRecords > 0;
}
