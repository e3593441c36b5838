/*
 * Represents one clause in a function definition, with a slot for each clause kind it can hold:
 * accessible-by, aggregate, default collation, deterministic, invoker rights, parallel enable,
 * pipelined, result cache, SQL macro and shard enable. Each slot is init-only and is reparented to
 * this node when set. Type records the clause kind as an enum and is not a child node, so visitors
 * see only the clause nodes.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public class FunctionClause : AstNode {
	public FunctionClause(TextRange textRange) : base(textRange) { }

	[Child]
	public AccessibleByClause? AccessibleBy {
		get;
		init {
			field = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	public AggregateClause? Aggregate {
		get;
		init {
			field = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	public DefaultCollationClause? DefaultCollation {
		get;
		init {
			field = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	public DeterministicClause? Deterministic {
		get;
		init {
			field = value;
			value?.SetParentNode(this);
		}
	}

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
	public PipelinedClause? Pipelined {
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
	public SqlMacroClause? SqlMacro {
		get;
		init {
			field = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	public ShardEnableClause? ShardEnable {
		get;
		init {
			field = value;
			value?.SetParentNode(this);
		}
	}

	public FunctionClauseType Type {
		get;
		init;
	}

	public override string NodeName => "test";

	/// <summary>
	/// Visits each set clause in declaration order, then the base children. A clause left null is
	/// skipped, so a visitor may see any number of them, including none.
	/// </summary>
	public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
		if (this.AccessibleBy != null) visitor.Visit(this.AccessibleBy);
		if (this.Aggregate != null) visitor.Visit(this.Aggregate);
		if (this.DefaultCollation != null) visitor.Visit(this.DefaultCollation);
		if (this.Deterministic != null) visitor.Visit(this.Deterministic);
		if (this.InvokerRights != null) visitor.Visit(this.InvokerRights);
		if (this.ParallelEnable != null) visitor.Visit(this.ParallelEnable);
		if (this.Pipelined != null) visitor.Visit(this.Pipelined);
		if (this.ResultCache != null) visitor.Visit(this.ResultCache);
		if (this.SqlMacro != null) visitor.Visit(this.SqlMacro);
		if (this.ShardEnable != null) visitor.Visit(this.ShardEnable);
		base.AcceptChildren(ref visitor);
	}
}
