/*
 * Kinds of autocomplete item, from tables and columns to variables and parameters. Zero is
 * Invalid, so an unset item kind stays recognizable.
 */
namespace Parser.TSQL.SqlServer.Intelli
{
    public enum AutoCompleteItemType
    {
        Invalid = 0,
        Table = 1,
        Procedure = 2,
        View = 3,
        Function = 4,
        Column = 5,
        Index = 6,
        JoinCondition = 7,
        Variable = 8,
        Database = 9,
        Constraint = 10,
        Server = 11,
        List = 12,
        Parameter = 13
    }
}
