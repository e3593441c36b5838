/*
 * Represents a function declared inside a type body: its name, parameters, return data type and
 * option nodes, plus a call spec and a block body, each of which is optional. All children are
 * init-only and are reparented on assignment. Null array elements are skipped both when parenting
 * and when visiting.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public class FuncDeclInType : AstNode {
	public FuncDeclInType(TextRange textRange) : base(textRange) { }

	[Child]
	public CallSpec? CallSpec {
		get;
		init {
			field = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	public DataTypeDefinition? ReturnDataType {
		get;
		init {
			field = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	public Block? Block {
		get;
		init {
			field = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	public Identifier? Name {
		get;
		init {
			field = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	public FuncDeclInTypeOption[]? Options {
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
	public ParameterDeclaration[]? Parameters {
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

	public override string NodeName => "FUNC_DECL_IN_TYPE";

	/// <summary>
	/// Visit order differs from declaration order: CallSpec, ReturnDataType, Block and Name come
	/// before the Options and Parameters arrays, and each array is visited in element order.
	/// </summary>
	public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
		if (this.CallSpec != null) visitor.Visit(this.CallSpec);
		if (this.ReturnDataType != null) visitor.Visit(this.ReturnDataType);
		if (this.Block != null) visitor.Visit(this.Block);
		if (this.Name != null) visitor.Visit(this.Name);
		if (this.Options != null) {
			foreach (var item in this.Options) {
				if (item is not null) visitor.Visit(item);
			}
		}
		if (this.Parameters != null) {
			foreach (var item in this.Parameters) {
				if (item is not null) visitor.Visit(item);
			}
		}
		base.AcceptChildren(ref visitor);
	}
}
