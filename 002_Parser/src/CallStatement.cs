/*
 * Represents a procedure call with an optional name, an optional return-value expression and an
 * owned argument list, plus a plain flag kept through GetFlagged and SetFlagged. A visit goes to
 * the name, then the return value, then each argument in list order, then the base children.
 */
using Parser.Base;
using Parser.Teradata.Ast;
using Expression = Parser.Teradata.Ast.Expression;
using Statement = Parser.Teradata.Ast.Statement;

internal sealed class CallStatement : Statement
{
	private bool _flagged;
	private OwnedList<Expression>? _arguments;
	private IdentifierNode? _procedureName;
	private Expression? _returnValue;

	public CallStatement(TextRange range) : base(range)
	{
	}

	internal bool GetFlagged() => _flagged;

	internal void SetFlagged(bool value) => _flagged = value;

	[Child]
	internal IdentifierNode? ProcedureName
	{
		get => _procedureName;
		set
		{
			_procedureName = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal Expression? ReturnValue
	{
		get => _returnValue;
		set
		{
			_returnValue = value;
			value?.SetParentNode(this);
		}
	}

	/// <summary>
	/// The list is created on first read and owns its items; AcceptChildren tests the field
	/// instead, so visiting a call with no arguments allocates nothing.
	/// </summary>
	[Child]
	internal OwnedList<Expression> Arguments => _arguments ??= new OwnedList<Expression>(this);

	public override string NodeName => StringResolver.GetString(-322514231);

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (ProcedureName is not null)
			visitor.Visit(ProcedureName);

		if (ReturnValue is not null)
			visitor.Visit(ReturnValue);

		if (_arguments is not null)
			foreach (var value in _arguments)
				if (value is not null)
					visitor.Visit(value);

		base.AcceptChildren(ref visitor);
	}
}
