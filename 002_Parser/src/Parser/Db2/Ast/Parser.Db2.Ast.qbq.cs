/*
 * Holds a block-shaped statement in the Teradata statement model, with five optional single
 * children and a list of nested statements. The column, where, group and order parts are
 * identifier nodes, while the having part is itself a statement. Every child set through a
 * property takes this node as its parent, and the list is created on first read with this node as
 * owner.
 */
using System.Runtime.CompilerServices;
using Parser.Base;

#nullable disable

namespace Parser.Db2.Ast;

internal sealed class TeradataBlockStatement : Parser.Teradata.Ast.Statement
{
    public TeradataBlockStatement(TextRange TextRange) : base(TextRange)
    {
    }

    private IdentifierNode columnClause;

    [Child]
    internal IdentifierNode ColumnClause { get => columnClause; set { columnClause = value; value?.SetParentNode(this); } }

    private IdentifierNode whereClause;

    [Child]
    internal IdentifierNode WhereClause { get => whereClause; set { whereClause = value; value?.SetParentNode(this); } }

    private IdentifierNode groupClause;

    [Child]
    internal IdentifierNode GroupClause { get => groupClause; set { groupClause = value; value?.SetParentNode(this); } }

    /// <summary>
    /// Typed as a full statement rather than an identifier node, so any Teradata statement can be
    /// stored here.
    /// </summary>
    private Parser.Teradata.Ast.Statement havingStatement;

    [Child]
    internal Parser.Teradata.Ast.Statement HavingStatement { get => havingStatement; set { havingStatement = value; value?.SetParentNode(this); } }

    private IdentifierNode orderClause;

    [Child]
    internal IdentifierNode OrderClause { get => orderClause; set { orderClause = value; value?.SetParentNode(this); } }

    private OwnedList<Parser.Teradata.Ast.Statement> statements;

    [Child]
    internal OwnedList<Parser.Teradata.Ast.Statement> Statements { [MethodImpl(MethodImplOptions.AggressiveInlining)] get => statements ??= new OwnedList<Parser.Teradata.Ast.Statement>(this); }

    public override string NodeName => StringResolver.GetString(-322513699);

    /// <summary>
    /// Visits the column, where, group, having and order parts in that order, then each nested
    /// statement in list order with nulls skipped, and last the base class's children.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.ColumnClause is not null) visitor.Visit(ColumnClause);
        if (this.WhereClause is not null) visitor.Visit(WhereClause);
        if (this.GroupClause is not null) visitor.Visit(GroupClause);
        if (this.HavingStatement is not null) visitor.Visit(HavingStatement);
        if (this.OrderClause is not null) visitor.Visit(OrderClause);
        if (this.Statements is not null)
        {
            foreach (var item in Statements)
            {
                if (item is not null) visitor.Visit(item);
            }
        }

        base.AcceptChildren(ref visitor);
    }
}
