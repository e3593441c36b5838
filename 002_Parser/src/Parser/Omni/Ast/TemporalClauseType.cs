/*
 * Lists the forms of a temporal clause, from ALL and AS OF to range forms; zero is Invalid.
 */
using Parser.Base;
using Parser.Base.Interfaces.Ast;

namespace Parser.Omni.Ast;

public enum TemporalClauseType
{
    Invalid = 0,
    All = 1,
    AsOf = 2,
    Between = 3,
    ContainedIn = 4,
    FromTo = 5
}
