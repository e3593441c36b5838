/*
 * The FROM clause of a Db2 query: its table references in order.
 */
using System.Linq;
using Parser.Base;
using Parser.Db2;

internal sealed class FromClause2 : AstNode
{
    private OwnedList<TableReferenceNode3> _tableReferences;

    public FromClause2(TextRange range) : base(range)
    {
    }

    [Child]
    internal OwnedList<TableReferenceNode3> TableReferences => _tableReferences ??= new OwnedList<TableReferenceNode3>(this);

    /// <summary>
    /// The Omni FROM clause: one table-reference item per reference, in order.
    /// </summary>
    internal Parser.Omni.Ast.FromClause ToOmniFromClause()
        => new Parser.Omni.Ast.FromClause(TextRange)
        {
            Items = TableReferences.Select(item => new Parser.Omni.Ast.FromClauseItem(item.TextRange)
            {
                Type = Parser.Omni.FromClauseItemType.TableReference,
                TableReference = item.ToOmniTableReference(),
            }).ToArray()
        };

    public override string NodeName => nameof(FromClause2);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        foreach (var item in TableReferences)
            if (item != null)
                visitor.Visit(item);

        base.AcceptChildren(ref visitor);
    }
}
