/*
 * One WHEN clause of a Db2 MERGE: the action (UPDATE, DELETE, INSERT or SIGNAL), its extra condition, the SET items of an update, and the columns and VALUES of an insert.
 */
using Parser.Base;
using Parser.Db2;

/// <summary>
/// Each child slot below either has a setter that makes this node the child's parent or is a list
/// created with this node as owner, so every part of the clause hangs under this node.
/// </summary>
internal sealed class MergeWhenNode : AstNode
{
    /// <summary>
    /// The action kind is plain state, read and written only through the accessor pair, and it is
    /// never visited as a child.
    /// </summary>
    private MergeActionType _actionType;
    private Parser.Db2.Ast.Expression _condition;
    private OwnedList<SetClauseNode> _updateItems;
    private OwnedList<IdentifierExpression> _insertItems;
    private ValuesClauseNode _values;

    public MergeWhenNode(TextRange range) : base(range)
    {
    }

    internal MergeActionType GetActionType() => _actionType;

    internal void SetActionType(MergeActionType value) => _actionType = value;

    [Child]
    internal Parser.Db2.Ast.Expression Condition
    {
        get => _condition;
        set
        {
            _condition = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// The list is created empty on first read, owned by this node.
    /// </summary>
    [Child]
    internal OwnedList<SetClauseNode> UpdateItems => _updateItems ??= new OwnedList<SetClauseNode>(this);

    [Child]
    internal OwnedList<IdentifierExpression> InsertItems => _insertItems ??= new OwnedList<IdentifierExpression>(this);

    [Child]
    internal ValuesClauseNode Values
    {
        get => _values;
        set
        {
            _values = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(MergeWhenNode);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Condition != null)
            visitor.Visit(Condition);
        // Reading UpdateItems and InsertItems here creates empty lists if none exist yet, so
        // visiting allocates them. Null entries are skipped. The order is condition, update items,
        // insert items, values, then the base class's children.
        foreach (var item in UpdateItems)
            if (item != null)
                visitor.Visit(item);
        foreach (var item in InsertItems)
            if (item != null)
                visitor.Visit(item);
        if (Values != null)
            visitor.Visit(Values);

        base.AcceptChildren(ref visitor);
    }
}
