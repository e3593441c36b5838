/*
 * Lists the kinds of user-defined type a declaration can create; zero is Invalid.
 */
using System;

namespace Parser.Omni;

public enum TypeType
{
    Invalid = 0,
    BaseTypeDerivation = 1,
    ExternalClass = 2,
    Table = 3,
    Composite = 4,
    Enum = 5,
    Object = 6
}
