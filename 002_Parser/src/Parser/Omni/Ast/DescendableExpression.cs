/*
 * Wraps one or more sort expressions with a descending flag and a nulls-ordering option. Unlike
 * most nodes here, its properties use set, so they can be replaced after construction, and each
 * replacement reparents the new elements.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class DescendableExpression : Expression
{
    public DescendableExpression(TextRange textRange)
        : base(textRange)
    {
    }

    [Child]
    public Expression[] Expressions
    {
        get;
        set
        {
            field = value;
            if (value != null)
            {
                foreach (var child in value)
                    child?.SetParentNode(this);
            }
        }
    }

    public bool Descending { get; set; }

    public NullsSortOrderOption NullsSortOrder { get; set; }

    /// <summary>
    /// Returns the sole expression and throws TranspilationException unless the array holds exactly
    /// one: a length of 1 returns Expressions[0], while a length of 0 or 2 throws.
    /// </summary>
    public Expression GetSingleExpression()
    {
        if (Expressions.Length != 1)
            throw new TranspilationException("SingleExpressionNodeExpected");
        
        return Expressions[0];
    }

    public override string NodeName => "SORT ORDER EXPRESSION";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Expressions != null)
        {
            foreach (var child in Expressions)
            {
                if (child != null) visitor.Visit(child);
            }
        }
        base.AcceptChildren(ref visitor);
    }
}
