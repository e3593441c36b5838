/*
 * Represents one option on a function declared in a type, holding any of an invoker-rights,
 * parallel-enable, result-cache or accessible-by clause. Each clause is init-only and reparented
 * to this node. AcceptChildren visits whichever clauses are set, in that fixed order, before the
 * base children.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public class FuncDeclInTypeOption : AstNode {
	public FuncDeclInTypeOption(TextRange textRange) : base(textRange) { }

	[Child]
	public InvokerRightsClause? InvokerRights {
		get;
		init {
			field = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	public ParallelEnableClause? ParallelEnable {
		get;
		init {
			field = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	public ResultCacheClause? ResultCache {
		get;
		init {
			field = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	public AccessibleByClause? AccessibleBy {
		get;
		init {
			field = value;
			value?.SetParentNode(this);
		}
	}

	public override string NodeName => "FUNC_DECL_IN_TYPE_OPTION";

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
		if (this.InvokerRights != null) visitor.Visit(this.InvokerRights);
		if (this.ParallelEnable != null) visitor.Visit(this.ParallelEnable);
		if (this.ResultCache != null) visitor.Visit(this.ResultCache);
		if (this.AccessibleBy != null) visitor.Visit(this.AccessibleBy);
		base.AcceptChildren(ref visitor);
	}
}
