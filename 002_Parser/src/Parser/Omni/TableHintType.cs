/*
 * Lists the full set of table hints, including NoLock, ReadUncommitted, Index and ForceSeek, which
 * the limited list lacks; zero is Invalid.
 */
using System;

namespace Parser.Omni;

public enum TableHintType
{
    Invalid = 0,
    FastFirstRow = 1,
    HoldLock = 2,
    NoLock = 3,
    NoWait = 4,
    PagLock = 5,
    ReadCommitted = 6,
    ReadCommittedLock = 7,
    ReadPast = 8,
    ReadUncommitted = 9,
    RepeatableRead = 10,
    RowLock = 11,
    Serializable = 12,
    TabLock = 13,
    TabLockX = 14,
    UpdLock = 15,
    XLock = 16,
    Index = 17,
    ForceSeek = 18,
    NoExpand = 19
}
