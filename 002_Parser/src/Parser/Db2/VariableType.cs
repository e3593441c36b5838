/*
 * Lists variable kinds, an array element or a standard variable; Invalid is the default.
 */
namespace Parser.Db2
{
    internal enum VariableType
    {
        Invalid,
        ArrayElement,
        Standard
    }
}
