/*
 * Represents a column-level foreign key reference: the referenced table and column plus optional
 * delete and update actions. All four are child nodes linked back to this clause.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class ColumnReferencesClause(TextRange textRange) : AstNode(textRange)
{
    [Child]
    public FullName? ReferencedTable { get; init {field = value; value?.SetParentNode(this); } }

    /// <summary>
    /// A nullable flag, not a node: null is kept apart from false, and the flag is never visited.
    /// </summary>
    public bool? CheckOption { get; init; }

    [Child]
    public Identifier? ReferencedColumn { get; init {field = value; value?.SetParentNode(this); } }

    [Child]
    public ForeignKeyAction? DeleteAction { get; init {field = value; value?.SetParentNode(this); } }

    [Child]
    public ForeignKeyAction? UpdateAction { get; init {field = value; value?.SetParentNode(this); } }

    public override string NodeName => "ColumnReferencesClause";

    /// <summary>
    /// Visits the table, then the column, the delete action and the update action, skipping any
    /// that are null.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (ReferencedTable is not null)
            visitor.Visit(ReferencedTable);
        if (ReferencedColumn is not null)
            visitor.Visit(ReferencedColumn);
        if (DeleteAction is not null)
            visitor.Visit(DeleteAction);
        if (UpdateAction is not null)
            visitor.Visit(UpdateAction);

        base.AcceptChildren(ref visitor);
    }
}
