/*
 * Represents a function declaration item made of a name, a FunctionHeading with the return type
 * and parameters, and an array of flag nodes. Visitors see the name first, then the heading, then
 * each non-null flag.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class FunctionDeclaration(TextRange textRange) : ItemDeclaration(textRange) {
	[Child]
	public Identifier? Name {
		get;
		init {
			field = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	public FunctionHeading? FunctionHeading {
		get;
		init {
			field = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	public FunctionDeclarationFlag[]? Flags {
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

	public override string NodeName => "FUNC_DECL";

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
		if (this.Name != null) visitor.Visit(this.Name);
		if (this.FunctionHeading != null) visitor.Visit(this.FunctionHeading);
		if (this.Flags != null) {
			foreach (var item in this.Flags) {
				if (item is not null) visitor.Visit(item);
			}
		}
		base.AcceptChildren(ref visitor);
	}
}
