/*
 * Defines three syntax-tree nodes: a procedure-execution statement, a statement that wraps one
 * expression, and a node that holds sequence options. Each node keeps its scalar flags and kinds
 * in plain fields behind Get/Set method pairs. Child nodes sit in properties marked [Child], and
 * their setters make this node the child's parent. List children live in owned lists that are
 * created on first read and tied to this node as owner. AcceptChildren hands every non-null child
 * to the visitor in a fixed order, single children before lists, and then lets the base class
 * visit its own children.
 */
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.TSQL.Base;

/// <summary>
/// Execution statement node with five flags, an execute-as kind, three single children and four
/// lists. The constructor takes only a text range, so all of these are filled in after
/// construction.
/// </summary>
internal sealed class ExecuteStatement : Parser.TSQL.Base.Ast.Statement
{
	private bool _recompile;
	private bool _noLog;
	private ExecuteAsType _executeAs;
	private bool _directCall;
	private bool _encrypted;
	/// <summary>
	/// List backing fields stay null until the matching property is first read.
	/// </summary>
	private OwnedList<SizeSpecification> _clauses;
	private OwnedList<InPredicate2> _arguments;
	private OwnedList<SizeSpecification> _optionClauses;
	private OwnedList<CreateDatabaseOptions> _hints;
	private FullyQualifiedNameNode _source;
	private QuotedStringLiteral _resultType;
	private SimpleName _procedureName;

	/// <summary>
	/// Only the source range is recorded. Every flag starts false and every child starts null.
	/// </summary>
	public ExecuteStatement(TextRange range) : base(range)
	{
	}

	internal bool GetRecompile()
	{
		return _recompile;
	}

	internal void SetRecompile(bool value)
	{
		_recompile = value;
	}

	internal bool GetNoLog()
	{
		return _noLog;
	}

	internal void SetNoLog(bool value)
	{
		_noLog = value;
	}

	internal ExecuteAsType GetExecuteAs()
	{
		return _executeAs;
	}

	internal void SetExecuteAs(ExecuteAsType value)
	{
		_executeAs = value;
	}

	internal bool GetDirectCall()
	{
		return _directCall;
	}

	internal void SetDirectCall(bool value)
	{
		_directCall = value;
	}

	internal bool GetEncrypted()
	{
		return _encrypted;
	}

	internal void SetEncrypted(bool value)
	{
		_encrypted = value;
	}

	[Child]
	internal FullyQualifiedNameNode Source
	{
		get { return _source; }
		// The setter stores the node and then points the node's parent at this statement. A null
		// value only clears the field, and the node being replaced keeps whatever parent link it
		// already had.
		set
		{
			_source = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal QuotedStringLiteral ResultType
	{
		get { return _resultType; }
		set
		{
			_resultType = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal SimpleName ProcedureName
	{
		get { return _procedureName; }
		set
		{
			_procedureName = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal OwnedList<SizeSpecification> Clauses
	{
		// The ??= creates the owned list once, with this node as owner. After that the same list
		// is returned, so callers can add to Clauses without a null check.
		[MethodImpl(MethodImplOptions.AggressiveInlining)]
		get { return _clauses ??= new OwnedList<SizeSpecification>(this); }
	}

	[Child]
	internal OwnedList<InPredicate2> Arguments
	{
		[MethodImpl(MethodImplOptions.AggressiveInlining)]
		get { return _arguments ??= new OwnedList<InPredicate2>(this); }
	}

	[Child]
	internal OwnedList<SizeSpecification> OptionClauses
	{
		[MethodImpl(MethodImplOptions.AggressiveInlining)]
		get { return _optionClauses ??= new OwnedList<SizeSpecification>(this); }
	}

	[Child]
	internal OwnedList<CreateDatabaseOptions> Hints
	{
		[MethodImpl(MethodImplOptions.AggressiveInlining)]
		get { return _hints ??= new OwnedList<CreateDatabaseOptions>(this); }
	}

	/// <summary>
	/// The node name comes from the shared string resolver, looked up by a fixed key.
	/// </summary>
	public override string NodeName => StringResolver.GetString(-322535036);

	/// <summary>
	/// Visit order is Source, ResultType and ProcedureName, then the non-null elements of Clauses,
	/// Arguments, OptionClauses and Hints, each in list order, and the base class last.
	/// </summary>
	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Source != null) { visitor.Visit(Source); }
		if (ResultType != null) { visitor.Visit(ResultType); }
		if (ProcedureName != null) { visitor.Visit(ProcedureName); }
		// Reading a list through its property creates an empty list if none exists yet, so this
		// null check always passes and a visit leaves every list field allocated. Null elements
		// inside a list are skipped.
		if (Clauses != null) { foreach (var el in Clauses) { if (el != null) { visitor.Visit(el); } } }
		if (Arguments != null) { foreach (var el in Arguments) { if (el != null) { visitor.Visit(el); } } }
		if (OptionClauses != null) { foreach (var el in OptionClauses) { if (el != null) { visitor.Visit(el); } } }
		if (Hints != null) { foreach (var el in Hints) { if (el != null) { visitor.Visit(el); } } }
		base.AcceptChildren<TVisitor>(ref visitor);
	}
}

/// <summary>
/// Statement node whose only own child is one optional expression.
/// </summary>
internal sealed class SingleExpressionStatement : Parser.TSQL.Base.Ast.Statement
{
	private SqlExpression _expression;

	public SingleExpressionStatement(TextRange range) : base(range) { }

	[Child]
	internal SqlExpression Expression
	{
		get { return _expression; }
		set
		{
			_expression = value;
			value?.SetParentNode(this);
		}
	}

	public override string NodeName => StringResolver.GetString(-322541945);

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		// An unset expression is skipped, so the visitor then sees only the base children.
		if (Expression != null) { visitor.Visit(Expression); }
		base.AcceptChildren<TVisitor>(ref visitor);
	}
}

/// <summary>
/// The sequence item kind is a plain value. Start, min, max, increment, cache size and cycle option
/// are each an optional expression child, re-parented through its setter.
/// </summary>
internal sealed class SequenceOptions : AstNode
{
	private SequenceItemType _itemKind;
	private SqlExpression _startValue;
	private SqlExpression _minValue;
	private SqlExpression _maxValue;
	private SqlExpression _increment;
	private SqlExpression _cacheSize;
	private SqlExpression _cycleOption;

	public SequenceOptions(TextRange range) : base(range) { }

	internal SequenceItemType GetItemKind()
	{
		return _itemKind;
	}

	internal void SetItemKind(SequenceItemType value)
	{
		_itemKind = value;
	}

	[Child]
	internal SqlExpression StartValue
	{
		get { return _startValue; }
		set
		{
			_startValue = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal SqlExpression MinValue
	{
		get { return _minValue; }
		set
		{
			_minValue = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal SqlExpression MaxValue
	{
		get { return _maxValue; }
		set
		{
			_maxValue = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal SqlExpression Increment
	{
		get { return _increment; }
		set
		{
			_increment = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal SqlExpression CacheSize
	{
		get { return _cacheSize; }
		set
		{
			_cacheSize = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal SqlExpression CycleOption
	{
		get { return _cycleOption; }
		set
		{
			_cycleOption = value;
			value?.SetParentNode(this);
		}
	}

	public override string NodeName => StringResolver.GetString(-322562153);

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		// Options are visited in declaration order. Options that were never set produce no visit
		// at all.
		if (StartValue != null) { visitor.Visit(StartValue); }
		if (MinValue != null) { visitor.Visit(MinValue); }
		if (MaxValue != null) { visitor.Visit(MaxValue); }
		if (Increment != null) { visitor.Visit(Increment); }
		if (CacheSize != null) { visitor.Visit(CacheSize); }
		if (CycleOption != null) { visitor.Visit(CycleOption); }
		base.AcceptChildren<TVisitor>(ref visitor);
	}
}
