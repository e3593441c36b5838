/*
 * Node pairing a privilege action and an object kind with an optional qualified-name target; it
 * derives from AstNode rather than Statement. Only Target is a child: its setter makes this node
 * the target's parent, and AcceptChildren visits it before the base class children, while Action
 * and Object are plain values.
 */
using Parser.Base;
using Parser.Teradata;

internal sealed class PrivilegeStatement : AstNode
{
    private Privilege _action;
    private ObjectKind _object;
    private QualifiedNameExpression? _target;
    
    public PrivilegeStatement(TextRange textRange)
        : base(textRange)
    {
    }

    internal Privilege Action
    {
        get => _action;
        set => _action = value;
    }

    internal ObjectKind Object
    {
        get => _object;
        set => _object = value;
    }

    [Child]
    internal QualifiedNameExpression? Target
    {
        get => _target;
        set
        {
            _target = value;
            value?.SetParentNode(this);
        }
    }
    
    public override string NodeName => StringResolver.GetString(-322620234);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Target is not null)
        {
            visitor.Visit(Target);
        }
        base.AcceptChildren(ref visitor);
    }
}
