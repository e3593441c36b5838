/*
 * Kinds of constraint written inline on a single column definition.
 */
namespace Parser.Db2;

internal enum ColumnConstraintType
{
    Invalid,
    Check,
    Default,
    Identity,
    Nullability,
    PrimaryKey,
    Referential,
    Unique
}
