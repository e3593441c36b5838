/*
 * Node for one XML attribute entry: a value expression, an EvalNameValue expression and an alias
 * identifier. Each is optional and attached to this node as parent on init. Traversal visits them
 * in that order, then the base node's children.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class XMLAttributesClauseItem(TextRange textRange) : AstNode(textRange)
{
    [Child] public Expression Expression { get=>field; init{field = value; value?.SetParentNode(this);} }
    [Child] public Expression EvalNameValue { get=>field; init{field = value; value?.SetParentNode(this);} }
    [Child] public Identifier Alias { get=>field; init{field = value; value?.SetParentNode(this);} }
    public override string NodeName { get; } = nameof(XMLAttributesClauseItem).ToUpper();

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Expression is not null)
            visitor.Visit(Expression);

        if (EvalNameValue is not null)
            visitor.Visit(EvalNameValue);

        if (Alias is not null)
            visitor.Visit(Alias);

        base.AcceptChildren(ref visitor);
    }
}
