/*
 * Autocomplete item kinds that match the SqlServer enum value for value, though this is a distinct
 * type that needs an explicit cast to convert.
 */
namespace Parser.TSQL.Sybase.Intelli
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
