/*
 * Models DROP INDEX with an optional index name and an optional qualified table name, each
 * parented to this node on assignment. AcceptChildren visits IndexName before TableName, skipping
 * nulls, then the base children.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class DropIndex : Statement
{
    public DropIndex(TextRange textRange) 
        : base(textRange)
    {
    }

    [Child]
    public Identifier? IndexName 
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }
    
    /// <summary>
    /// Typed as a qualified FullName, while the index name is a single Identifier.
    /// </summary>
    [Child]
    public FullName? TableName 
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => "DROP INDEX";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (IndexName != null) visitor.Visit(IndexName);
        if (TableName != null) visitor.Visit(TableName);
        base.AcceptChildren(ref visitor);
    }
}
