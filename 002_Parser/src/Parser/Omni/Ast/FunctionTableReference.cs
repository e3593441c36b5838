/*
 * Represents a function call used as a table source in a FROM clause, with an optional alias.
 * Visitors see the function first and then the alias.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class FunctionTableReference(TextRange range) : AstNode(range) {
	[Child]
	public StandardFunctionExpression? Function {
		get;
		init {
			field = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	public Alias? Alias {
		get;
		init {
			field = value;
			value?.SetParentNode(this);
		}
	}

	public override string NodeName => "FUNCTION_FROM_ITEM";

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
		if (this.Function != null) visitor.Visit(this.Function);
		if (this.Alias != null) visitor.Visit(this.Alias);
		base.AcceptChildren(ref visitor);
	}
}
