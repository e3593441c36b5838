/*
 * A statement node with three expression children, open, body and close, which AcceptChildren
 * visits in that order. CreateDelimited builds one without source text, so every part gets
 * TextRange.Empty.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

internal sealed class DelimitedStatement : Parser.TSQL.Base.Ast.Statement
{
	private SqlExpression open;

	private SqlExpression body;

	private SqlExpression close;

	[Parser.Base.Child]
	internal SqlExpression Open
	{
		get
		{
			return open;
		}
		set
		{
			open = value;
			value?.SetParentNode(this);
		}
	}

	[Parser.Base.Child]
	internal SqlExpression Body
	{
		get
		{
			return body;
		}
		set
		{
			body = value;
			value?.SetParentNode(this);
		}
	}

	[Parser.Base.Child]
	internal SqlExpression Close
	{
		get
		{
			return close;
		}
		set
		{
			close = value;
			value?.SetParentNode(this);
		}
	}

	/// <summary>
	/// Example: CreateDelimited("x", 1, 2) gives Open as the numeric literal 1 and Close as 2. Body
	/// is a quoted string made of the resolved string, then x, then the same resolved string again.
	/// </summary>
	internal static DelimitedStatement CreateDelimited(string identifier, int openValue, int closeValue)
	{
		return new DelimitedStatement(Parser.Base.TextRange.Empty)
		{
			Open = NumericLiteral.FromValue(openValue),
			Body = new QuotedStringLiteral(StringResolver.GetString(-322503847) + identifier + StringResolver.GetString(-322503847), Parser.Base.TextRange.Empty),
			Close = NumericLiteral.FromValue(closeValue)
		};
	}

	public override string NodeName => StringResolver.GetString(-322543654);

	public DelimitedStatement(Parser.Base.TextRange textRange)
		: base(textRange)
	{
	}

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Open != null)
		{
			visitor.Visit(Open);
		}
		if (Body != null)
		{
			visitor.Visit(Body);
		}
		if (Close != null)
		{
			visitor.Visit(Close);
		}
		base.AcceptChildren(ref visitor);
	}
}
