/*
 * Keeps two names fixed at construction. Both are readonly strings with no setters, so they cannot
 * change later, and neither is visited as a child.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

internal sealed class NamePairNode : Statement
{
    private readonly string LeftName;
    private readonly string RightName;

    internal NamePairNode(TextRange location, string leftName, string rightName) : base(location)
    {
        LeftName = leftName;
        RightName = rightName;
    }

    internal string GetLeftName() => LeftName;
    internal string GetRightName() => RightName;

    public override string NodeName => StringResolver.GetString(-322441388);
}
