/*
 * Holds one table constraint from an ALTER TABLE statement as a syntax-tree node. It stores a
 * constraint kind, flags and foreign-key actions as plain fields, plus optional single children
 * and child lists that are created only when first read. Every child setter makes the assigned
 * node's parent this constraint, so nodes attached here keep a correct parent link. The
 * CreateForeignKey factory builds a node with no source range from a column, a referenced table
 * and a no-check flag. AcceptChildren hands each present child to the visitor in a fixed order,
 * single children first and then list members, before the base walk.
 */
#nullable enable

using System;
using System.Runtime.CompilerServices;
using Parser.TSQL.Base;
using Parser.Base;
using Parser.Base.Interfaces.Ast;
internal sealed class AlterTableConstraint : AstNode, ITableConstraint
{
    #region Fields

    /// <summary>
    /// Holds the enum's zero value until SetConstraintType runs; IsForeignKey reads it through the
    /// getter.
    /// </summary>
    private AlterTableConstraintType _constraintType;
    private bool _isNotForReplication;
    private bool _isWithNoCheck;
    /// <summary>
    /// Both actions hold the zero value of ForeignKeyAction until their setters run, whatever the
    /// constraint kind.
    /// </summary>
    private ForeignKeyAction _deleteAction;
    private ForeignKeyAction _updateAction;
    private bool _isClustered;
    private bool _isEnforced;

    /// <summary>
    /// Each list stays null until its property is first read, so a constraint that never uses a
    /// list allocates none. AcceptChildren tests these fields rather than the properties, so a walk
    /// never creates empty lists.
    /// </summary>
    private OwnedList<SimpleName>? _columnList;
    private OwnedList<ConstraintEntry>? _indexOptions;
    private OwnedList<SimpleName>? _referencedColumns;
    private OwnedList<IndexDefinition>? _constraintOptions;
    private OwnedList<PairNode7>? _partitionOptions;
    private SqlExpression? _checkExpression;
    private SqlExpression? _defaultExpression;
    private FullyQualifiedNameNode? _referencedTable;
    private SqlExpression? _filterExpression;
    private SimpleName? _indexColumn;
    private SimpleName? _columnRef;
    private SqlExpression? _whereExpression;
    private SimpleName? _tableSpec;
    private SimpleName? _fileGroup;

    #endregion

    #region Children

    /// <summary>
    /// Each setter stores the value and, when it is not null, makes this node its parent; assigning
    /// null only clears the field and leaves the old child's parent link unchanged.
    /// </summary>
    [Child] internal SqlExpression? CheckExpression { get => _checkExpression; set { _checkExpression = value; value?.SetParentNode(this); } }
    [Child] internal SqlExpression? DefaultExpression { get => _defaultExpression; set { _defaultExpression = value; value?.SetParentNode(this); } }
    [Child] internal FullyQualifiedNameNode? ReferencedTable { get => _referencedTable; set { _referencedTable = value; value?.SetParentNode(this); } }
    [Child] internal SqlExpression? FilterExpression { get => _filterExpression; set { _filterExpression = value; value?.SetParentNode(this); } }
    [Child] internal SimpleName? IndexColumn { get => _indexColumn; set { _indexColumn = value; value?.SetParentNode(this); } }
    [Child] internal SimpleName? ColumnRef { get => _columnRef; set { _columnRef = value; value?.SetParentNode(this); } }
    [Child] internal SqlExpression? WhereExpression { get => _whereExpression; set { _whereExpression = value; value?.SetParentNode(this); } }
    [Child] internal SimpleName? TableSpec { get => _tableSpec; set { _tableSpec = value; value?.SetParentNode(this); } }
    [Child] internal SimpleName? FileGroup { get => _fileGroup; set { _fileGroup = value; value?.SetParentNode(this); } }

    /// <summary>
    /// Getter only: the list is created on first read with this node as owner, and callers add or
    /// remove items through it rather than replacing it.
    /// </summary>
    [Child]
    internal OwnedList<SimpleName> ColumnList
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _columnList ?? (_columnList = new OwnedList<SimpleName>(this));
    }

    [Child]
    internal OwnedList<ConstraintEntry> IndexOptions
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _indexOptions ?? (_indexOptions = new OwnedList<ConstraintEntry>(this));
    }

    [Child]
    internal OwnedList<SimpleName> ReferencedColumns
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _referencedColumns ?? (_referencedColumns = new OwnedList<SimpleName>(this));
    }

    [Child]
    internal OwnedList<IndexDefinition> ConstraintOptions
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _constraintOptions ?? (_constraintOptions = new OwnedList<IndexDefinition>(this));
    }

    [Child]
    internal OwnedList<PairNode7> PartitionOptions
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _partitionOptions ?? (_partitionOptions = new OwnedList<PairNode7>(this));
    }

    #endregion

    /// <summary>
    /// Only the source range is set; every flag starts false and both actions and the kind start at
    /// their enum's zero value.
    /// </summary>
    public AlterTableConstraint(TextRange textRange) : base(textRange) {}

    #region Public methods
    internal AlterTableConstraintType GetConstraintType() => _constraintType;
    internal void SetConstraintType(AlterTableConstraintType a) => _constraintType = a;


    internal bool GetIsNotForReplication() { return _isNotForReplication; }
    internal void SetIsNotForReplication(bool a) { _isNotForReplication = a; }

    internal bool GetIsWithNoCheck() { return _isWithNoCheck; }
    internal void SetIsWithNoCheck(bool a) { _isWithNoCheck = a; }

    internal ForeignKeyAction GetDeleteAction() { return _deleteAction; }
    internal void SetDeleteAction(ForeignKeyAction a) { _deleteAction = a; }

    internal ForeignKeyAction GetUpdateAction() { return _updateAction; }
    internal void SetUpdateAction(ForeignKeyAction a) { _updateAction = a; }

    internal bool GetIsClustered() { return _isClustered; }
    internal void SetIsClustered(Boolean a) { _isClustered = a; }

    internal bool GetIsEnforced() { return _isEnforced; }
    internal void SetIsEnforced(Boolean a) { _isEnforced = a; }

    /// <summary>
    /// True only when the stored kind is ForeignKey, so a node built by CreateForeignKey with any
    /// other kind reports false.
    /// </summary>
    public bool IsForeignKey() => GetConstraintType()== AlterTableConstraintType.ForeignKey;

    /// <summary>
    /// Creates an ALTER TABLE constraint AST node for the given column and referenced table.
    /// </summary>
    internal static AlterTableConstraint CreateForeignKey(AlterTableConstraintType constraintType, SimpleName columnRef, FullyQualifiedNameNode referencedTable, bool isWithNoCheck)
    {
        // The node gets TextRange.Empty, so it carries no position in the source text.
        var node = new AlterTableConstraint(TextRange.Empty);

        node.SetConstraintType(constraintType);
        node.SetIsWithNoCheck(isWithNoCheck);

        // Set children
        node.ReferencedTable = referencedTable;
        // Assigning through the properties makes this node the parent of both arguments; all other
        // flags, actions and lists keep their defaults.
        node.ColumnRef = columnRef;

        return node;
    }

    #endregion Public methods
    public override string NodeName => "ALTER_TABLE_CONSTRAINT";


    /// <summary>
    /// Visits single children in declaration order, then list members, skipping null entries; a
    /// list that was never read is skipped without being created. The base call runs last, so any
    /// children it walks come after these.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (CheckExpression != null) { visitor.Visit(CheckExpression); }
        if (DefaultExpression != null) { visitor.Visit(DefaultExpression); }
        if (ReferencedTable != null) { visitor.Visit(ReferencedTable); }
        if (FilterExpression != null) { visitor.Visit(FilterExpression); }
        if (IndexColumn != null) { visitor.Visit(IndexColumn); }
        if (ColumnRef != null) { visitor.Visit(ColumnRef); }
        if (WhereExpression != null) { visitor.Visit(WhereExpression); }
        if (TableSpec != null) { visitor.Visit(TableSpec); }
        if (FileGroup != null) { visitor.Visit(FileGroup); }
        // Example: a constraint with ColumnRef set and two names in ColumnList visits ColumnRef
        // first, then the two names in list order.
        if (_columnList != null) { foreach (var x in ColumnList) { if (x != null) visitor.Visit(x); } }
        if (_indexOptions != null) { foreach (var x in IndexOptions) { if (x != null) visitor.Visit(x); } }
        if (_referencedColumns != null) { foreach (var x in ReferencedColumns) { if (x != null) visitor.Visit(x); } }
        if (_constraintOptions != null) { foreach (var x in ConstraintOptions) { if (x != null) visitor.Visit(x); } }
        if (_partitionOptions != null) { foreach (var x in PartitionOptions) { if (x != null) visitor.Visit(x); } }
        base.AcceptChildren(ref visitor);
    }
}
