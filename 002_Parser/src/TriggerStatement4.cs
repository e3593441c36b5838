/*
 * A trigger statement node holding an enabled flag, a TriggerOnType value, a head name and an
 * owned list of statement nodes. Only Head and the Statements entries are children; the flag and
 * the trigger-on value are set through their Set methods and are not visited. AcceptChildren
 * visits Head, then each non-null entry of Statements, then the base walk.
 */
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

internal sealed class TriggerStatement4 : Parser.TSQL.Base.Ast.Statement
{
	private bool enabled;

	private Parser.TSQL.Base.TriggerOnType triggerOn;

	private Parser.Base.OwnedList<FullyQualifiedNameNode> statements;

	private FullyQualifiedNameNode head;

	[Parser.Base.Child]
	internal FullyQualifiedNameNode Head
	{
		get
		{
			return head;
		}
		set
		{
			head = value;
			value?.SetParentNode(this);
		}
	}

	[Parser.Base.Child]
	internal Parser.Base.OwnedList<FullyQualifiedNameNode> Statements
	{
		[MethodImpl(MethodImplOptions.AggressiveInlining)]
		get
		{
			// The list is created with this node as owner on first read, so walking a trigger
			// without statements still allocates an empty list.
			return statements ?? (statements = new Parser.Base.OwnedList<FullyQualifiedNameNode>(this));
		}
	}

	public override string NodeName => StringResolver.GetString(-322536679);

	public TriggerStatement4(Parser.Base.TextRange textRange)
		: base(textRange)
	{
	}

	internal bool IsEnabled()
	{
		return enabled;
	}

	internal void SetEnabled(bool value)
	{
		enabled = value;
	}

	internal Parser.TSQL.Base.TriggerOnType GetTriggerOn()
	{
		return triggerOn;
	}

	internal void SetTriggerOn(Parser.TSQL.Base.TriggerOnType value)
	{
		triggerOn = value;
	}

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Head != null)
		{
			visitor.Visit(Head);
		}
		if (Statements != null)
		{
			foreach (FullyQualifiedNameNode current in Statements)
			{
				if (current != null)
				{
					visitor.Visit(current);
				}
			}
		}
		base.AcceptChildren(ref visitor);
	}
}
