/*
 * DROP LOGIN name: the name in Target.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

/// <summary>
/// Target's setter stores the name and, when it is not null, makes this statement its parent. The
/// walk visits a set Target before it hands control to the base walk.
/// </summary>
internal sealed class SingleNameStatement : Statement
{
    private SimpleName _target;

    public SingleNameStatement(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal SimpleName Target
    {
        get => _target;
        set { _target = value; value?.SetParentNode(this); }
    }

    public override string NodeName => nameof(SingleNameStatement);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Target != null) visitor.Visit(Target);
        base.AcceptChildren(ref visitor);
    }
}
