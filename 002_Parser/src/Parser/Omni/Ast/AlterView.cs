/*
 * Represents ALTER VIEW: the view's name and the query that redefines it, both init-only children
 * parented to this node. The visitor sees the name, then the query, then the base class's
 * children.
 */
using Parser.Base;
namespace Parser.Omni.Ast;

public sealed class AlterView : Statement
{
    public AlterView(
        TextRange textRange) : base(textRange)
    {
    }

    [Child] public FullName Name
    {
        get;
        set
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child] public Select Select
    {
        get;
        set
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(AlterView);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Name != null)
        {
            visitor.Visit(Name);
        }

        if (Select != null)
        {
            visitor.Visit(Select);
        }

        base.AcceptChildren(ref visitor);
    }
}
