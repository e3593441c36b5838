/*
 * Lists the forms a SET TRANSACTION statement takes; zero is Invalid, the default value.
 */
namespace Parser.Omni;

public enum SetTransactionType
{
    Invalid = 0,
    Modes = 1,
    Snapshot = 2
}
