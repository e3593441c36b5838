/*
 * Holds the drop clause of a T-SQL ALTER TABLE statement: the kind of item dropped, the IF EXISTS
 * flag, the list of qualified names to drop, and an optional action name and clustered-constraint
 * option.
 */
using Parser.Base;
using Parser.Base.Binding;
using Parser.TSQL.Base;
using System;
using System.Text;

internal sealed class AlterTableDropStatement : Parser.Base.AstNode
{
    private Parser.TSQL.Base.AlterTableDropItemType dropItemType;

    private bool ifExists;

    /// <summary>
    /// Created on first read of DropItems and owned by this node.
    /// </summary>
    private OwnedList<FullyQualifiedNameNode>? dropItems;

    private SimpleName? action;

    private DropClusteredConstraintNode? option;

    public AlterTableDropStatement(TextRange textRange) : base(textRange)
    {
    }

    internal Parser.TSQL.Base.AlterTableDropItemType GetDropItemType()
    {
        return dropItemType;
    }

    internal void SetDropItemType(Parser.TSQL.Base.AlterTableDropItemType value)
    {
        dropItemType = value;
    }

    internal bool GetIfExists()
    {
        return ifExists;
    }

    internal void SetIfExists(bool value)
    {
        ifExists = value;
    }

    [Child]
    internal SimpleName? Action
    {
        get => action;
        set
        {
            action = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal DropClusteredConstraintNode? Option
    {
        get => option;
        set
        {
            option = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OwnedList<FullyQualifiedNameNode> DropItems => dropItems ??= new OwnedList<FullyQualifiedNameNode>(this);

    public override string NodeName => StringResolver.GetString(-322552611);

    /// <summary>
    /// Only node children are visited, in the order action, option, then drop items. The item type
    /// and IF EXISTS flag are plain fields and are never visited.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Action != null)
        {
            visitor.Visit(Action);
        }

        if (Option != null)
        {
            visitor.Visit(Option);
        }

        foreach (var dropItem in DropItems)
        {
            if (dropItem != null)
            {
                visitor.Visit(dropItem);
            }
        }

        base.AcceptChildren(ref visitor);
    }
}
