/*
 * Lists the return forms of a created function; Invalid is the zero default.
 */
namespace Parser.Omni
{
    public enum CreateFunctionType
    {
        Invalid,
        ReturnsType,
        ReturnsTable,
        ReturnsTrigger,
        ReturnsSetOf
    }
}
