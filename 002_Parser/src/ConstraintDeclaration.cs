/*
 * Three T-SQL helper nodes: a list of wrapped items, a list of identifiers, and a pair of names.
 * The lists are created on first read with the node as owner and are walked in order, skipping
 * null entries. The pair visits Left then Right. Each node visits the base node's children last.
 */
using System.Runtime.CompilerServices;
using Parser.Base;

internal sealed class ItemListNode14(TextRange range) : AstNode(range)
{
    /// <summary>
    /// TableSourceClause.Options holds this type, so these items are what a walk of that clause
    /// reaches through Options.
    /// </summary>
    [Child] internal OwnedList<WrapperNode9> Items { [MethodImpl(MethodImplOptions.AggressiveInlining)] get => field ??= new(this); }

    public override string NodeName => StringResolver.GetString(-322558116);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        foreach (var item in Items)
        {
            if (item != null) visitor.Visit(item);
        }
        base.AcceptChildren(ref visitor);
    }
}

internal sealed class ElementListNode2(TextRange range) : AstNode(range)
{
    [Child] internal OwnedList<IdentifierNode> Elements { [MethodImpl(MethodImplOptions.AggressiveInlining)] get => field ??= new(this); }

    public override string NodeName => StringResolver.GetString(-322516581);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        foreach (var element in Elements)
        {
            if (element != null) visitor.Visit(element);
        }
        base.AcceptChildren(ref visitor);
    }
}

internal sealed class PairNode10(TextRange range) : AstNode(range)
{
    /// <summary>
    /// Either side may be null; a pair with only Right set still visits Right.
    /// </summary>
    [Child] internal SimpleName? Left { get => field; set { field = value; value?.SetParentNode(this); } }
    [Child] internal SimpleName? Right { get => field; set { field = value; value?.SetParentNode(this); } }

    public override string NodeName => StringResolver.GetString(-322563267);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Left != null) visitor.Visit(Left);
        if (Right != null) visitor.Visit(Right);
        base.AcceptChildren(ref visitor);
    }
}
