/*
 * Gathers the optional settings of a heap-organized table: table compression, the in-memory clause
 * and the ILM clause. Each is linked back to this node when set. AcceptChildren visits the present
 * ones in exactly that order, then the base children, so absent settings never reach the visitor
 * as nulls.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// HEAP ORGANIZATION
/// </summary>
public sealed class HeapOrgTableClause : AstNode
{
    public HeapOrgTableClause(TextRange textRange)
        : base(textRange)
    {
    }

    [Child]
    public TableCompression? TableCompression
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public InMemoryTableClause? InMemoryTable
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public IlmClause? Ilm
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(HeapOrgTableClause);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (TableCompression is not null) visitor.Visit(TableCompression);
        if (InMemoryTable is not null) visitor.Visit(InMemoryTable);
        if (Ilm is not null) visitor.Visit(Ilm);

        base.AcceptChildren(ref visitor);
    }
}
