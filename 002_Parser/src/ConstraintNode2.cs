/*
 * Syntax node for a table item, holding a TableItemType value and up to five child nodes, each
 * parented to this node when set. CreateConstraint builds one from a parsed constraint definition
 * and sequences of options and columns, filling the definition's own lists rather than fields on
 * this node. AcceptChildren visits Definition, Reference, Options, CheckClause and Extra in that
 * order, skipping unset ones, then the base node's children.
 */
using System.Collections.Generic;
using Parser.Base;
using Parser.TSQL.Base;

#pragma warning disable CS1591

internal class ConstraintNode2 : AstNode
{
    /// <summary>
    /// Set to Constraint by CreateConstraint and otherwise only through SetTableItemType.
    /// </summary>
    private TableItemType _tabletype;

    private AlterTableConstraint _definition;
    private AlterColumnPrecisionNode _reference;
    private ClauseListNode2 _options;
    private MultiClauseNode _check;
    private PairNode10 _extra;

    public ConstraintNode2(TextRange range)
        : base(range)
    {
    }

    internal TableItemType GetTableItemType()
    {
        return this._tabletype;
    }

    internal void SetTableItemType(TableItemType value)
    {
        this._tabletype = value;
    }

    [Child]
    internal AlterTableConstraint Definition
    {
        get => this._definition;
        set
        {
            this._definition = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal AlterColumnPrecisionNode Reference
    {
        get => this._reference;
        set
        {
            this._reference = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal ClauseListNode2 Options
    {
        get => this._options;
        set
        {
            this._options = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal MultiClauseNode CheckClause
    {
        get => this._check;
        set
        {
            this._check = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal PairNode10 Extra
    {
        get => this._extra;
        set
        {
            this._extra = value;
            value?.SetParentNode(this);
        }
    }

    internal static ConstraintNode2 CreateConstraint(AlterTableConstraint definition, IEnumerable<ConstraintEntry> options, IEnumerable<SimpleName> referencedColumns, IEnumerable<SimpleName> columns)
    {
        // The node gets an empty text range. definition must not be null, because its
        // IndexOptions, ReferencedColumns and ColumnList are filled right after it is assigned.
        // Assigning through the property makes this node its parent first, and the three sequences
        // are then appended through AddRange.
        ConstraintNode2 tableItem = new ConstraintNode2(TextRange.Empty);
        tableItem.SetTableItemType(TableItemType.Constraint);
        tableItem.Definition = definition;
        tableItem.Definition.IndexOptions.AddRange(options);
        tableItem.Definition.ReferencedColumns.AddRange(referencedColumns);
        tableItem.Definition.ColumnList.AddRange(columns);
        return tableItem;
    }

    public override string NodeName => StringResolver.GetString(-322511500);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.Definition != null)
        {
            visitor.Visit(this.Definition);
        }
        if (this.Reference != null)
        {
            visitor.Visit(this.Reference);
        }
        if (this.Options != null)
        {
            visitor.Visit(this.Options);
        }
        if (this.CheckClause != null)
        {
            visitor.Visit(this.CheckClause);
        }
        if (this.Extra != null)
        {
            visitor.Visit(this.Extra);
        }
        base.AcceptChildren(ref visitor);
    }
}
#pragma warning restore CS1591
