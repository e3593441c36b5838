/*
 * Lists the isolation levels from read uncommitted to serializable, plus Snapshot; zero is
 * Invalid.
 */
using System;

namespace Parser.Omni;

public enum TransactionIsolation
{
    Invalid = 0,
    ReadUncommitted = 1,
    ReadCommitted = 2,
    RepeatableRead = 3,
    Snapshot = 4,
    Serializable = 5
}
