/*
 * Statement node wrapping one optional fully qualified name, Child. Setting Child makes this
 * statement its parent, and the visitor walk visits Child, when present, before the base class
 * children.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

internal sealed class ChildStatement : Statement
{
    private FullyQualifiedNameNode? _child;

    public ChildStatement(TextRange textRange)
        : base(textRange)
    {
    }

    [Child]
    internal FullyQualifiedNameNode? Child
    {
        get => _child;
        set
        {
            _child = value;
            value?.SetParentNode(this);
        }
    }
    
    public override string NodeName => StringResolver.GetString(-322555957);

    /// <inheritdoc />
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Child is not null)
        {
            visitor.Visit(Child);
        }

        base.AcceptChildren(ref visitor);
    }
}
