/*
 * Groups the three ILM policy kinds, compression, in-memory and tiering, each as an optional child
 * linked back to this clause on init. AcceptChildren visits whichever are set in that order, then
 * the base children. Nothing here requires exactly one of them to be set.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// ILMPolicy_clause = TABLE OF [ILMFunction_name] {ROW | SEGMENT | GROUP} {COMPRESS, INMEMORY, TIERING}
/// </summary>
public sealed class IlmPolicyClause : AstNode
{
    public IlmPolicyClause(TextRange textRange)
        : base(textRange)
    {
    }

    [Child]
    public IlmCompressionPolicy? CompressionPolicy
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public IlmInMemoryPolicy? InMemoryPolicy
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public IlmTieringPolicy? TieringPolicy
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(IlmPolicyClause);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // A clause with none of the three set still visits the base children.
        if (CompressionPolicy is not null) visitor.Visit(CompressionPolicy);
        if (InMemoryPolicy is not null) visitor.Visit(InMemoryPolicy);
        if (TieringPolicy is not null) visitor.Visit(TieringPolicy);

        base.AcceptChildren(ref visitor);
    }
}
