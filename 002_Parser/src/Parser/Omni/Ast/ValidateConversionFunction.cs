/*
 * Function-expression node with four optional children: a target data type, the expression being
 * converted, a format and an NlsParam value. Each init attaches its value to this node as parent.
 * Traversal visits the present children in that same order, then the base function expression's
 * children.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class ValidateConversionFunction(TextRange textRange) : BaseFunctionExpression(textRange)
{
    [Child] public DataTypeDefinition DataType { get=>field; init{field = value; value?.SetParentNode(this);} }
    [Child] public Expression Expression { get=>field; init{field = value; value?.SetParentNode(this);} }
    [Child] public Expression Format { get=>field; init{field = value; value?.SetParentNode(this);} }
    [Child] public Expression NlsParam { get=>field; init{field = value; value?.SetParentNode(this);} }
    public override string NodeName { get; } = nameof(ValidateConversionFunction).ToUpper();

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (DataType is not null)
            visitor.Visit(DataType);

        if (Expression is not null)
            visitor.Visit(Expression);

        if (Format is not null)
            visitor.Visit(Format);

        if (NlsParam is not null)
            visitor.Visit(NlsParam);

        base.AcceptChildren(ref visitor);
    }
}
