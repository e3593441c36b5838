/*
 * Lists the limited set of table hints, kept apart from TableHintType. Shared names carry
 * different numbers in the two lists, so a cast maps FastFirstRow (3 here) to NoLock (3 there).
 */
using System;

namespace Parser.Omni;

public enum TableHintLimitedType
{
    Invalid = 0,
    KeepIdentity = 1,
    KeepDefaults = 2,
    FastFirstRow = 3,
    HoldLock = 4,
    IgnoreConstraints = 5,
    IgnoreTriggers = 6,
    NoWait = 7,
    PagLock = 8,
    ReadCommitted = 9,
    ReadCommittedLock = 10,
    ReadPast = 11,
    RepeatableRead = 12,
    RowLock = 13,
    Serializable = 14,
    TabLock = 15,
    TabLockX = 16,
    UpdLock = 17,
    XLock = 18,
    NoExpand = 19
}
