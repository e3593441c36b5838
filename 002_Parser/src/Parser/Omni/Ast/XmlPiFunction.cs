/*
 * Holds an XML processing-instruction call. Its target is named either by a computed EvalName or a
 * plain identifier Name, plus an optional value expression. All three children are optional and
 * are linked when set.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class XmlPiFunction : BaseFunctionExpression
{
    public XmlPiFunction(TextRange textRange)
        : base(textRange)
    {
    }

    [Child]
    public Expression? EvalName
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public Identifier? Name
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }
    
    [Child]
    public Expression? ValueExpression
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }
    
    public override string NodeName => nameof(XmlPiFunction);

    /// <summary>
    /// Order is EvalName, Name, ValueExpression. Nothing enforces that exactly one name form is
    /// present, so a node with neither name yields at most the value visit before the base class.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (EvalName is not null)
        {
            visitor.Visit(EvalName);
        }

        if (Name is not null)
        {
            visitor.Visit(Name);
        }

        if (ValueExpression is not null)
        {
            visitor.Visit(ValueExpression);
        }
        
        base.AcceptChildren(ref visitor);
    }
}
