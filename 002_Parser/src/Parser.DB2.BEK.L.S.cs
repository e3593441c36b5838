/*
 * Models a conditional expression with a condition, a branch for the true case and one for the
 * false case, plus a negation flag kept apart from the children. Visitors walk the condition, then
 * the true branch, then the false branch, skipping any that are null.
 */
using Parser.Base;
using Parser.Db2.Ast;
using Parser.Omni.Ast;
using Parser.Omni;

#pragma warning disable CS8618,CS9264

#nullable enable
#pragma warning restore CS8618,CS9264

internal sealed class TernaryExpression :  SqlExpression{
	private bool negated;
	private SqlExpression condition;
	private SqlExpression thenBranch;
	private SqlExpression elseBranch;
	internal TernaryExpression(TextRange location) : base(location){
	}

	[Child]
	internal SqlExpression Condition {
		get {
			return condition;
		}
		set {
			// Each branch setter also makes this node the parent of the assigned child.
			condition = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal SqlExpression ThenBranch {
		get {
			return thenBranch;
		}
		set {
			thenBranch = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal SqlExpression ElseBranch {
		get {
			return elseBranch;
		}
		set {
			elseBranch = value;
			value?.SetParentNode(this);
		}
	}

	internal bool GetNegated() {
		return negated;
	}

	/// <summary>
	/// Only stores the flag; walking the children never reads it.
	/// </summary>
	internal void SetNegated(bool negated) {
		this.negated = negated;
	}

	public override string NodeName {
		get {
			return StringResolver.GetString(-322511677);
		}
	}

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
		if (Condition != null) {
			visitor.Visit(Condition);
		}

		if (ThenBranch != null) {
			visitor.Visit(ThenBranch);
		}

		if (ElseBranch != null) {
			visitor.Visit(ElseBranch);
		}
		base.AcceptChildren<TVisitor>(ref visitor);
	}
}
