/*
 * A Teradata node holding a qualified name, a subquery, a list of expressions and one boolean. The
 * name and the subquery are re-parented by their setters. The expression list is created on first
 * read with this node as owner. Visitors see Header, then Footer, then each non-null list item, so
 * the subquery is always reached before any list item.
 */
using Parser.Base;
using Parser.Teradata.Ast;

internal sealed class ExpressionListNode9(TextRange range) : AstNode(range)
{
    /// <summary>
    /// Plain state, read through GetFlag and written through SetFlag; it is never visited.
    /// </summary>
    private bool flag;
    private OwnedList<Expression> items;
    private QualifiedNameExpression header;
    private SubqueryExpression footer;

    [Child]
    internal QualifiedNameExpression Header {
        get {
            return header;
        }
        set {
            header = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SubqueryExpression Footer {
        get {
            return footer;
        }
        set {
            footer = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OwnedList<Expression> Items {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get {
            return items ?? (items = new OwnedList<Expression>(this));
        }
    }

    internal bool GetFlag()
    {
        return flag;
    }

    internal void SetFlag(bool value)
    {
        flag = value;
    }
    
    public override string NodeName => StringResolver.GetString(-322622985);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Header is not null) {
            visitor.Visit(Header);
        }

        if (Footer is not null) {
            visitor.Visit(Footer);
        }

        if (Items is not null) {
            foreach (var expressionx in Items) {
                if (expressionx is not null) {
                    visitor.Visit(expressionx);
                }
            }
        }
        base.AcceptChildren(ref visitor);
    }
}
