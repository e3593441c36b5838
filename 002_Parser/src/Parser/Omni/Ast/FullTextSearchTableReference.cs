/*
 * Holds a full-text search function used as a table source: the searched table, the search
 * condition, optional language and limit expressions, the searched columns, an alias and a key
 * column, with the function kind in Type. Most children have set accessors, so they can be
 * replaced after construction, and each new value is reparented to this node.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class FullTextSearchTableReference : AstNode {
	/// <summary>
	/// Columns starts as an empty owned list bound to this node, so it is present even when no
	/// columns are parsed.
	/// </summary>
	public FullTextSearchTableReference(TextRange textRange) : base(textRange) {
		this.Columns = new(this);
	}

	[Child]
	public FullName? Table {
		get;
		set {
			field = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	public Expression? SearchCondition {
		get;
		set {
			field = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	public Expression? Language {
		get;
		set {
			field = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	public Expression? Limit {
		get;
		set {
			field = value;
			value?.SetParentNode(this);
		}
	}

	public FullTextSearchFunctionType Type {
		get;
		set;
	}

	[Child]
	public OwnedList<FullName> Columns {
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
	public Identifier? Alias {
		get;
		set {
			field = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	public Identifier? KeyColumn {
		get;
		set {
			field = value;
			value?.SetParentNode(this);
		}
	}

	public override string NodeName => "test";

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
		if (this.Table != null) visitor.Visit(this.Table);
		if (this.SearchCondition != null) visitor.Visit(this.SearchCondition);
		if (this.Language != null) visitor.Visit(this.Language);
		if (this.Limit != null) visitor.Visit(this.Limit);
		if (this.Alias != null) visitor.Visit(this.Alias);
		if (this.KeyColumn != null) visitor.Visit(this.KeyColumn);
		// Columns are visited last, after Alias and KeyColumn. Type is never visited because it is
		// not a node.
		if (this.Columns != null) {
			foreach (var item in this.Columns) {
				if (item is not null) visitor.Visit(item);
			}
		}
		base.AcceptChildren(ref visitor);
	}
}
