/*
 * Holds three small syntax-tree node types and an abstract expression base. PlaceholderNode2 has
 * no children, ExpressionList2 keeps an ordered list of expressions created on first read, and
 * ExpressionWrapper2 wraps one name child. Each node name is fetched from StringResolver on every
 * read. Each AcceptChildren visits the children that exist before the base walk.
 */
#nullable enable

using System.Text;
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.Base.Interfaces.Ast;
internal sealed class PlaceholderNode2 : AstNode
{
    public override string NodeName => StringResolver.GetString(-322488292);

    public PlaceholderNode2(TextRange textRange) : base(textRange) { }
}

internal sealed class ExpressionList2 : AstNode
{
    /// <summary>
    /// Stays null until Items is first read, so no empty list is allocated just to be walked.
    /// </summary>
    private OwnedList<SqlExpression>? _items;

    [Child]
    internal OwnedList<SqlExpression> Items
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _items ?? (_items = new OwnedList<SqlExpression>(this));
    }

    public ExpressionList2(TextRange textRange) : base(textRange) { }

    public override string NodeName => StringResolver.GetString(-322543492);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Tests the field rather than Items, so walking a node whose list was never used does not
        // create one; null items are skipped.
        if (_items != null) { foreach (var x in Items) { if (x != null) visitor.Visit(x); } }
        base.AcceptChildren(ref visitor);
    }
}

internal sealed class ExpressionWrapper2 : AstNode
{
    private SimpleName? _innerExpression;

    [Child] internal SimpleName? InnerExpression { get => _innerExpression; set { _innerExpression = value; value?.SetParentNode(this); } }

    public ExpressionWrapper2(TextRange textRange) : base(textRange) { }

    public override string NodeName => StringResolver.GetString(-322563126);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (InnerExpression != null) { visitor.Visit(InnerExpression); }
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Adds no members; subclasses only get the constructor that passes the TextRange to SqlExpression.
/// </summary>
internal abstract class BaseExpression : SqlExpression
{
    protected BaseExpression(TextRange textRange) : base(textRange) { }
}
