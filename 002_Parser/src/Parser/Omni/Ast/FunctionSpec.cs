/*
 * Represents a function specification subclause: a name, parameters, a return clause and the
 * FunctionClause nodes that precede it. Each child is init-only and reparented on assignment.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public class FunctionSpec : Subclause {
	public FunctionSpec(TextRange textRange) : base(textRange) { }

	[Child]
	public Identifier? Name {
		get;
		init {
			field = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	public ReturnClause? ReturnClause {
		get;
		init {
			field = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	public ParameterDeclaration[]? Parameters {
		get;
		init {
			field = value;
			if (value is not null) {
				foreach (var item in value) {
					item?.SetParentNode(this);
				}
			}
		}
	}

	[Child]
	public FunctionClause[]? PrefixClauses {
		get;
		init {
			field = value;
			if (value is not null) {
				foreach (var item in value) {
					item?.SetParentNode(this);
				}
			}
		}
	}

	public override string NodeName => "FUNC_SPEC";

	/// <summary>
	/// Despite their name, PrefixClauses are visited last, after the name, return clause and
	/// parameters. Null array entries are skipped.
	/// </summary>
	public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
		if (this.Name != null) visitor.Visit(this.Name);
		if (this.ReturnClause != null) visitor.Visit(this.ReturnClause);
		if (this.Parameters != null) {
			foreach (var item in this.Parameters) {
				if (item is not null) visitor.Visit(item);
			}
		}
		if (this.PrefixClauses != null) {
			foreach (var item in this.PrefixClauses) {
				if (item is not null) visitor.Visit(item);
			}
		}
		base.AcceptChildren(ref visitor);
	}
}
