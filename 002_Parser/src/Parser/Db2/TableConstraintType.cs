/*
 * Table-level constraint kinds: check, foreign key, primary key or unique.
 */
namespace Parser.Db2;

internal enum TableConstraintType
{
    Invalid,
    Check,
    ForeignKey,
    PrimaryKey,
    Unique
}
