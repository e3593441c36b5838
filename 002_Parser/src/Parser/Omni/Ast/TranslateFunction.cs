/*
 * Function expression node for TRANSLATE. Expression holds the input, FromString and ToString hold
 * the two strings, and Type records the variant. Each child is parented by its init setter.
 */
using System;
using Parser.Base;
using Parser.Base.Binding;
namespace Parser.Omni.Ast;


public sealed class TranslateFunction : BaseFunctionExpression
{
    /// <summary>
    /// Type is readonly and not a child, so visitors never see it.
    /// </summary>
    private readonly TranslateFunctionType type;
    private Expression? expression;
    private Expression? fromString;
    private Expression? toString;

    public TranslateFunction(TextRange textRange)
        : base(textRange)
    {
    }

    [Child]
    public Expression? Expression { get => expression;
        init
        {
            this.expression = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    public Expression? FromString { get => fromString;
        init
        {
            this.fromString = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    public Expression? ToString { get => toString;
        init
        {
            this.toString = value;
            value?.SetParentNode(this);
        }
    }

    public TranslateFunctionType Type { get => type;
        init
        {
            this.type = value;
        }
    }

    public override string NodeName => "TranslateFunction";

    /// <summary>
    /// Visits Expression, FromString and ToString in declaration order, skipping nulls, then the
    /// base class. Because the order is written out here, reordering the properties does not change
    /// it.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.Expression != null)
        {
            visitor.Visit(this.Expression);
        }
        if (this.FromString != null)
        {
            visitor.Visit(this.FromString);
        }
        if (this.ToString != null)
        {
            visitor.Visit(this.ToString);
        }
        base.AcceptChildren(ref visitor);
    }
}
