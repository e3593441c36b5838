/*
 * A statement node that pairs one fully qualified name as a header with an ordered list of item
 * nodes. A visit reaches the header before the items and skips null entries.
 */
using Parser.Base;

internal sealed class CompoundStatement2 : Parser.TSQL.Base.Ast.Statement
{
	/// <summary>
	/// Created on first read of Statements, with this node as owner.
	/// </summary>
	private OwnedList<TruncateItemNode> statements;

	private FullyQualifiedNameNode header;

	public CompoundStatement2(TextRange range) : base(range)
	{
	}

	[Parser.Base.Child]
	internal FullyQualifiedNameNode Header
	{
		get => header;
		set
		{
			header = value;
			value?.SetParentNode(this);
		}
	}
	[Parser.Base.Child]
	internal OwnedList<TruncateItemNode> Statements => statements ??= new OwnedList<TruncateItemNode>(this);

	public override string NodeName => StringResolver.GetString(-322518025);

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Header != null)
			visitor.Visit(Header);

		if (Statements != null)
			foreach (var child in Statements)
				if (child != null)
					visitor.Visit(child);

		base.AcceptChildren(ref visitor);
	}
}
