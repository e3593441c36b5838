/*
 * Lists the targets of a SHOW statement, numbered 0 to 36 in alphabetical order. There is no
 * Invalid member: BinaryLogs is zero, so a field that was never assigned holds BinaryLogs, and its
 * value alone cannot tell an unset target from a real one.
 */
using System;

namespace Parser.Omni;

public enum ShowWhat
{
    BinaryLogs = 0,
    BinlogEvents = 1,
    CharacterSet = 2,
    Collation = 3,
    Columns = 4,
    CreateDatabase = 5,
    CreateFunction = 6,
    CreateProcedure = 7,
    CreateTable = 8,
    CreateView = 9,
    Databases = 10,
    Engine = 11,
    Engines = 12,
    Errors = 13,
    FunctionCode = 14,
    FunctionStatus = 15,
    Grants = 16,
    Index = 17,
    InodbStatus = 18,
    Logs = 19,
    MasterStatus = 20,
    MutexStatus = 21,
    OpenTables = 22,
    Privileges = 23,
    ProcedureCode = 24,
    ProcedureStatus = 25,
    ProcessList = 26,
    Profile = 27,
    Profiles = 28,
    SlaveHosts = 29,
    SlaveStatus = 30,
    Status = 31,
    TableStatus = 32,
    Tables = 33,
    Triggers = 34,
    Variables = 35,
    Warnings = 36
}
