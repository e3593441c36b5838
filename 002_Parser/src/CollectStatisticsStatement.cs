/*
 * A Teradata COLLECT STATISTICS (COLLECT STATS) statement: the table or index it names is the
 * node's one child; the column and option lists stay in the source range.
 */
using Parser.Base;

internal sealed class CollectStatisticsStatement : Parser.Teradata.Ast.Statement
{
    private QualifiedNameExpression? _target;

    public CollectStatisticsStatement(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal QualifiedNameExpression? Target
    {
        get => _target;
        set { _target = value; value?.SetParentNode(this); }
    }

    public override string NodeName => nameof(CollectStatisticsStatement);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Target is not null)
            visitor.Visit(Target);
        base.AcceptChildren(ref visitor);
    }
}
