/*
 * Lists the scopes a trigger can be attached to: an object, a database or all server; zero is
 * Invalid.
 */
using System;

namespace Parser.Omni;

public enum TriggerOnType
{
    Invalid = 0,
    Object = 1,
    Database = 2,
    AllServer = 3
}
