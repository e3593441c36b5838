/*
 * Holds one item of an ending clause: an item type read and written through GetEndingType and
 * SetEndingType, and one optional Operand expression. The Operand is the only child that visitors
 * see before the base node's children.
 */
using Parser.Base;
using Parser.Db2.Ast;
using Parser.Omni.Ast;
using Parser.Omni;

#pragma warning disable CS8618,CS9264

#nullable enable
#pragma warning restore CS8618,CS9264

internal sealed class EndingClauseItem :  AstNode{
	private Parser.Db2.EndingClauseItemType endclause;
	private Parser.Db2.Ast.Expression clauseExpr;
	public EndingClauseItem(TextRange location) : base(location){
	}

	internal Parser.Db2.EndingClauseItemType GetEndingType() {
		return endclause;
	}

	internal void SetEndingType(Parser.Db2.EndingClauseItemType endclause) {
		this.endclause = endclause;
	}

	[Child]
	internal Parser.Db2.Ast.Expression Operand {
		get {
			return clauseExpr;
		}
		set {
			// Assigning the operand makes this item its parent; a null is stored as it is.
			clauseExpr = value;
			value?.SetParentNode(this);
		}
	}

	public override string NodeName {
		get {
			return StringResolver.GetString(-322514210);
		}
	}

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
		if (Operand != null) {
			visitor.Visit(Operand);
		}
		base.AcceptChildren<TVisitor>(ref visitor);
	}
}
