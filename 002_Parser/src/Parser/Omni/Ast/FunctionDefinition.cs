/*
 * Represents a full function definition item: its name, return type, parameters, an optional
 * declare section and the body statements, with the creation form kept in Type.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class FunctionDefinition(TextRange textRange) : ItemDeclaration(textRange) {
	[Child]
	public Identifier? Name {
		get;
		init {
			field = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	public NamedDataType? ReturnDataType {
		get;
		init {
			field = value;
			value?.SetParentNode(this);
		}
	}

	/// <summary>
	/// The initializer sets the backing field directly, so an unset list is empty rather than null.
	/// An explicit init with null still makes it null.
	/// </summary>
	[Child]
	public ParameterDeclaration[]? ParameterDeclarations {
		get;
		init {
			field = value;
			if (value is not null) {
				foreach (var item in value) {
					item?.SetParentNode(this);
				}
			}
		}
	} = [];

	[Child]
	public DeclareSection? DeclareSection {
		get;
		init {
			field = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	public Statement[]? BodyStatements {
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

	public CreateFunctionType Type {
		get;
		init;
	}

	public override string NodeName => "FUNC_DEF";

	/// <summary>
	/// The declare section is visited before the parameters, and the body statements come last in
	/// source order. Type is not visited.
	/// </summary>
	public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
		if (this.Name != null) visitor.Visit(this.Name);
		if (this.ReturnDataType != null) visitor.Visit(this.ReturnDataType);
		if (this.DeclareSection != null) visitor.Visit(this.DeclareSection);
		if (this.ParameterDeclarations != null) {
			foreach (var item in this.ParameterDeclarations) {
				if (item is not null) visitor.Visit(item);
			}
		}
		if (this.BodyStatements != null) {
			foreach (var item in this.BodyStatements) {
				if (item is not null) visitor.Visit(item);
			}
		}
		base.AcceptChildren(ref visitor);
	}
}
