/*
 * Holds a table's partitioning scheme. It pairs a descriptor that says how rows are split with a
 * size record for each partition number. Sizes live in a dictionary keyed by partition number, so
 * adding a size for a number already present replaces it, and asking for a missing number yields
 * an empty placeholder. Clone rebuilds the descriptor as the same concrete type from the
 * original's values, but the copy starts with no sizes.
 */
using System.Collections.Generic;
using Meta.Partitioning;
using Meta.Partitioning.Descriptors;

namespace Meta.Model;

public class Partitioning
{
    public Partitioning(IPartitioningDescriptor descriptor)
    {
        _descriptor = descriptor;
        // Keyed by PartitionSize.Partition, so PartitionCount counts only partitions that have had
        // a size added.
        _sizes = new Dictionary<int, PartitionSize>();
    }

    public IPartitioningDescriptor Descriptor
    {
        get => _descriptor;
        set => _descriptor = value;
    }

    public int PartitionCount => _sizes.Count;

    public IReadOnlyCollection<PartitionSize> Sizes => _sizes.Values;

    public void AddOrUpdateSize(PartitionSize item)
    {
        _sizes[item.Partition] = item;
    }

    public PartitionSize GetSize(int partition)
    {
        // A missing partition gets a new PartitionSize whose other two values are null; it is not
        // stored, so PartitionCount does not change.
        return !_sizes.TryGetValue(partition, out PartitionSize item)
            ? new PartitionSize(partition, null, null)
            : item;
    }

    public void ClearSizes()
    {
        _sizes.Clear();
    }

    public Partitioning Clone()
    {
        // A null descriptor or any type not listed falls to the last arm and throws
        // SwitchExpressionException.
        return new Partitioning(
            Descriptor switch
            {
                DatePartitioning dateDescriptor => new DatePartitioning(dateDescriptor.ColumnName,
                    dateDescriptor.SimpleDataType, dateDescriptor.Boundaries),
                ExplicitIntegralPartitioning integralDescriptor => new ExplicitIntegralPartitioning(
                    integralDescriptor.ColumnName, integralDescriptor.Boundaries),
                ExplicitDecimalPartitioning decimalDescriptor => new ExplicitDecimalPartitioning(
                    decimalDescriptor.ColumnName, decimalDescriptor.Boundaries, decimalDescriptor.SimpleDataType),
                SlicedNumericPartitioning slicedNumericDescriptor => new SlicedNumericPartitioning(
                    slicedNumericDescriptor.ColumnName, slicedNumericDescriptor.From, slicedNumericDescriptor.To,
                    slicedNumericDescriptor.Slice),
                ExplicitStringPartitioning stringDescriptor => new ExplicitStringPartitioning(stringDescriptor.ColumnName,
                    stringDescriptor.Boundaries),
                HashPartitioning hashDescriptor => new HashPartitioning(hashDescriptor.ColumnNames),
                NoPartitioning => new NoPartitioning(),
                _ => throw new System.Runtime.CompilerServices.SwitchExpressionException(Descriptor)
            })
        {
            // The right-hand Descriptor still refers to this instance, so Definition and IsRight
            // are copied from the original onto the new descriptor, since the constructors above
            // do not take them.
            Descriptor =
            {
                Definition = Descriptor.Definition,
                IsRight = Descriptor.IsRight
            }
        };
    }

    private IPartitioningDescriptor _descriptor;
    private readonly Dictionary<int, PartitionSize> _sizes;
}
