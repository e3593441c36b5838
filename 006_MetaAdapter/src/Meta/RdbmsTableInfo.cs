/*
 * Holds plain metadata records about tables: a foreign-key link between two qualified table names,
 * an index name on a table, and optional size statistics. Each record has a parameterless
 * constructor, so its init properties can be filled by object initializers.
 */
using System.Diagnostics.CodeAnalysis;

namespace Meta
{
    /// <summary>
    /// Represents Foreign key information
    /// </summary>
    public record TableFkInfo
    {
        public TableFkInfo()
        {
        }

        public TableFkInfo(QualifiedName constraintName, QualifiedName tableName, QualifiedName foreignTableName)
        {
            ConstraintName = constraintName;
            TableName = tableName;
            ForeignTableName = foreignTableName;
        }

        public QualifiedName ConstraintName { get; init; }

        public QualifiedName TableName { get; init; }

        public QualifiedName ForeignTableName { get; init; }

        /// <summary>
        /// The constraint name is left out of this text, so two keys between the same pair of
        /// tables print the same.
        /// </summary>
        public override string ToString() => $"{TableName}: => {ForeignTableName}";
    }

    /// <summary>
    /// Represents index information
    /// </summary>
    public record TableIndexInfo
    {
        public TableIndexInfo()
        {
        }

        public TableIndexInfo(QualifiedName tableName, string indexName)
        {
            IndexName = indexName;
            TableName = tableName;
        }

        public string IndexName { get; init; }

        public QualifiedName TableName { get; init; }
    }

    public record TableSizeInformation
    {
        /// <summary>
        /// SetsRequiredMembers lets this copy constructor, which 'with' expressions use, count as
        /// setting the required Name without an initializer.
        /// </summary>
        [SetsRequiredMembers]
        protected TableSizeInformation(TableSizeInformation original)
        {
            Name = original.Name;
            Bytes = original.Bytes;
            RecordCount = original.RecordCount;
            Partition = original.Partition;
            Distribution = original.Distribution;
        }

        public TableSizeInformation()
        {
        }

        public required QualifiedName Name { get; set; }

        /// <summary>
        /// Each statistic is nullable, so a value the source did not report stays null instead of
        /// becoming zero.
        /// </summary>
        public long? Bytes { get; init; }

        public long? RecordCount { get; init; }

        public int? Partition { get; init; }

        public string? Distribution { get; init; }
    }
}
