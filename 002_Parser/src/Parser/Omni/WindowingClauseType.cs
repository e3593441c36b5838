/*
 * Lists the frame units of a windowing clause: groups, range or rows; zero is Invalid.
 */
using System;

namespace Parser.Omni;

public enum WindowingClauseType
{
    Invalid = 0,
    Groups = 1,
    Range = 2,
    Rows = 3
}
