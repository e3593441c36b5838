/*
 * Holds one item of a DB2 table definition, a kind value plus optional column, period and
 * constraint children, and converts it into the dialect-neutral CreateTableItem. The kind, set
 * through SetItemType, decides which child ToCreateTableItem reads; setters parent each child to
 * this node and AcceptChildren visits all present children.
 */
using System;
using Parser.Base;
using Parser.Db2;

internal sealed class Db2CreateTableItem : AstNode
{
    /// <summary>
    /// Not checked against which child is set; ToCreateTableItem reads only the child that matches
    /// it.
    /// </summary>
    private TableItemType _type;
    private ColumnDefinitionNode8? _columnItem;
    /// <summary>
    /// Visited by AcceptChildren but never read by ToCreateTableItem.
    /// </summary>
    private PeriodDefinitionNode? _extraItem;
    private TableConstraintNode2? _constraintItem;

    public Db2CreateTableItem(TextRange range)
        : base(range)
    {
        // left blank
    }

    /// <summary>
    /// A Column kind yields an item with ColumnItem's range and built definition, a TableConstraint
    /// kind one with ConstraintItem's range and converted constraint; any other kind throws
    /// ArgumentOutOfRangeException, and a matching child that is null fails at its TextRange access
    /// with NullReferenceException.
    /// </summary>
    public Parser.Omni.Ast.CreateTableItem ToCreateTableItem()
        => this.GetItemType() switch
        {
            TableItemType.Column => new Parser.Omni.Ast.CreateTableItem(this.ColumnItem!.TextRange)
            {
                Type = Parser.Omni.CreateTableItemType.Column,
                Column = this.ColumnItem!.BuildColumnDefinition(),
            },

            TableItemType.TableConstraint => new Parser.Omni.Ast.CreateTableItem(this.ConstraintItem!.TextRange)
            {
                Type = Parser.Omni.CreateTableItemType.TableConstraint,
                TableConstraint = this.ConstraintItem!.ToOmniConstraint(),
            },

            _ => throw new ArgumentOutOfRangeException(),
        };

    internal TableItemType GetItemType()
        => _type;

    internal void SetItemType(TableItemType type)
        => _type = type;

    [Child]
    internal ColumnDefinitionNode8? ColumnItem
    {
        get => _columnItem;
        set
        {
            _columnItem = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal PeriodDefinitionNode? ExtraItem
    {
        get => _extraItem;
        set
        {
            _extraItem = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal TableConstraintNode2? ConstraintItem
    {
        get => _constraintItem;
        set
        {
            _constraintItem = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(Db2CreateTableItem);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (ColumnItem is not null)
        {
            visitor.Visit(ColumnItem);
        }

        if (ExtraItem is not null)
        {
            visitor.Visit(ExtraItem);
        }

        if (ConstraintItem is not null)
        {
            visitor.Visit(ConstraintItem);
        }

        base.AcceptChildren(ref visitor);
    }
}
