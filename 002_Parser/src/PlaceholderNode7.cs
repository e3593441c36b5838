/*
 * A statement node with no children of its own; it only supplies a resolved node name.
 */
using Parser.Base;

internal sealed class PlaceholderNode7 : SingleBodyStatement
{
    public PlaceholderNode7(TextRange sourceRange) : base(sourceRange)
    {
    }

    #region Properties

    public override string NodeName => StringResolver.GetString(-322533884);

    #endregion
}
