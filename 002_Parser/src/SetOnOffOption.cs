/*
 * Stores only an item type, set after construction. With no child nodes it keeps the base
 * traversal, so visiting it does only what the base class does.
 */
using Parser.Base;
using Parser.TSQL.Base;

/// <summary>
/// Node representing a SET ON/OFF option item.
/// </summary>
internal sealed class SetOnOffOption : AstNode
{
	private SetOnOffItemType itemType;

	public SetOnOffOption(TextRange range) : base(range)
	{
	}

	internal SetOnOffItemType GetItemType()
	{
		return itemType;
	}

	internal void SetItemType(SetOnOffItemType value)
	{
		itemType = value;
	}

	public override string NodeName => StringResolver.GetString(-322545575);
}
