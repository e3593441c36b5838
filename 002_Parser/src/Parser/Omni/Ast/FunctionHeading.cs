/*
 * Holds the signature part of a function declaration: an optional return data type and the
 * parameter declarations. Both are init-only and reparented to this node. Visitors see the return
 * type first, then each non-null parameter in order.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class FunctionHeading(TextRange textRange) : AstNode(textRange) {
	[Child]
    public NamedDataType? ReturnDataType {
        get;
        init {
	        field = value;
	        value?.SetParentNode(this);
        }
    }
    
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
    }

    public override string NodeName => "FUNC_HEAD";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
	    if (this.ReturnDataType != null) visitor.Visit(this.ReturnDataType);
	    if (this.ParameterDeclarations != null) {
		    foreach (var item in this.ParameterDeclarations) {
			    if (item is not null) visitor.Visit(item);
		    }
	    }
	    base.AcceptChildren(ref visitor);
    }
}
