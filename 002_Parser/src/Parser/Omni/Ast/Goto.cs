/*
 * Represents a GOTO statement whose only child is the target label name. The label is settable and
 * is reparented whenever it is replaced.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class Goto(TextRange textRange) : Statement(textRange) {

	[Child]
	public Identifier? LabelName {
		get;
		set {
			field = value;
			value?.SetParentNode(this);
		}
	}

	public override string NodeName => "GOTO";

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
		if (this.LabelName != null) visitor.Visit(this.LabelName);
		base.AcceptChildren(ref visitor);
	}
}
