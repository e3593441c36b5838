/*
 * Holds one option of a Teradata table-index clause: a type tag, an enabled flag, a three-state
 * nullable flag, an ordering, and optional child nodes for a table part, one or two columns and a
 * column list. Child property setters link the child back through SetParentNode, while the scalar
 * tags are plain get/set pairs. AcceptChildren walks the child nodes in a fixed order.
 */
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.Teradata;

internal sealed class TableIndexOptions : AstNode
{
	private TableIndexOptionType _optionType;
	private bool _isEnabled;
	/// <summary>
	/// Null means the flag was not given, as distinct from true or false.
	/// </summary>
	private bool? _nullableFlag;
	private IndexOptionOrderingType _ordering;
	private OwnedList<IdentifierNode> _columns;
	private OptionsNode2 _table;
	private IdentifierNode _column;
	private IdentifierNode _otherColumn;

	public TableIndexOptions(TextRange textRange) : base(textRange)
	{
	}

	internal TableIndexOptionType GetOptionType() => _optionType;

	internal void SetOptionType(TableIndexOptionType value) => _optionType = value;

	internal bool GetIsEnabled() => _isEnabled;

	internal void SetIsEnabled(bool value) => _isEnabled = value;

	internal bool? GetNullableFlag() => _nullableFlag;

	internal void SetNullableFlag(bool? value) => _nullableFlag = value;

	internal IndexOptionOrderingType GetOrdering() => _ordering;

	internal void SetOrdering(IndexOptionOrderingType value) => _ordering = value;

	[Child]
	internal OptionsNode2 Table
	{
		get => _table;
		set
		{
			_table = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal IdentifierNode Column
	{
		get => _column;
		set
		{
			_column = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal IdentifierNode OtherColumn
	{
		get => _otherColumn;
		set
		{
			_otherColumn = value;
			value?.SetParentNode(this);
		}
	}

	/// <summary>
	/// Built on first read and owned by this node, so it is never null through this getter.
	/// </summary>
	[Child]
	internal OwnedList<IdentifierNode> Columns
	{
		[MethodImpl(MethodImplOptions.AggressiveInlining)]
		get => _columns ??= new OwnedList<IdentifierNode>(this);
	}

	public override string NodeName => StringResolver.GetString(-322623066);

	/// <summary>
	/// Visits Table, Column, OtherColumn, then each non-null entry of Columns, then base children.
	/// The scalar tags are not visited.
	/// </summary>
	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Table != null)
			visitor.Visit(Table);
		if (Column != null)
			visitor.Visit(Column);
		if (OtherColumn != null)
			visitor.Visit(OtherColumn);
		if (Columns != null)
		{
			foreach (var column in Columns)
			{
				if (column != null)
					visitor.Visit(column);
			}
		}
		base.AcceptChildren(ref visitor);
	}
}
