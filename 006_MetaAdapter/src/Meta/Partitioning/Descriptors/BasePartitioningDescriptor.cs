/*
 * Shared state for partitioning descriptors: the partition column names, the IsRight flag (false
 * by default) and a definition text. Each subclass supplies its own PartitioningType.
 */
using System;

namespace Meta.Partitioning.Descriptors
{
    public abstract class BasePartitioningDescriptor
        : IPartitioningDescriptor
    {
        /// <summary>
        /// Starts as an empty array, not null, though the setter accepts whatever it is given.
        /// </summary>
        private string[] _columnNames = Array.Empty<string>();
        private bool _isRight = false;
        private string? _definition;

        protected BasePartitioningDescriptor()
        {
        }

        public abstract PartitioningType Type { get; }

        public string[] ColumnNames
        {
            get => _columnNames;
            set => _columnNames = value;
        }

        /// <summary>The single column a descriptor partitions on, as Partitioning.Clone reads it.</summary>
        public string? ColumnName => _columnNames?.FirstOrDefault();

        public bool IsRight
        {
            get => _isRight;
            set => _isRight = value;
        }

        public string? Definition
        {
            get => _definition;
            set => _definition = value;
        }
    }
}
