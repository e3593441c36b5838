/*
 * Represents one column alteration: a ColumnAlterationType kind plus nine optional child nodes of
 * differing types. Setting a child stores it and makes this node its parent; the setters do
 * nothing to a child being replaced, and assigning null only clears the slot. AcceptChildren
 * visits the children in declaration order and skips nulls, and the alteration kind is not part of
 * that walk.
 */
using Parser.Db2;
using Parser.Base;

internal sealed class ColumnAlterationNode : Parser.Base.AstNode
{
	/// <summary>
	/// This is a plain value rather than a child node, read and written only through
	/// GetAlterationType and SetAlterationType. It keeps the enum's default until SetAlterationType
	/// is called.
	/// </summary>
	private Parser.Db2.ColumnAlterationType alterationType;

	private GenerationAlterationNode name;

	private IdentifierExpression dataType;

	private DataTypeNode defaultValue;

	private IntegerLiteralNode2 options;

	private ExpressionHolder check;

	private Parser.Db2.Ast.Expression expression;

	private QualifiedName2 comment;

	private IdentifierExpression extra;

	private IdentityAlterationNode tail;

	[Parser.Base.Child]
	internal GenerationAlterationNode Name
	{
		get
		{
			return name;
		}
		set
		{
			name = value;
			value?.SetParentNode(this);
		}
	}

	[Parser.Base.Child]
	internal IdentifierExpression DataType
	{
		get
		{
			return dataType;
		}
		set
		{
			dataType = value;
			value?.SetParentNode(this);
		}
	}

	[Parser.Base.Child]
	internal DataTypeNode Default
	{
		get
		{
			return defaultValue;
		}
		set
		{
			defaultValue = value;
			value?.SetParentNode(this);
		}
	}

	[Parser.Base.Child]
	internal IntegerLiteralNode2 Options
	{
		get
		{
			return options;
		}
		set
		{
			options = value;
			value?.SetParentNode(this);
		}
	}

	[Parser.Base.Child]
	internal ExpressionHolder Check
	{
		get
		{
			return check;
		}
		set
		{
			check = value;
			value?.SetParentNode(this);
		}
	}

	[Parser.Base.Child]
	internal Parser.Db2.Ast.Expression Expression
	{
		get
		{
			return expression;
		}
		set
		{
			expression = value;
			value?.SetParentNode(this);
		}
	}

	[Parser.Base.Child]
	internal QualifiedName2 Comment
	{
		get
		{
			return comment;
		}
		set
		{
			comment = value;
			value?.SetParentNode(this);
		}
	}

	[Parser.Base.Child]
	internal IdentifierExpression Extra
	{
		get
		{
			return extra;
		}
		set
		{
			extra = value;
			value?.SetParentNode(this);
		}
	}

	[Parser.Base.Child]
	internal IdentityAlterationNode Tail
	{
		get
		{
			return tail;
		}
		set
		{
			tail = value;
			value?.SetParentNode(this);
		}
	}

	public override string NodeName => StringResolver.GetString(-322511058);

	public ColumnAlterationNode(Parser.Base.TextRange textRange)
		: base(textRange)
	{
	}

	internal Parser.Db2.ColumnAlterationType GetAlterationType()
	{
		return alterationType;
	}

	internal void SetAlterationType(Parser.Db2.ColumnAlterationType value)
	{
		alterationType = value;
	}

	/// <summary>
	/// The order here is the order in which a visitor sees the children, Name first and Tail last,
	/// independent of the order in which they were assigned.
	/// </summary>
	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Name != null)
		{
			visitor.Visit(Name);
		}
		if (DataType != null)
		{
			visitor.Visit(DataType);
		}
		if (Default != null)
		{
			visitor.Visit(Default);
		}
		if (Options != null)
		{
			visitor.Visit(Options);
		}
		if (Check != null)
		{
			visitor.Visit(Check);
		}
		if (Expression != null)
		{
			visitor.Visit(Expression);
		}
		if (Comment != null)
		{
			visitor.Visit(Comment);
		}
		if (Extra != null)
		{
			visitor.Visit(Extra);
		}
		if (Tail != null)
		{
			visitor.Visit(Tail);
		}
		base.AcceptChildren(ref visitor);
	}
}
