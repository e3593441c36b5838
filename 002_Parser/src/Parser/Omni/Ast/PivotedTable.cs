/*
 * Node pairing a table reference with the pivot clause applied to it and an identifier alias. All
 * three use set accessors, so they can be assigned or replaced after construction, and each
 * assignment parents the new value to this node.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// Represents PivotedTable.
/// </summary>
public sealed class PivotedTable : AstNode
{
    /// <inheritdoc />
    public PivotedTable(TextRange textRange)
        : base(textRange)
    {
    }

    /// <inheritdoc />
    [Child]
    public TableReference? TableReference
    {
        get;
        set
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <inheritdoc />
    [Child]
    public PivotClause? Clause
    {
        get;
        set
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Generated alias.
    /// </summary>
    [Child]
    public Identifier? Alias
    {
        get;
        set
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <inheritdoc />
    public override string NodeName => nameof(PivotedTable);

    /// <inheritdoc />
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Visit order is table reference, then pivot clause, then alias, so the pivoted source is
        // always seen before the clause applied to it.
        if (TableReference is not null) visitor.Visit(TableReference);
        if (Clause is not null) visitor.Visit(Clause);
        if (Alias is not null) visitor.Visit(Alias);

        base.AcceptChildren(ref visitor);
    }
}
