/*
 * Kinds of option in a column definition, covering constraints, defaults, generation, hiding,
 * security, inline length, LOB options and scope.
 */
namespace Parser.Db2;

internal enum ColumnOptionType
{
    Invalid,
    CheckConstraint,
    ColumnSecured,
    CompressSystemDefault,
    Default,
    Generated,
    ImplicitlyHidden,
    InlineLength,
    LobOptions,
    NotHidden,
    Nullability,
    PrimaryKeyConstraint,
    ReferencesConstraint,
    Scope,
    UniqueConstraint
}
