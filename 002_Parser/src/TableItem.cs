/*
 * Represents one item of a table definition: a TableItemType tag set through SetItemType, optional
 * index, column, constraint and name parts, and a list of names. Single parts are parented when
 * assigned. The list is created on first read with this node as its owner. AcceptChildren visits
 * the single parts before the list entries.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal class TableItem : AstNode
{
	private TableItemType itemType;
	private OwnedList<SimpleName>? children;
	private TableIndexDefinition? name;
	private ColumnDefinitionNode2? defaultValue;
	private TableConstraintNode? options;
	private SimpleName? expression;
	public TableItem(TextRange nameRange) : base(nameRange) { }
	internal TableItemType GetItemType() => itemType;
	internal void SetItemType(TableItemType t) => itemType = t;
	[Child] internal TableIndexDefinition? Name { get => name; set { name = value; value?.SetParentNode(this); } }
	[Child] internal ColumnDefinitionNode2? DefaultValue { get => defaultValue; set { defaultValue = value; value?.SetParentNode(this); } }
	[Child] internal TableConstraintNode? Options { get => options; set { options = value; value?.SetParentNode(this); } }
	[Child] internal SimpleName? Expression { get => expression; set { expression = value; value?.SetParentNode(this); } }
	[Child] internal OwnedList<SimpleName> Children { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)] get => children ??= new OwnedList<SimpleName>(this); }
	public override string NodeName => StringResolver.GetString(-322534475);
	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Name is not null) visitor.Visit(Name);
		if (DefaultValue is not null) visitor.Visit(DefaultValue);
		if (Options is not null) visitor.Visit(Options);
		if (Expression is not null) visitor.Visit(Expression);
		// Reading Children creates the list if it was never used, so this check always passes and
		// a visited node always holds a list, possibly empty; null entries are skipped.
		if (Children is not null) foreach (var item in Children) if (item is not null) visitor.Visit(item);
		base.AcceptChildren(ref visitor);
	}
}
