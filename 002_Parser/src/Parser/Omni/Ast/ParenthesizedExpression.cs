/*
 * A parenthesized expression list.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

/// <summary>
/// Represents a parenthesized list of expressions. Setting Expressions makes this node the parent
/// of each non-null element, and AcceptChildren visits those elements in array order before calling
/// the base AcceptChildren.
/// </summary>
public sealed class ParenthesizedExpression(TextRange textRange) : Expression(textRange)
{
    /// <summary>
    /// Null elements are kept in the array but skipped both here and during visiting.
    /// </summary>
    [Child] public Expression[]? Expressions { get; init { field = value; if (value != null) foreach (var item in value) item?.SetParentNode(this); } }

    public override string NodeName => nameof(ParenthesizedExpression);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Expressions is not null)
            foreach (var item in Expressions)
                if (item is not null)
                    visitor.Visit(item);

        base.AcceptChildren(ref visitor);
    }
}
