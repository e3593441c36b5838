/*
 * A statement written inside parentheses.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

/// <summary>
/// Wraps one statement in parentheses. Setting Statement makes this node its parent, and
/// AcceptChildren visits it, when present, before calling the base AcceptChildren.
/// </summary>
public sealed class ParenthesizedStatement(TextRange textRange) : Statement(textRange)
{
    [Child] public Statement? Statement { get; init { field = value; value?.SetParentNode(this); } }

    public override string NodeName => nameof(ParenthesizedStatement);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Statement is not null)
            visitor.Visit(Statement);

        base.AcceptChildren(ref visitor);
    }
}
