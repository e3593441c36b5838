/*
 * Pairs an expression with a name given either as a plain Identifier (Alias) or a computed
 * Expression (EvalName). XmlColattValFunction and XmlForestFunction use it as their item type.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class XmlAliasedExpression : AstNode
{
    public XmlAliasedExpression(TextRange textRange)
        : base(textRange)
    {
    }

    [Child]
    public Expression Expression
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public Identifier Alias
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public Expression EvalName
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }
    
    public override string NodeName => nameof(XmlAliasedExpression);

    /// <summary>
    /// Nothing here makes Alias and EvalName exclusive; when both are set, both are visited. Order
    /// is Expression, Alias, EvalName, skipping nulls. For example, with only Expression and
    /// EvalName set, the visitor sees two nodes.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Expression is not null)
        {
            visitor.Visit(Expression);
        }

        if (Alias is not null)
        {
            visitor.Visit(Alias);
        }
        
        if (EvalName is not null)
        {
            visitor.Visit(EvalName);
        }

        base.AcceptChildren(ref visitor);
    }
}
