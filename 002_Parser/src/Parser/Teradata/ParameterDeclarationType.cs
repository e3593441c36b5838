/*
 * Parameter direction mode; None (0) is the default value.
 */
namespace Parser.Teradata
{
    /// <summary>Parameter/column declaration type.</summary>
    internal enum ParameterDeclarationType
    {
        None,
        In,
        Out,
        InOut,
        OutNoCopy,
        InOutNoCopy
    }
}
