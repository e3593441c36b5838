/*
 * Classifies one change inside an alter-column clause. The changes cover defaults, nullability,
 * generation, identity, hiding, inline length, security and data type, and Invalid is the zero
 * value.
 */
namespace Parser.Db2;

internal enum ColumnAlterationType
{
    Invalid,
    AddScope,
    CompressOff,
    CompressSystemDefault,
    DropColumnSecurity,
    DropDefault,
    DropGenerated,
    DropNotNull,
    SecuredWithLabel,
    SetDataType,
    SetDefault,
    SetExpression,
    SetGenerated,
    SetGeneratedIdentity,
    SetIdentity,
    SetImplicitlyHidden,
    SetInlineLength,
    SetNotHidden,
    SetNotNull
}
