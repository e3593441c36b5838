/*
 * Lists the parameter forms of a contains function; Invalid is the zero default.
 */
namespace Parser.Omni
{
    public enum ContainsFunctionParameterType
    {
        Invalid,
        ColumnList,
        SingleColumn,
        Property,
        Star
    }
}
