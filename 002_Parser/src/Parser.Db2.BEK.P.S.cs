/*
 * Wraps one fully qualified name node as its only child, Inner7. The node becomes that child's
 * parent on assignment and visits it, when present, before the base node's children.
 */
using Parser.Base;
using Parser.Db2.Ast;
using Parser.Omni.Ast;
using Parser.Omni;

#pragma warning disable CS8618,CS9264

#nullable enable
#pragma warning restore CS8618,CS9264

internal sealed class WrappedNode5 :  TypedNodeBase{
	private FullyQualifiedNameNode inner;
	public WrappedNode5(TextRange location) : base(location){
	}

	[Child]
	internal FullyQualifiedNameNode Inner7 {
		get {
			return inner;
		}
		set {
			inner = value;
			value?.SetParentNode(this);
		}
	}

	public override string NodeName {
		get {
			return StringResolver.GetString(-322547413);
		}
	}

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
		// A null Inner7 produces no visit.
		if (Inner7 != null) {
			visitor.Visit(Inner7);
		}
		base.AcceptChildren<TVisitor>(ref visitor);
	}
}
