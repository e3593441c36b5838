/*
 * Clause node that can hold a condition expression, a cursor name, or both, plus a WhereType and a
 * GlobalCursor flag.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class WhereClause(TextRange textRange) : AstNode(textRange)
{
    public WhereType Type { get;set; }
    [Child] public Expression Expression { get=>field; set{field = value; value?.SetParentNode(this);} }
    [Child] public Identifier CursorName { get=>field; init{field = value; value?.SetParentNode(this);} }
    public bool GlobalCursor { get;init; }

    public override string NodeName { get; } = nameof(WhereClause).ToUpper();

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Only the two node children are visited, the expression before the cursor name. Type and
        // GlobalCursor are plain values.
        if (Expression is not null)
            visitor.Visit(Expression);

        if (CursorName is not null)
            visitor.Visit(CursorName);

        base.AcceptChildren(ref visitor);
    }
}
