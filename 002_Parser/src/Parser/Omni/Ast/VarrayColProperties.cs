/*
 * Partition item node with a substitutable-column clause, an item name and a VarrayStorageClause,
 * each attached to this node as parent on init. Traversal visits them in that order and then the
 * PartitionItem children. The class is not sealed, so other types can derive from it.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public class VarrayColProperties(TextRange textRange) : PartitionItem(textRange)
{
    [Child] public SubstitutableColumnClause SubstitutableColumnClause { get=>field; init{field = value; value?.SetParentNode(this);} }
    [Child] public FullName Item { get=>field; init{field = value; value?.SetParentNode(this);} }
    [Child] public VarrayStorageClause Storage { get=>field; init{field = value; value?.SetParentNode(this);} }
    public override string NodeName { get; } = nameof(VarrayColProperties).ToUpper();
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (SubstitutableColumnClause is not null)
            visitor.Visit(SubstitutableColumnClause);

        if (Item is not null)
            visitor.Visit(Item);

        if (Storage is not null)
            visitor.Visit(Storage);

        base.AcceptChildren(ref visitor);
    }
}
