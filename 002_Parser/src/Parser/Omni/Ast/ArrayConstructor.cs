/*
 * Builds an array value from a list of element expressions. Each non-null element is parented to
 * this node when the list is assigned. The visitor receives the elements in array order, skipping
 * null slots, and a null or empty list visits only the base class's children.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class ArrayConstructor : Expression
{
    public ArrayConstructor(
        TextRange textRange) : base(textRange)
    {
    }

    [Child]
    public Expression[] Elements
    {
        get;
        init
        {
            field = value;
            if (value != null)
            {
                foreach (var i in value)
                {
                    i?.SetParentNode(this);
                }
            }
        }
    }

    public override string NodeName => nameof(ArrayConstructor);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Elements != null)
        {
            foreach (var c in Elements)
            {
                if (c != null)
                {
                    visitor.Visit(c);
                }
            }
        }

        base.AcceptChildren(ref visitor);
    }
}
