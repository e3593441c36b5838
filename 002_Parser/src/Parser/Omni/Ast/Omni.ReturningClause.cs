/*
 * Represents a RETURNING clause as a tree node. It holds an optional output name, an AsTrue flag
 * and an array of returned items. AcceptChildren visits the output name, then each non-null item
 * in order. The flag is not a node and is never visited.
 */
using Parser.Base;
namespace Parser.Omni.Ast;

/// <summary>
/// <c>RETURNING item INTO var</c>
/// </summary>
public sealed class ReturningClause(TextRange textRange) : AstNode(textRange)
{
    [Child]
    public Identifier? OutputName
    {
        get;
        init { field = value; value?.SetParentNode(this); }
    }

    /// <summary>
    /// Plain bool stored alongside the nodes. Traversal ignores it.
    /// </summary>
    public bool AsTrue { get; init; }

    [Child]
    public ReturningItem[]? Items
    {
        get;
        init
        {
            field = value;
            if (value is not null)
                foreach (var i in value)
                    i?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(ReturningClause);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // The output name is visited before the items. With items [e1, null, e2], a visitor sees
        // OutputName, e1, e2.
        if (OutputName != null) visitor.Visit(OutputName);
        if (Items is not null)
            foreach (var c in Items)
                if (c is not null)
                    visitor.Visit(c);

        base.AcceptChildren(ref visitor);
    }
}
