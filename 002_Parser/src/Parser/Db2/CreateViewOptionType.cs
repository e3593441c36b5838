/*
 * View options, which are the three check-option forms and row movement on or off.
 */
namespace Parser.Db2;

internal enum CreateViewOptionType
{
    Invalid,
    CascadedCheckOption,
    CheckOption,
    LocalCheckOption,
    NoRowMovement,
    RowMovement
}
