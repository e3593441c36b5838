/*
 * Holds a single name operand as a T-SQL statement node, visited before the base node's children
 * when set.
 */
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

internal sealed class SingleOperandStatement3 : Parser.TSQL.Base.Ast.Statement
{
	private SimpleName operand;

	public SingleOperandStatement3(TextRange textRange)
		: base(textRange)
	{
	}

	[Child]
	internal SimpleName Operand
	{
		get => operand;
		set
		{
			// Assigning a name makes this node its parent; null clears it.
			operand = value;
			value?.SetParentNode(this);
		}
	}

	public override string NodeName => StringResolver.GetString(-322549892);

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Operand != null)
		{
			visitor.Visit(Operand);
		}
		base.AcceptChildren<TVisitor>(ref visitor);
	}
}
