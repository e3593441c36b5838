/*
 * General constraint classification, including two Oracle-named kinds and an Unknown kept apart
 * from the zero Invalid.
 */
namespace Parser.Db2;

internal enum ConstraintType
{
    Invalid,
    Check,
    Default,
    ForeignKey,
    Nullability,
    OracleScope,
    OracleWithRowid,
    PrimaryKey,
    UniqueKey,
    Unknown
}
