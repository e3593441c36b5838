/*
 * Holds the parts of a join as three optional children: a source expression, a joined table given
 * as a data type reference, and a condition given as a quoted string literal. Visitors see them in
 * that order, then the base node's children.
 */
using Parser.Base;
using Parser.Db2.Ast;
using Parser.Omni.Ast;
using Parser.Omni;

#pragma warning disable CS8618,CS9264

#nullable enable
#pragma warning restore CS8618,CS9264

internal sealed class JoinClause :  TypedNodeBase{
	private SqlExpression source;
	private DataTypeReference joinedTable;
	private QuotedStringLiteral joinCondition;
	public JoinClause(TextRange location) : base(location){
	}

	[Child]
	internal SqlExpression Source {
		get {
			return source;
		}
		set {
			source = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal DataTypeReference JoinedTable {
		get {
			return joinedTable;
		}
		set {
			joinedTable = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal QuotedStringLiteral JoinCondition {
		get {
			return joinCondition;
		}
		set {
			// The condition is stored as a quoted string literal node, not as an SqlExpression;
			// like the other setters, this one also sets the parent.
			joinCondition = value;
			value?.SetParentNode(this);
		}
	}

	public override string NodeName {
		get {
			return StringResolver.GetString(-322544043);
		}
	}

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
		if (Source != null) {
			visitor.Visit(Source);
		}

		if (JoinedTable != null) {
			visitor.Visit(JoinedTable);
		}

		if (JoinCondition != null) {
			visitor.Visit(JoinCondition);
		}
		base.AcceptChildren<TVisitor>(ref visitor);
	}
}
