/*
 * Holds the links of a chain in array order and parents each one to this node when assigned.
 * AcceptChildren walks them by index, so a chain stored as [a, b, c] is visited a, then b, then c,
 * followed by the base children.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

/// <summary>
/// Represents a dot-chained expression. This is a chain of expressions separated by dots.
/// </summary>
public sealed class DotChainedExpression : Expression
{
    public DotChainedExpression(TextRange textRange)
        : base(textRange)
    {
    }

    /// <summary>
    /// The required modifier forces callers to set this in the object initializer, but an explicit
    /// null is still accepted and is skipped during traversal.
    /// </summary>
    [Child]
    public required Expression[] Expressions
    {
        get;
        init
        {
            field = value;
            if (value != null)
            {
                foreach (var child in value)
                    child?.SetParentNode(this);
            }
        }
    }

    public override string NodeName => "DOT CHAINED EXPRESSION";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Expressions != null)
        {
            foreach (var child in Expressions)
            {
                if (child != null) visitor.Visit(child);
            }
        }
        base.AcceptChildren(ref visitor);
    }
}
