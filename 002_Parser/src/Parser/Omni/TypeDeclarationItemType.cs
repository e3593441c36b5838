/*
 * Says whether a type declaration item is a record or an array; zero is Invalid.
 */
using System;

namespace Parser.Omni;

public enum TypeDeclarationItemType
{
    Invalid = 0,
    Record = 1,
    Array = 2
}
