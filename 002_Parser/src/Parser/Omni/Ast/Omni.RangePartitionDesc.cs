/*
 * Represents one range partition descriptor as a tree node. It has five optional children: a
 * values clause, a partition description, a partition name, a hash-subpartition count and an array
 * of subpartition items. Each child is linked back to this node when it is assigned in an object
 * initializer. AcceptChildren passes the children that are present to a visitor in declaration
 * order, then calls the base class.
 */
using Parser.Base;
namespace Parser.Omni.Ast;

/// <summary>
/// <c>RANGE [ values ] [ subpartition clauses ]</c>
/// </summary>
public sealed class RangePartitionDesc(TextRange textRange) : AstNode(textRange)
{
    [Child]
    public RangeValuesClause? ValuesClause
    {
        get;
        // The init accessor stores the value and makes this node its parent in one step, so the
        // link exists as soon as the initializer runs. A null value is stored with no call.
        init { field = value; value?.SetParentNode(this); }
    }

    [Child]
    public TablePartitionDescription? TablePartitionDescription
    {
        get;
        init { field = value; value?.SetParentNode(this); }
    }

    [Child]
    public Identifier? Partition
    {
        get;
        init { field = value; value?.SetParentNode(this); }
    }

    [Child]
    public HashSubpartsByQuantity? HashSubpartsByQuantity
    {
        get;
        init { field = value; value?.SetParentNode(this); }
    }

    [Child]
    public SubpartitionItem[]? Items
    {
        get;
        init
        {
            // Null entries stay in the array but get no parent link. AcceptChildren also skips
            // them, so [a, null, b] links and visits only a and b.
            field = value;
            if (value is not null)
                foreach (var i in value)
                    i?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(RangePartitionDesc);

    /// <summary>
    /// The visitor is passed by ref, so a struct visitor's state changes carry across every Visit
    /// call here and into the base call.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (ValuesClause != null) visitor.Visit(ValuesClause);
        if (TablePartitionDescription != null) visitor.Visit(TablePartitionDescription);
        if (Partition != null) visitor.Visit(Partition);
        if (HashSubpartsByQuantity != null) visitor.Visit(HashSubpartsByQuantity);
        if (Items is not null)
            foreach (var c in Items)
                if (c is not null)
                    visitor.Visit(c);

        base.AcceptChildren(ref visitor);
    }
}
