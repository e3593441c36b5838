/*
 * Node for one entry of a physical attributes clause. It holds an enum Type plus five optional
 * children: four expressions for PCTFREE, PCTUSED, INITRANS and MAXTRANS, and a STORAGE clause.
 * The code does not tie Type to which children are filled, and the expressions are kept as parsed
 * with no range check. Each child is init-only and parented to this node when assigned.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// Represents PhysicalAttributesClauseItem.
/// </summary>
public class PhysicalAttributeItem : AstNode
{
    /// <summary>
    /// Represents the type of physical attributes clause.
    /// </summary>
    public PhysicalAttributeItemType Type { get; init; }

    /// <inheritdoc />
    public PhysicalAttributeItem(TextRange textRange)
        : base(textRange)
    {
    }

    /// <summary>
    /// PCTFREE
    /// </summary>
    [Child]
    public Expression? Pctfree
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// PCTUSED
    /// </summary>
    [Child]
    public Expression? Pctused
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// INITRANS
    /// </summary>
    [Child]
    public Expression? IniTrans
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// MAXTRANS
    /// </summary>
    [Child]
    public Expression? MaxTrans
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// STORAGE(...)
    /// </summary>
    [Child]
    public StorageClause? Storage
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <inheritdoc />
    public override string NodeName => nameof(PhysicalAttributeItem);

    /// <inheritdoc />
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Children reach the visitor in the order PCTFREE, PCTUSED, INITRANS, MAXTRANS, STORAGE,
        // with nulls skipped. Type is not visited because it is not a node.
        if (Pctfree is not null) visitor.Visit(Pctfree);
        if (Pctused is not null) visitor.Visit(Pctused);
        if (IniTrans is not null) visitor.Visit(IniTrans);
        if (MaxTrans is not null) visitor.Visit(MaxTrans);
        if (Storage is not null) visitor.Visit(Storage);

        base.AcceptChildren(ref visitor);
    }
}
