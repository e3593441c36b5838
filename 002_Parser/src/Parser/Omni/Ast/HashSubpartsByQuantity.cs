/*
 * Holds a subpartition count and the tablespace list for a hash subpartition spec. Both are linked
 * back to this node when set. AcceptChildren visits the count first, then each non-null tablespace
 * in list order, then the base children.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// SUBPARTITIONS
/// </summary>
public sealed class HashSubpartsByQuantity : AstNode
{
    public HashSubpartsByQuantity(TextRange textRange)
        : base(textRange)
    {
    }

    /// <summary>
    /// Number of subpartitions.
    /// </summary>
    [Child]
    public IntegerLiteral? Quantity
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Tablespace name list.
    /// (PARTITION ... STORE IN (TABLESPACE_NAME, TABLESPACE_NAME2, ...))
    /// </summary>
    [Child]
    public Identifier[]? Tablespaces
    {
        get;
        init
        {
            field = value;
            if (value is not null)
            {
                foreach (var item in value)
                    item?.SetParentNode(this);
            }
        }
    }

    public override string NodeName => nameof(HashSubpartsByQuantity);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Quantity is not null) visitor.Visit(Quantity);

        // A null Tablespaces array visits nothing. Entries are visited in the order they were
        // given.
        if (Tablespaces is not null)
        {
            foreach (var node in Tablespaces)
            {
                if (node is not null) visitor.Visit(node);
            }
        }

        base.AcceptChildren(ref visitor);
    }
}
