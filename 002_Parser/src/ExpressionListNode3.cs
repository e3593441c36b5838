/*
 * Holds an operand and a list of argument expressions from the Teradata expression tree; the list
 * is owned by this node and created on first read. AcceptChildren visits the operand first, then
 * each non-null argument in list order, then the base walk.
 */
using System.Runtime.CompilerServices;
using Parser.Base;

internal sealed class ExpressionListNode3 : Parser.Base.AstNode
{
	private Parser.Base.OwnedList<Parser.Teradata.Ast.Expression> arguments;

	private Parser.Teradata.Ast.Expression operand;

	[Parser.Base.Child]
	internal Parser.Teradata.Ast.Expression Operand
	{
		get
		{
			return operand;
		}
		set
		{
			operand = value;
			value?.SetParentNode(this);
		}
	}

	[Parser.Base.Child]
	internal Parser.Base.OwnedList<Parser.Teradata.Ast.Expression> Arguments
	{
		[MethodImpl(MethodImplOptions.AggressiveInlining)]
		get
		{
			// Reading Arguments never yields null, so arguments can be added to it directly.
			return arguments ?? (arguments = new Parser.Base.OwnedList<Parser.Teradata.Ast.Expression>(this));
		}
	}

	public override string NodeName => StringResolver.GetString(-322619693);

	public ExpressionListNode3(Parser.Base.TextRange textRange)
		: base(textRange)
	{
	}

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Operand != null)
		{
			visitor.Visit(Operand);
		}
		if (Arguments != null)
		{
			foreach (Parser.Teradata.Ast.Expression current in Arguments)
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
