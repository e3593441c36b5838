/*
 * Represents opening a cursor for a query given as a Select, as an expression, or both, since
 * nothing here prevents setting both. Each non-null part is linked and visited cursor first, then
 * Select, then Expression.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class OpenFor : Statement
{
    private FullName cursor;
    private Select select;
    private Expression expression;

    public OpenFor(TextRange textRange) : base(textRange) { }

    [Child]
    public FullName Cursor
    {
        get => cursor;
        init
        {
            cursor = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public Select Select
    {
        get => select;
        init
        {
            select = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public Expression Expression
    {
        get => expression;
        init
        {
            expression = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(OpenFor);

    /// <summary>
    /// The base class's children are visited last, after the query part.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Cursor != null)
            visitor.Visit(Cursor);
        if (Select != null)
            visitor.Visit(Select);
        if (Expression != null)
            visitor.Visit(Expression);
        base.AcceptChildren(ref visitor);
    }
}
