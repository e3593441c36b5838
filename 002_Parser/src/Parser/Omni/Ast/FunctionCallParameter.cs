/*
 * Represents one argument in a function call: the argument expression, an optional parameter name,
 * and a Distinct flag that is plain data and never visited.
 */
using Meta;
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class FunctionCallParameter(TextRange textRange) : AstNode(textRange) {

	/// <summary>
	/// Wraps an expression with an empty range, no name and Distinct set to false.
	/// </summary>
	public static FunctionCallParameter Build(Expression expression) {
		return new(TextRange.Empty) { Expression = expression};
	}
	
	public bool Distinct {
		get;
		init;
	}

	[Child]
	public Identifier? Name {
		get;
		init {
			field = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	public Expression? Expression {
		get;
		init {
			field = value;
			value?.SetParentNode(this);
		}
	}

	public override string NodeName => "FUNC_CALL_PARAMETER";

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
		if (this.Name != null) visitor.Visit(this.Name);
		if (this.Expression != null) visitor.Visit(this.Expression);
		base.AcceptChildren(ref visitor);
	}
}
