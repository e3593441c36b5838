/*
 * Defines T-SQL statement and clause nodes. One statement holds a target name, a source qualified
 * name and an authorization clause. ALTER RESOURCE GOVERNOR holds a type tag, a classifier
 * expression and a name. A reject clause holds a type tag, two expressions and a quoted-string
 * option. ALTER ASYMMETRIC KEY holds a type tag, a key name and an option list. Each child setter
 * links the child through SetParentNode, and AcceptChildren visits the non-null children in a
 * fixed order before the base node's children. The type tags are plain fields behind Get/Set pairs
 * and are never visited.
 */
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class TripleOperandStatement : Parser.TSQL.Base.Ast.Statement
{
	private SimpleName _target;
	private FullyQualifiedNameNode _source;
	private AuthorizationClassNode _clause;

	public TripleOperandStatement(TextRange textRange) : base(textRange)
	{
	}

	[Child]
	internal SimpleName Target
	{
		get => _target;
		set
		{
			_target = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal FullyQualifiedNameNode Source
	{
		get => _source;
		set
		{
			_source = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal AuthorizationClassNode Clause
	{
		get => _clause;
		set
		{
			_clause = value;
			value?.SetParentNode(this);
		}
	}

	public override string NodeName => StringResolver.GetString(-322550697);

	/// <summary>
	/// Visits Target, then Source, then Clause.
	/// </summary>
	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Target != null)
			visitor.Visit(Target);
		if (Source != null)
			visitor.Visit(Source);
		if (Clause != null)
			visitor.Visit(Clause);
		base.AcceptChildren(ref visitor);
	}
}

/// <summary>
/// Classifier and Name are both optional, and nothing here checks which of them is present against
/// the type tag.
/// </summary>
internal sealed class AlterResourceGovernorStatement : Parser.TSQL.Base.Ast.Statement
{
	private AlterResourceGovernorType _resourceGovernorType;
	private SqlExpression _classifier;
	private FullyQualifiedNameNode _name;

	public AlterResourceGovernorStatement(TextRange textRange) : base(textRange)
	{
	}

	internal AlterResourceGovernorType GetResourceGovernorType() => _resourceGovernorType;

	internal void SetResourceGovernorType(AlterResourceGovernorType value) => _resourceGovernorType = value;

	[Child]
	internal SqlExpression Classifier
	{
		get => _classifier;
		set
		{
			_classifier = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal FullyQualifiedNameNode Name
	{
		get => _name;
		set
		{
			_name = value;
			value?.SetParentNode(this);
		}
	}

	public override string NodeName => StringResolver.GetString(-322553070);

	/// <summary>
	/// Visits Classifier before Name.
	/// </summary>
	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Classifier != null)
			visitor.Visit(Classifier);
		if (Name != null)
			visitor.Visit(Name);
		base.AcceptChildren(ref visitor);
	}
}

/// <summary>
/// Primary and Secondary are optional expressions and Option is an optional quoted string. Each is
/// visited only when set, in that order.
/// </summary>
internal sealed class RejectClause : AstNode
{
	private RejectTypeType _rejectType;
	private SqlExpression _primary;
	private SqlExpression _secondary;
	private QuotedStringLiteral _option;

	public RejectClause(TextRange textRange) : base(textRange)
	{
	}

	internal RejectTypeType GetRejectType() => _rejectType;

	internal void SetRejectType(RejectTypeType value) => _rejectType = value;

	[Child]
	internal SqlExpression Primary
	{
		get => _primary;
		set
		{
			_primary = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal SqlExpression Secondary
	{
		get => _secondary;
		set
		{
			_secondary = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal QuotedStringLiteral Option
	{
		get => _option;
		set
		{
			_option = value;
			value?.SetParentNode(this);
		}
	}

	public override string NodeName => StringResolver.GetString(-322558723);

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Primary != null)
			visitor.Visit(Primary);
		if (Secondary != null)
			visitor.Visit(Secondary);
		if (Option != null)
			visitor.Visit(Option);
		base.AcceptChildren(ref visitor);
	}
}

internal sealed class AlterAsymmetricKeyStatement : Parser.TSQL.Base.Ast.Statement
{
	private AlterAsymmetricKeyType _keyType;
	private OwnedList<AsymmetricKeyPasswordNode> _options;
	private SimpleName _name;

	public AlterAsymmetricKeyStatement(TextRange textRange) : base(textRange)
	{
	}

	internal AlterAsymmetricKeyType GetKeyType() => _keyType;

	internal void SetKeyType(AlterAsymmetricKeyType value) => _keyType = value;

	[Child]
	internal SimpleName Name
	{
		get => _name;
		set
		{
			_name = value;
			value?.SetParentNode(this);
		}
	}

	/// <summary>
	/// Created on first read and owned by this statement, so it is never null through this getter
	/// and options can be added without a prior assignment.
	/// </summary>
	[Child]
	internal OwnedList<AsymmetricKeyPasswordNode> Options
	{
		[MethodImpl(MethodImplOptions.AggressiveInlining)]
		get => _options ??= new OwnedList<AsymmetricKeyPasswordNode>(this);
	}

	public override string NodeName => StringResolver.GetString(-322550761);

	/// <summary>
	/// Visits Name, then each non-null option in list order, then base children.
	/// </summary>
	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Name != null)
			visitor.Visit(Name);
		if (Options != null)
		{
			foreach (var option in Options)
			{
				if (option != null)
					visitor.Visit(option);
			}
		}
		base.AcceptChildren(ref visitor);
	}
}
