/*
 * A Teradata COLLECT STATISTICS (COLLECT STATS) statement: the table or index it names, then the
 * columns of a COLUMN (name, ...) read right after it; the option lists stay in the source range.
 */
using Parser.Base;

internal sealed class CollectStatisticsStatement : Parser.Teradata.Ast.Statement
{
    private QualifiedNameExpression? _target;
    private OwnedList<IdentifierNode>? _columns;

    public CollectStatisticsStatement(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal QualifiedNameExpression? Target
    {
        get => _target;
        set { _target = value; value?.SetParentNode(this); }
    }

    [Child]
    internal OwnedList<IdentifierNode> Columns => _columns ??= new OwnedList<IdentifierNode>(this);

    public override string NodeName => nameof(CollectStatisticsStatement);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Target is not null)
            visitor.Visit(Target);
        foreach (var column in Columns)
            visitor.Visit(column);
        base.AcceptChildren(ref visitor);
    }
}
