/*
 * Keeps one partitioning descriptor in the slot for its concrete type, plus partition sizes, and
 * converts to and from the core Partitioning. The descriptor constructor fills the slot that
 * matches the type. Converting back takes the first filled slot in a fixed order, so a model with
 * several slots set passes on only one of them. Equality compares every slot and the sizes, and ==
 * delegates to it.
 */
using System;
using System.Collections.Immutable;
using System.Diagnostics;
using System.Linq;
using Meta.Model;
using Meta.Partitioning;
using Meta.Partitioning.Descriptors;
using Util.Json.Attributes;

namespace MetaAdapter.Base.Model;

[ToJson(IgnoreEmptyCollection = true)]
[DebuggerDisplay("{DebuggerDisplay,nq}")]
public class PartitioningModel : IEquatable<PartitioningModel>
{
    public PartitioningModel()
    {
    }

    /// <summary>
    /// A null descriptor, or a descriptor of any other type, matches no case and leaves every slot
    /// null.
    /// </summary>
    public PartitioningModel(IPartitioningDescriptor descriptor)
    {
        switch (descriptor)
        {
            case DatePartitioning datePartitioning:
                DatePartitioning = datePartitioning;
                break;
            case ExplicitIntegralPartitioning explicitIntegralPartitioning:
                ExplicitIntegralPartitioning = explicitIntegralPartitioning;
                break;
            case ExplicitDecimalPartitioning explicitDecimalPartitioning:
                ExplicitDecimalPartitioning = explicitDecimalPartitioning;
                break;
            case SlicedNumericPartitioning slicedNumericPartitioning:
                SlicedNumericPartitioning = slicedNumericPartitioning;
                break;
            case ExplicitStringPartitioning explicitStringPartitioning:
                ExplicitStringPartitioning = explicitStringPartitioning;
                break;
        }
    }

    public DatePartitioning DatePartitioning { get; init; }

    public SlicedNumericPartitioning SlicedNumericPartitioning { get; init; }

    public ExplicitIntegralPartitioning ExplicitIntegralPartitioning { get; init; }

    public ExplicitDecimalPartitioning ExplicitDecimalPartitioning { get; init; }

    public ExplicitStringPartitioning ExplicitStringPartitioning { get; init; }

    /// <summary>
    /// Starts empty so that Equals can read Length and run Except on a model whose sizes were never
    /// set.
    /// </summary>
    public ImmutableArray<PartitionSize> Sizes { get; init; } = ImmutableArray<PartitionSize>.Empty;

    public virtual bool Equals(PartitioningModel other)
    {
        if (other is null) return false;
        if (ReferenceEquals(this, other)) return true;

        return Equals(DatePartitioning, other.DatePartitioning) &&
               Equals(SlicedNumericPartitioning, other.SlicedNumericPartitioning) &&
               Equals(ExplicitIntegralPartitioning, other.ExplicitIntegralPartitioning) &&
               Equals(ExplicitDecimalPartitioning, other.ExplicitDecimalPartitioning) &&
               Equals(ExplicitStringPartitioning, other.ExplicitStringPartitioning) &&
               DebuggerDisplay == other.DebuggerDisplay &&
               Sizes.Length == other.Sizes.Length &&
               Sizes.Except(other.Sizes).ToArray().Length == 0;
    }

    public override bool Equals(object obj)
    {
        if (obj is null) return false;
        if (ReferenceEquals(this, obj)) return true;

        return GetType() == obj.GetType() && Equals((PartitioningModel)obj);
    }

    /// <summary>
    /// Hashes every field Equals compares except Sizes, so equal models hash alike. Each step
    /// multiplies by 397 and xors in the next hash, and a null slot counts as 0.
    /// </summary>
    public override int GetHashCode()
    {
        unchecked
        {
            int hash = DatePartitioning?.GetHashCode() ?? 0;
            hash = hash * 397 ^ (SlicedNumericPartitioning?.GetHashCode() ?? 0);
            hash = hash * 397 ^ (ExplicitIntegralPartitioning?.GetHashCode() ?? 0);
            hash = hash * 397 ^ (ExplicitDecimalPartitioning?.GetHashCode() ?? 0);
            hash = hash * 397 ^ (ExplicitStringPartitioning?.GetHashCode() ?? 0);
            hash = hash * 397 ^ (DebuggerDisplay?.GetHashCode() ?? 0);
            return hash;
        }
    }

    public static bool operator ==(PartitioningModel left, PartitioningModel right) => Equals(left, right);

    public static bool operator !=(PartitioningModel left, PartitioningModel right) => !Equals(left, right);

    public static implicit operator Partitioning(PartitioningModel item)
    {
        // The class's == goes through object.Equals, which is true when both sides are null, so a
        // null model converts to null.
        if (item == null) return null;

        // Slots are tried in this order: date, explicit integral, explicit decimal, sliced
        // numeric, explicit string. The cast on the second term gives the ?? chain its interface
        // type.
        IPartitioningDescriptor descriptor = item.DatePartitioning
                                             ?? (IPartitioningDescriptor)item.ExplicitIntegralPartitioning
                                             ?? (IPartitioningDescriptor)item.ExplicitDecimalPartitioning
                                             ?? (IPartitioningDescriptor)item.SlicedNumericPartitioning
                                             ?? item.ExplicitStringPartitioning;

        return new Partitioning(descriptor);
    }

    public static implicit operator PartitioningModel(Partitioning item)
    {
        if (item == null) return null;

        // Sizes are not read from the Partitioning, so the new model's Sizes stays empty.
        return new PartitioningModel(item.Descriptor);
    }

    private string DebuggerDisplay => StringResolver.GetString(1332242091);
}
