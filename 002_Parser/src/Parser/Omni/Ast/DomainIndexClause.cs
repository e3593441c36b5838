/*
 * Collects the parts of a domain index clause, all optional: an index type name, a parallel
 * clause, a parameters string and a local domain index clause. Each init accessor stores the node
 * and parents it to this clause. AcceptChildren visits them in declaration order, skipping nulls,
 * then visits the base children.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public class DomainIndexClause : AstNode
{
    public DomainIndexClause(TextRange textRange) 
        : base(textRange)
    {
    }

    [Child]
    public FullName? IndexType 
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }
    
    [Child]
    public ParallelClause? ParallelClause 
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }
    
    /// <summary>
    /// Held as a single string literal rather than separate nodes, so visitors see one literal for
    /// all the parameters.
    /// </summary>
    [Child]
    public StringLiteral? Parameters
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }
    
    [Child]
    public LocalDomainIndexClause? LocalDomainIndexClause 
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => "DOMAIN INDEX CLAUSE";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (IndexType != null) visitor.Visit(IndexType);
        if (ParallelClause != null) visitor.Visit(ParallelClause);
        if (Parameters != null) visitor.Visit(Parameters);
        if (LocalDomainIndexClause != null) visitor.Visit(LocalDomainIndexClause);
        base.AcceptChildren(ref visitor);
    }
}
