/*
 * Lists the kinds of SET statement the parser tells apart, from a group of on/off options to
 * single settings such as row count, text size or isolation level. Invalid is zero, so a value
 * that was never assigned is Invalid rather than a real kind.
 */
namespace Parser.Omni;

public enum SetType
{
    Invalid = 0,
    OnOffItems = 1,
    ContextInfo = 2,
    DateFirst = 3,
    DateFormat = 4,
    DeadlockPriority = 5,
    FipsFlagger = 6,
    IdentityInsert = 7,
    Language = 8,
    LocalVarMutatorMethod = 9,
    LocalVarOperation = 10,
    LocalVarPropertyAssignment = 11,
    LockTimeout = 12,
    NoExec = 13,
    Offsets = 14,
    ParseOnly = 15,
    QueryGovernorCostLimit = 16,
    RowCount = 17,
    StatisticsIo = 18,
    StatisticsProfile = 19,
    StatisticsTime = 20,
    StatisticsXml = 21,
    TextSize = 22,
    TransactionIsolationLevel = 23
}
