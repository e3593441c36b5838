/*
 * ALTER APPLICATION ROLE: the role in Target and the WITH items in Items.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

/// <summary>
/// Keeps the role name as a single child and the WITH items in a list that is created, owned by
/// this statement, when Items is first read. AcceptChildren visits the name and then each non-null
/// item in list order before the base node.
/// </summary>
internal sealed class TsqlBatchStatement : Statement
{
    private SimpleName _target;
    private OwnedList<AlterApplicationRoleNode> _items;

    public TsqlBatchStatement(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal SimpleName Target
    {
        get => _target;
        set { _target = value; value?.SetParentNode(this); }
    }

    [Child]
    internal OwnedList<AlterApplicationRoleNode> Items => _items ??= new OwnedList<AlterApplicationRoleNode>(this);

    public override string NodeName => nameof(TsqlBatchStatement);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Target != null) visitor.Visit(Target);
        if (_items != null)
            foreach (var item in _items)
                if (item != null) visitor.Visit(item);
        base.AcceptChildren(ref visitor);
    }
}
