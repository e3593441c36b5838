/*
 * Lists the kinds of item an alter-table statement holds. They cover columns, indexes,
 * constraints, periods, system versioning and supplemental logging, and Invalid is the zero
 * default.
 */
namespace Parser.Omni
{
    public enum AlterTableItemType
    {
        Invalid,
        AddColumnDefinition,
        AddIndexDefinition,
        AlterColumnDefinition,
        AlterColumnNullability,
        DropColumnDefinition,
        AddTableConstraintDefinition,
        AlterTableConstraintDefinition,
        DropTableConstraintDefinition,
        AddTablePeriodDefinition,
        DropTablePeriodDefinition,
        AddSystemVersioningClause,
        DropSystemVersioningClause,
        AddSupplementalLogging
    }
}
