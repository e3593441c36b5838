/*
 * Models an ALTER TABLE statement whose kind is set by an AlterTableType tag, with flags, enum
 * options, thirteen single child parts and nine lazily created child lists. Create builds a
 * statement from a table name and a set of constraints. The analyze members then pick the first
 * primary key, unique and foreign key definitions from ConstraintItems and cache them in private
 * fields. Columns, ReferencedColumns, ReferencedTable, PrimaryColumns and UniqueColumns read those
 * cached definitions to serve the IAlterTable interface, and AcceptChildren walks every part for
 * visitors.
 */
using System.Linq;
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

internal sealed class AlterTableStatement3 : Statement, Parser.Base.Interfaces.Ast.IAlterTable
{
	/// <summary>
	/// The flags and enum options below are plain values, not child nodes, so AcceptChildren never
	/// visits them.
	/// </summary>
	private AlterTableType alterType;
	private bool checkSuppressed;
	private LockEscalationType lockEscalation;
	private RemoteDataArchiveType remoteDataArchive;
	private bool rebuildEnabled;
	private bool recompileEnabled;
	private OwnedList<ConstraintNode2>? constraintItems;
	private OwnedList<FullyQualifiedNameNode>? nameItems;
	private OwnedList<SimpleName>? columnItems;
	private OwnedList<RebuildIndexStatement>? indexItems;
	private OwnedList<PartitionRebuildOptions>? triggerItems;
	private OwnedList<AlterTableDropStatement>? partitionItems;
	private OwnedList<MigrationStateNode>? optionItems;
	private OwnedList<PeriodDefinition>? storageItems;
	private OwnedList<TemporalPeriodNode>? extraItems;
	/// <summary>
	/// Set by ResolveConstraints; once it is true the three constraint fields below are never
	/// recomputed, so constraints added to ConstraintItems afterwards are not seen by the column
	/// properties.
	/// </summary>
	private bool _isAnalyzed;
	/// <summary>
	/// Cached results of ResolveConstraints; each stays null when no item of its kind with a
	/// non-null Definition exists.
	/// </summary>
	private AlterTableConstraint? primaryKeyConstraint;
	private AlterTableConstraint? uniqueConstraint;
	private AlterTableConstraint? foreignKeyConstraint;
	private FullyQualifiedNameNode? tableName;
	private FullyQualifiedNameNode? newTableName;
	private SimpleName? leftColumn;
	private SimpleName? rightColumn;
	private MigrationStateNode? option;
	private AlterColumnPrecisionNode? storage;
	private OnOffOptionNode? firstOperand;
	private OnOffOptionNode? secondOperand;
	private SqlExpression? firstExpression;
	private SqlExpression? secondExpression;
	private AbortAfterWaitStatement? partition;
	private NumericLiteral? shortName;
	private SqlExpression? trailingExpression;
	public AlterTableStatement3(TextRange nameRange) : base(nameRange) { }
	internal AlterTableType GetAlterType() => alterType;
	internal void SetAlterType(AlterTableType t) => alterType = t;
	internal bool IsCheckSuppressed() => checkSuppressed;
	internal void SetCheckSuppressed(bool v) => checkSuppressed = v;
	internal LockEscalationType GetLockEscalation() => lockEscalation;
	internal void SetLockEscalation(LockEscalationType v) => lockEscalation = v;
	internal RemoteDataArchiveType GetRemoteDataArchive() => remoteDataArchive;
	internal void SetRemoteDataArchive(RemoteDataArchiveType v) => remoteDataArchive = v;
	internal bool IsRebuildEnabled() => rebuildEnabled;
	internal void SetRebuildEnabled(bool v) => rebuildEnabled = v;
	internal bool IsRecompileEnabled() => recompileEnabled;
	internal void SetRecompileEnabled(bool v) => recompileEnabled = v;
	/// <summary>
	/// As with all child setters here, a non-null value gets this statement as its parent, while
	/// null only empties the slot.
	/// </summary>
	[Child] internal FullyQualifiedNameNode? TableName { get => tableName; set { tableName = value; value?.SetParentNode(this); } }
	[Child] internal FullyQualifiedNameNode? NewTableName { get => newTableName; set { newTableName = value; value?.SetParentNode(this); } }
	[Child] internal SimpleName? LeftColumn { get => leftColumn; set { leftColumn = value; value?.SetParentNode(this); } }
	[Child] internal SimpleName? RightColumn { get => rightColumn; set { rightColumn = value; value?.SetParentNode(this); } }
	[Child] internal MigrationStateNode? Option { get => option; set { option = value; value?.SetParentNode(this); } }
	[Child] internal AlterColumnPrecisionNode? Storage { get => storage; set { storage = value; value?.SetParentNode(this); } }
	[Child] internal OnOffOptionNode? FirstOperand { get => firstOperand; set { firstOperand = value; value?.SetParentNode(this); } }
	[Child] internal OnOffOptionNode? SecondOperand { get => secondOperand; set { secondOperand = value; value?.SetParentNode(this); } }
	[Child] internal SqlExpression? FirstExpression { get => firstExpression; set { firstExpression = value; value?.SetParentNode(this); } }
	[Child] internal SqlExpression? SecondExpression { get => secondExpression; set { secondExpression = value; value?.SetParentNode(this); } }
	[Child] internal AbortAfterWaitStatement? Partition { get => partition; set { partition = value; value?.SetParentNode(this); } }
	[Child] internal NumericLiteral? ShortName { get => shortName; set { shortName = value; value?.SetParentNode(this); } }
	[Child] internal SqlExpression? TrailingExpression { get => trailingExpression; set { trailingExpression = value; value?.SetParentNode(this); } }
	/// <summary>
	/// Each list is made on first read with this statement as its owner, so reading one never
	/// returns null but does allocate an empty list.
	/// </summary>
	[Child] internal OwnedList<ConstraintNode2> ConstraintItems { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)] get => constraintItems ??= new OwnedList<ConstraintNode2>(this); }
	[Child] internal OwnedList<FullyQualifiedNameNode> NameItems { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)] get => nameItems ??= new OwnedList<FullyQualifiedNameNode>(this); }
	[Child] internal OwnedList<SimpleName> ColumnItems { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)] get => columnItems ??= new OwnedList<SimpleName>(this); }
	[Child] internal OwnedList<RebuildIndexStatement> IndexItems { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)] get => indexItems ??= new OwnedList<RebuildIndexStatement>(this); }
	[Child] internal OwnedList<PartitionRebuildOptions> TriggerItems { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)] get => triggerItems ??= new OwnedList<PartitionRebuildOptions>(this); }
	[Child] internal OwnedList<AlterTableDropStatement> PartitionItems { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)] get => partitionItems ??= new OwnedList<AlterTableDropStatement>(this); }
	[Child] internal OwnedList<MigrationStateNode> OptionItems { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)] get => optionItems ??= new OwnedList<MigrationStateNode>(this); }
	[Child] internal OwnedList<PeriodDefinition> StorageItems { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)] get => storageItems ??= new OwnedList<PeriodDefinition>(this); }
	[Child] internal OwnedList<TemporalPeriodNode> ExtraItems { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)] get => extraItems ??= new OwnedList<TemporalPeriodNode>(this); }

	/// <summary>
	/// Returns TableName as it stands, so it is null until a table name is assigned.
	/// </summary>
	public Parser.Base.Interfaces.Ast.IFullName DeclaredTableName => TableName;

	/// <summary>
	/// Builds a statement with an empty text range because it does not come from source text.
	/// TableName is set through its setter so the name is parented, and the constraints are
	/// appended in array order, which decides which of them ResolveConstraints picks first.
	/// </summary>
	internal static AlterTableStatement3 Create(FullyQualifiedNameNode tableName, ConstraintNode2[] constraints, AlterTableType alterType)
	{
		AlterTableStatement3 statement = new AlterTableStatement3(TextRange.Empty); statement.TableName = tableName;
		statement.SetAlterType(alterType);
		statement.ConstraintItems.AddRange(constraints); return statement;
	}

	#region analyze
	/// <summary>
	/// Scans ConstraintItems once per kind and keeps the Definition of the first item whose
	/// constraint type matches; items with a null Definition are skipped. For items of kinds
	/// Unique, PrimaryKey, PrimaryKey, the unique field gets the first item, the primary key field
	/// gets the second, and the third is ignored. Calling it again after the first time does
	/// nothing.
	/// </summary>
	public void ResolveConstraints()
	{
		if (_isAnalyzed) return;
		this.primaryKeyConstraint = ConstraintItems?.FirstOrDefault(x => x.Definition?.GetConstraintType() == AlterTableConstraintType.PrimaryKey)?.Definition;
		this.uniqueConstraint = ConstraintItems?.FirstOrDefault(x => x.Definition?.GetConstraintType() == AlterTableConstraintType.Unique)?.Definition;
		this.foreignKeyConstraint = ConstraintItems?.FirstOrDefault(x => x.Definition?.GetConstraintType() == AlterTableConstraintType.ForeignKey)?.Definition;
		_isAnalyzed = true;
	}
	/// <summary>
	/// Every read-only property below calls this first, so callers need not call ResolveConstraints
	/// themselves.
	/// </summary>
	private void CheckIsAnalyzed()
	{
		if (!_isAnalyzed) ResolveConstraints();
	}
	public System.Collections.Generic.IReadOnlyList<Parser.Base.Interfaces.Ast.IIdentifier> Columns
	{
		get
		{
			CheckIsAnalyzed();
			// Copies the foreign key's own columns into a new array on each read; without a
			// foreign key the result is an empty array rather than null.
			return foreignKeyConstraint?.ColumnList.ToArray() ?? System.Array.Empty<SimpleName>();
		}
	}
	public System.Collections.Generic.IReadOnlyList<Parser.Base.Interfaces.Ast.IIdentifier> ReferencedColumns
	{
		get
		{
			CheckIsAnalyzed();
			// Same as Columns but for the foreign key's referenced columns; an empty array when no
			// foreign key was found.
			return foreignKeyConstraint?.ReferencedColumns.ToArray() ?? System.Array.Empty<SimpleName>();
		}
	}
	public Parser.Base.Interfaces.Ast.IFullName? ReferencedTable
	{
		get
		{
			CheckIsAnalyzed();
			// Unlike the column lists, this is null when there is no foreign key.
			return foreignKeyConstraint?.ReferencedTable;
		}
	}
	public System.Collections.Generic.IReadOnlyList<Parser.Base.Interfaces.Ast.IIdentifier> PrimaryColumns
	{
		get
		{
			CheckIsAnalyzed();
			// Takes the ObjectIdentifier of the Constraint in each of the primary key's
			// IndexOptions entries, keeping their order; with no primary key the result is empty.
			return primaryKeyConstraint?.IndexOptions.Select(x => x.Constraint.ObjectIdentifier).ToArray() ?? System.Array.Empty<SimpleName>();
		}
	}
	public System.Collections.Generic.IReadOnlyList<Parser.Base.Interfaces.Ast.IIdentifier> UniqueColumns
	{
		get
		{
			CheckIsAnalyzed();
			// Reads the unique constraint the same way PrimaryColumns reads the primary key.
			return uniqueConstraint?.IndexOptions.Select(x => x.Constraint.ObjectIdentifier).ToArray() ?? System.Array.Empty<SimpleName>();
		}
	}
	#endregion
	public override string NodeName => StringResolver.GetString(-322511545);
	/// <summary>
	/// Visits the single parts in declaration order, from TableName to TrailingExpression, then
	/// each list's non-null entries, then the base class.
	/// </summary>
	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (TableName is not null) visitor.Visit(TableName);
		if (NewTableName is not null) visitor.Visit(NewTableName);
		if (LeftColumn is not null) visitor.Visit(LeftColumn);
		if (RightColumn is not null) visitor.Visit(RightColumn);
		if (Option is not null) visitor.Visit(Option);
		if (Storage is not null) visitor.Visit(Storage);
		if (FirstOperand is not null) visitor.Visit(FirstOperand);
		if (SecondOperand is not null) visitor.Visit(SecondOperand);
		if (FirstExpression is not null) visitor.Visit(FirstExpression);
		if (SecondExpression is not null) visitor.Visit(SecondExpression);
		if (Partition is not null) visitor.Visit(Partition);
		if (ShortName is not null) visitor.Visit(ShortName);
		if (TrailingExpression is not null) visitor.Visit(TrailingExpression);
		// Reading each list property creates it when absent, so these checks always pass and a
		// visit leaves every list allocated, possibly empty.
		if (ConstraintItems is not null) foreach (var item in ConstraintItems) if (item is not null) visitor.Visit(item);
		if (NameItems is not null) foreach (var item in NameItems) if (item is not null) visitor.Visit(item);
		if (ColumnItems is not null) foreach (var item in ColumnItems) if (item is not null) visitor.Visit(item);
		if (IndexItems is not null) foreach (var item in IndexItems) if (item is not null) visitor.Visit(item);
		if (TriggerItems is not null) foreach (var item in TriggerItems) if (item is not null) visitor.Visit(item);
		if (PartitionItems is not null) foreach (var item in PartitionItems) if (item is not null) visitor.Visit(item);
		if (OptionItems is not null) foreach (var item in OptionItems) if (item is not null) visitor.Visit(item);
		if (StorageItems is not null) foreach (var item in StorageItems) if (item is not null) visitor.Visit(item);
		if (ExtraItems is not null) foreach (var item in ExtraItems) if (item is not null) visitor.Visit(item);
		base.AcceptChildren(ref visitor);
	}
}
