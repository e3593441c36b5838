/*
 * Node with the same three children as VarrayColProperties, except that its Storage is itself a
 * VarrayStorageClause, so storage clauses can nest into a chain.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public class VarrayStorageClause(TextRange textRange) : AstNode(textRange)
{
    [Child] public SubstitutableColumnClause SubstitutableColumnClause { get=>field; init{field = value; value?.SetParentNode(this);} }
    [Child] public FullName Item { get=>field; init{field = value; value?.SetParentNode(this);} }
    /// <summary>
    /// Visiting this child recurses into the nested clause, so traversal walks the whole chain down
    /// to a clause whose Storage is null.
    /// </summary>
    [Child] public VarrayStorageClause Storage { get=>field; init{field = value; value?.SetParentNode(this);} }
    
    public override string NodeName { get; } = nameof(VarrayStorageClause).ToUpper();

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
