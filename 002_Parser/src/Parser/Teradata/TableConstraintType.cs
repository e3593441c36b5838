/*
 * Kind of table constraint; Invalid (0) is the default value.
 */
namespace Parser.Teradata
{
    /// <summary>Table constraint type.</summary>
    internal enum TableConstraintType
    {
        Invalid,
        Unique,
        PrimaryKey,
        Check,
        ForeignKey
    }
}
