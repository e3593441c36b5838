/*
 * A Teradata INITIATE INDEX ANALYSIS or INITIATE PARTITION ANALYSIS statement: the kind of
 * analysis and the workload or table it names (the node's one child).
 */
using Parser.Base;

internal sealed class InitiateAnalysisStatement : Parser.Teradata.Ast.Statement
{
    private Parser.Teradata.InitiateAnalysisKind _kind;
    private QualifiedNameExpression? _target;

    public InitiateAnalysisStatement(TextRange textRange) : base(textRange)
    {
    }

    internal Parser.Teradata.InitiateAnalysisKind GetKind() => _kind;

    internal void SetKind(Parser.Teradata.InitiateAnalysisKind value) => _kind = value;

    [Child]
    internal QualifiedNameExpression? Target
    {
        get => _target;
        set { _target = value; value?.SetParentNode(this); }
    }

    public override string NodeName => nameof(InitiateAnalysisStatement);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Target is not null)
            visitor.Visit(Target);
        base.AcceptChildren(ref visitor);
    }
}
