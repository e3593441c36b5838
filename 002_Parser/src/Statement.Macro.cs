/*
 * Holds a Teradata macro statement: a qualified-name header, a list of entries and the nested
 * statements of its body, which visitors reach in that order before the base statement's children.
 * The enabled flag is separate state, not a child, so traversal never sees it.
 */
using System.Runtime.CompilerServices;
using Parser.Base;

internal sealed class MacroStatement : Parser.Teradata.Ast.Statement
{
	private bool _enabled;

	public MacroStatement(TextRange range) : base(range)
	{
	}

	internal bool GetEnabled()
		=> _enabled;

	internal void SetEnabled(bool enabled)
		=> _enabled = enabled;

	[Child]
	internal QualifiedNameExpression Header
	{
		get => field;
		set
		{
			field = value;
			value?.SetParentNode(this);
		}
	}

	/// <summary>
	/// Both lists are created on first read and owned by this node, so they are never null.
	/// </summary>
	[Child]
	internal OwnedList<ChildListNode4> Entries
	{
		[MethodImpl(MethodImplOptions.AggressiveInlining)]
		get => field ??= new(this);
	}

	[Child]
	internal OwnedList<Parser.Teradata.Ast.Statement> Statements
	{
		[MethodImpl(MethodImplOptions.AggressiveInlining)]
		get => field ??= new(this);
	}

	public override string NodeName => StringResolver.GetString(-322620607);

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Header is not null) visitor.Visit(Header);
		if (Entries is not null)
		{
			foreach (var node in Entries)
			{
				if (node is not null)
				{
					visitor.Visit(node);
				}
			}
		}
		if (Statements is not null)
		{
			foreach (var node in Statements)
			{
				if (node is not null)
				{
					visitor.Visit(node);
				}
			}
		}
		base.AcceptChildren(ref visitor);
	}
}
