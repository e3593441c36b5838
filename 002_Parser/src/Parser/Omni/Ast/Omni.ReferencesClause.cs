/*
 * Represents a foreign-key REFERENCES clause as a tree node. It holds the referenced table, its
 * column list, and the delete and update action nodes. Node children are parented to this clause
 * when assigned. The traversal order differs from the syntax in the summary: the table, then the
 * delete action, then the update action, and only then the columns.
 */
using Parser.Base;
namespace Parser.Omni.Ast;

/// <summary>
/// <c>[CONSTRAINT c] [FOREIGN KEY (cols)] REFERENCES table (cols) [ON DELETE action] ...</c>
/// </summary>
public sealed class ReferencesClause(TextRange textRange) : AstNode(textRange)
{
    [Child]
    public FullName? ReferencedTable
    {
        get;
        init { field = value; value?.SetParentNode(this); }
    }

    /// <summary>
    /// This nullable bool is not a node, so no visitor reaches it. Null, true and false are three
    /// distinct stored states.
    /// </summary>
    public bool? CheckOption { get; init; }

    [Child]
    public Identifier[]? ReferencedColumns
    {
        get;
        init
        {
            field = value;
            if (value is not null)
                foreach (var i in value)
                    i?.SetParentNode(this);
        }
    }

    [Child]
    public ForeignKeyAction? DeleteAction
    {
        get;
        init { field = value; value?.SetParentNode(this); }
    }

    [Child]
    public ForeignKeyAction? UpdateAction
    {
        get;
        init { field = value; value?.SetParentNode(this); }
    }

    public override string NodeName => nameof(ReferencesClause);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (ReferencedTable != null) visitor.Visit(ReferencedTable);
        if (DeleteAction != null) visitor.Visit(DeleteAction);
        if (UpdateAction != null) visitor.Visit(UpdateAction);
        // The columns come last, so a visitor that collects names sees actions before columns. For
        // example, table t, ON DELETE x, cols (a, b) is visited as t, x, a, b.
        if (ReferencedColumns is not null)
            foreach (var c in ReferencedColumns)
                if (c is not null)
                    visitor.Visit(c);

        base.AcceptChildren(ref visitor);
    }
}
