/*
 * Lists the transaction modes: four isolation levels, read/write access and deferrability. The
 * numbers differ from TransactionIsolation, so do not cast between the two.
 */
namespace Parser.Omni;

public enum TransactionModeType
{
    Invalid = 0,
    IsolationLevelSerializable = 1,
    IsolationLevelRepeatableRead = 2,
    IsolationLevelReadCommitted = 3,
    IsolationLevelReadUncommitted = 4,
    ReadWrite = 5,
    ReadOnly = 6,
    Deferrable = 7,
    NotDeferrable = 8
}
