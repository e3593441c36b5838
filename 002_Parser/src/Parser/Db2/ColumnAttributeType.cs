/*
 * Kinds of attribute that may follow a column's data type, including defaults, nullability,
 * compression, format, title and case sensitivity.
 */
namespace Parser.Db2;

internal enum ColumnAttributeType
{
    Invalid,
    CaseSpecific,
    CharacterSet,
    Compress,
    CompressUsing,
    Constraint,
    Default,
    Format,
    Generated,
    Named,
    NoCompress,
    NotCaseSpecific,
    NotNull,
    Null,
    Title,
    Uppercase,
    WithDefault
}
