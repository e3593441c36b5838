/*
 * Represents a RIGHT call built on SpecificFunction. It holds the character expression and the
 * count expression, each parented on assignment and visited in that order before the base call.
 */
using Parser.Base;
namespace Parser.Omni.Ast;

/// <summary>
/// <c>RIGHT(expr, count)</c>
/// </summary>
public sealed class RightFunction(TextRange textRange) : SpecificFunction(textRange)
{
    [Child]
    public Expression? CharExpression
    {
        get;
        init { field = value; value?.SetParentNode(this); }
    }

    /// <summary>
    /// Unlike ReplaceFunction's children, these are init-only and cannot be swapped after
    /// construction.
    /// </summary>
    [Child]
    public Expression? NumChars
    {
        get;
        init { field = value; value?.SetParentNode(this); }
    }

    public override string NodeName => nameof(RightFunction);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (CharExpression != null) visitor.Visit(CharExpression);
        if (NumChars != null) visitor.Visit(NumChars);

        base.AcceptChildren(ref visitor);
    }
}
