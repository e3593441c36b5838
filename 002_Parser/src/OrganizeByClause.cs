/*
 * Holds an organisation clause as a tree node, with the kind as a plain value, an optional
 * overflow clause, and two owned lists of column lists and identifiers. Traversal visits the
 * overflow clause, then every column list, then every identifier, then the base class's children.
 */
using Parser.Base;
using Parser.Db2;

internal sealed class OrganizeByClause : AstNode
{
    private OrganizeByType _organizeType;
    private OwnedList<ColumnListNode>? _columns;
    private OwnedList<IdentifierExpression>? _values;
    private OverflowClauseNode? _target;

    public OrganizeByClause(TextRange range)
        : base(range)
    {
    }

    internal OrganizeByType GetOrganizeType() => _organizeType;

    internal void SetOrganizeType(OrganizeByType organizeByType) => _organizeType = organizeByType;

    [Child]
    internal OverflowClauseNode? Target
    {
        get => _target;
        set
        {
            _target = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Both lists are created on first read and owned by this node, so visiting allocates them even
    /// when empty; null entries are skipped.
    /// </summary>
    [Child]
    internal OwnedList<ColumnListNode> Columns => _columns ??= new(this);

    [Child]
    internal OwnedList<IdentifierExpression> Values => _values ??= new(this);


    /// <inheritdoc/>
    public override string NodeName => nameof(OrganizeByClause);

    /// <inheritdoc/>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.Target is not null)
            visitor.Visit(this.Target);
        if (this.Columns is not null)
            foreach (var nd in this.Columns)
            {
                if (nd is not null)
                    visitor.Visit(nd);
            }
        if (this.Values is not null)
            foreach (var nd in this.Values)
            {
                if (nd is not null)
                    visitor.Visit(nd);
            }
        base.AcceptChildren(ref visitor);
    }

}
