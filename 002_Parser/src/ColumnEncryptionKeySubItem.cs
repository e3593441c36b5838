/*
 * A node for one subitem of a column encryption key definition. It holds a subitem type plus up to
 * three parts: a simple name, a quoted string literal and a named node. Setters attach each part
 * to this node as parent, and a visit reaches the parts in that order before the base class. The
 * type is a plain enum and is never visited.
 */
using Parser.Base;
using Parser.TSQL.Base;

/// <summary>
/// Create column-level encryption subitem.
/// </summary>
internal sealed class ColumnEncryptionKeySubItem : AstNode
{
	/// <summary>
	/// Subitem type.
	/// </summary>
	private CreateColumnEncryptionKeySubItemType subItemType;

	/// <summary>
	/// Any part may be left null; a null part is skipped during a visit.
	/// </summary>
	private SimpleName primaryPart;

	private QuotedStringLiteral secondaryPart;

	private NamedNode3 tertiaryPart;

	public ColumnEncryptionKeySubItem(TextRange range) : base(range)
	{
	}

	internal CreateColumnEncryptionKeySubItemType GetSubItemType()
	{
		return subItemType;
	}

	internal void SetSubItemType(CreateColumnEncryptionKeySubItemType value)
	{
		subItemType = value;
	}

	[Parser.Base.Child]
	internal SimpleName PrimaryPart
	{
		get => primaryPart;
		set
		{
			primaryPart = value;
			value?.SetParentNode(this);
		}
	}
	[Parser.Base.Child]
	internal QuotedStringLiteral SecondaryPart
	{
		get => secondaryPart;
		set
		{
			secondaryPart = value;
			value?.SetParentNode(this);
		}
	}
	[Parser.Base.Child]
	internal NamedNode3 TertiaryPart
	{
		get => tertiaryPart;
		set
		{
			tertiaryPart = value;
			value?.SetParentNode(this);
		}
	}

	public override string NodeName => StringResolver.GetString(-322555877);

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (PrimaryPart != null)
			visitor.Visit(PrimaryPart);

		if (SecondaryPart != null)
			visitor.Visit(SecondaryPart);

		if (TertiaryPart != null)
			visitor.Visit(TertiaryPart);

		base.AcceptChildren(ref visitor);
	}
}
