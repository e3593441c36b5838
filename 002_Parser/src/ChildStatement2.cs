/*
 * A statement node with one optional qualified-name child and a boolean. The setter re-parents the
 * child to this node, and visitors reach it before the base children. The boolean is plain state
 * and is not part of the walk.
 */
using Parser.TSQL.Base.Ast;
using Parser.Base;

internal sealed class ChildStatement2(TextRange range) : Statement(range)
{
    private bool active;
    private FullyQualifiedNameNode child;

    [Child]
    internal FullyQualifiedNameNode Child {
        get {
            return child;
        }
        set {
            child = value;
            value?.SetParentNode(this);
        }
    }

    internal bool GetActive()
    {
        return active;
    }

    internal void SetActive(bool value)
    {
        active = value;
    }
    
    public override string NodeName => StringResolver.GetString(-322556585);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Child is not null) {
            visitor.Visit(Child);
        }
        base.AcceptChildren(ref visitor);
    }
}
