/*
 * Function expression node for TREAT. A FullName child names the target type, an Expression child
 * holds the operand, and Type records the variant. Both children are parented by their init
 * setters.
 */
using System;
using Parser.Base;
using Parser.Base.Binding;
namespace Parser.Omni.Ast;


public sealed class TreatFunction : BaseFunctionExpression
{
    /// <summary>
    /// Readonly and set only through init, so the variant cannot change after construction and is
    /// never visited.
    /// </summary>
    private readonly TreatType type;
    private FullName? typeName;
    private Expression? expression;

    public TreatFunction(TextRange textRange)
        : base(textRange)
    {
    }

    [Child]
    public FullName? TypeName { get => typeName;
        init
        {
            this.typeName = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    public Expression? Expression { get => expression;
        init
        {
            this.expression = value;
            value?.SetParentNode(this);
        }
    }

    public TreatType Type { get => type;
        init
        {
            this.type = value;
        }
    }

    public override string NodeName => "TreatFunction";

    /// <summary>
    /// TypeName is visited before Expression, so a visitor meets the target type name before the
    /// operand.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.TypeName != null)
        {
            visitor.Visit(this.TypeName);
        }
        if (this.Expression != null)
        {
            visitor.Visit(this.Expression);
        }
        base.AcceptChildren(ref visitor);
    }
}
