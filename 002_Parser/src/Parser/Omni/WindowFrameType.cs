/*
 * Lists the range and rows frame units; WindowingClauseType numbers them differently and adds
 * Groups.
 */
using System;

namespace Parser.Omni;

public enum WindowFrameType
{
    Invalid = 0,
    Range = 1,
    Rows = 2
}
