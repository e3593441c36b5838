/*
 * Lists the target kinds for a TREAT expression; zero is Invalid, the default value.
 */
using System;

namespace Parser.Omni;

public enum TreatType
{
    Invalid = 0,
    Json = 1,
    RefType = 2,
    Type = 3
}
