/*
 * Records a reference to another table: the referenced table, a column list, and the delete and
 * update actions. The two actions are plain values behind getter and setter methods and are never
 * visited. The table and columns are child nodes bound to this node. Visiting goes table first,
 * then each non-null column, then the base node's children.
 */
using Parser.Base;
using Parser.Db2;
using System.Runtime.CompilerServices;

internal sealed class ReferenceConstraint(TextRange range) : AstNode(range)
{
    /// <summary>
    /// Both actions stay at the enum's default value until the parser calls the matching setter.
    /// </summary>
    private ReferencesActionType _onDeleteAction;
    private ReferencesActionType _onUpdateAction;
    private OwnedList<IdentifierExpression>? _columns;
    private QualifiedName2? _referencedTable;

    internal ReferencesActionType GetOnDeleteAction()
    {
        return _onDeleteAction;
    }

    internal void SetOnDeleteAction(ReferencesActionType action)
    {
        _onDeleteAction = action;
    }

    internal ReferencesActionType GetOnUpdateAction()
    {
        return _onUpdateAction;
    }

    internal void SetOnUpdateAction(ReferencesActionType action)
    {
        _onUpdateAction = action;
    }

    [Parser.Base.Child]
    internal QualifiedName2? ReferencedTable
    {
        get { return _referencedTable; }
        set
        {
            _referencedTable = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal OwnedList<IdentifierExpression> Columns
    {
        // The list is created on first read with this node as its owner, so the getter never
        // returns null.
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get { return _columns ??= new OwnedList<IdentifierExpression>(this); }
    }

    public override string NodeName => StringResolver.GetString(-322515728);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (ReferencedTable != null)
            visitor.Visit(ReferencedTable);

        if (Columns != null)
        {
            foreach (var child in Columns)
            {
                if (child is not null)
                    visitor.Visit(child);
            }
        }

        base.AcceptChildren(ref visitor);
    }
}
