/*
 * Defines an assignment node and two small nodes: a bare statement with no children of its own,
 * and a node that wraps one name. The assignment node keeps a column kind and an operator kind as
 * plain values, plus six optional children whose setters re-parent them to it. Three
 * CreateAssignment factories build nodes with an empty text range, since these nodes have no
 * source position. AcceptChildren visits whichever children are set, in a fixed order, and then
 * defers to the base.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class AssignmentNode2 : AstNode
{
	private ColumnExpressionType _columnKind;
	private AssignmentOperatorType _operatorKind;
	private SimpleName _target;
	private QuotedStringLiteral _dataType;
	private SqlExpression _value;
	private SimpleName _prefix;
	private SimpleName _name;
	private FourPartNode _collation;

	public AssignmentNode2(TextRange range) : base(range) { }

	internal ColumnExpressionType GetColumnKind()
	{
		return _columnKind;
	}

	internal void SetColumnKind(ColumnExpressionType value)
	{
		_columnKind = value;
	}

	internal AssignmentOperatorType GetOperatorKind()
	{
		return _operatorKind;
	}

	internal void SetOperatorKind(AssignmentOperatorType value)
	{
		_operatorKind = value;
	}

	[Child]
	internal SimpleName Target
	{
		get { return _target; }
		set
		{
			_target = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal QuotedStringLiteral DataType
	{
		get { return _dataType; }
		set
		{
			_dataType = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal SqlExpression Value
	{
		get { return _value; }
		set
		{
			_value = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal SimpleName Prefix
	{
		get { return _prefix; }
		set
		{
			_prefix = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal SimpleName Name
	{
		get { return _name; }
		set
		{
			_name = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal FourPartNode Collation
	{
		get { return _collation; }
		set
		{
			_collation = value;
			value?.SetParentNode(this);
		}
	}

	/// <summary>
	/// Builds a variable-operation assignment. Both strings become SimpleName nodes, so the value
	/// is held as a name rather than a literal, and the operator is Assignment. For example, ("x",
	/// "y") gives Name x and Value y, with Target left unset.
	/// </summary>
	internal static AssignmentNode2 CreateAssignment(string name, string value)
	{
		AssignmentNode2 result = new AssignmentNode2(TextRange.Empty);
		result.SetColumnKind(ColumnExpressionType.VarOperation);
		result.Name = SimpleName.Create(name);
		result.SetOperatorKind(AssignmentOperatorType.Assignment);
		result.Value = SimpleName.Create(value);
		return result;
	}

	/// <summary>
	/// Standard column assignment that carries only a value. The operator kind is not set here, so
	/// it keeps its default.
	/// </summary>
	internal static AssignmentNode2 CreateAssignment(SqlExpression value)
	{
		AssignmentNode2 result = new AssignmentNode2(TextRange.Empty);
		result.SetColumnKind(ColumnExpressionType.Standard);
		result.Value = value;
		return result;
	}

	/// <summary>
	/// Same as the one-argument form but also sets Target. Both children pass through their
	/// setters, so each is re-parented to the new node.
	/// </summary>
	internal static AssignmentNode2 CreateAssignment(SqlExpression value, SimpleName target)
	{
		AssignmentNode2 result = new AssignmentNode2(TextRange.Empty);
		result.SetColumnKind(ColumnExpressionType.Standard);
		result.Value = value;
		result.Target = target;
		return result;
	}

	public override string NodeName => StringResolver.GetString(-322515139);

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		// Target is visited before Value, even though the factories set Value first.
		if (Target != null) { visitor.Visit(Target); }
		if (DataType != null) { visitor.Visit(DataType); }
		if (Value != null) { visitor.Visit(Value); }
		if (Prefix != null) { visitor.Visit(Prefix); }
		if (Name != null) { visitor.Visit(Name); }
		if (Collation != null) { visitor.Visit(Collation); }
		base.AcceptChildren<TVisitor>(ref visitor);
	}
}

/// <summary>
/// Statement with no fields and no AcceptChildren override, so visiting it reaches only the base
/// statement's children.
/// </summary>
internal sealed class SimpleStatement : Parser.TSQL.Base.Ast.Statement
{

	public SimpleStatement(TextRange range) : base(range) { }

	public override string NodeName => StringResolver.GetString(-322552221);
}

/// <summary>
/// Wraps a single name child. Setting Inner re-parents the name to this node.
/// </summary>
internal sealed class ParenthesizedNode : AstNode
{
	private SimpleName _inner;

	public ParenthesizedNode(TextRange range) : base(range) { }

	[Child]
	internal SimpleName Inner
	{
		get { return _inner; }
		set
		{
			_inner = value;
			value?.SetParentNode(this);
		}
	}

	public override string NodeName => StringResolver.GetString(-322573239);

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Inner != null) { visitor.Visit(Inner); }
		base.AcceptChildren<TVisitor>(ref visitor);
	}
}
