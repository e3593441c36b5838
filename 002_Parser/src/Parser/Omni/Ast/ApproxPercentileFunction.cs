/*
 * Models an approximate-percentile function call with an optional numeric argument expression, an
 * optional ordering clause and a variant kind stored in Type. The two optional parts are init-only
 * children parented to this node. They are visited number first, then the ordering, then whatever
 * the SpecificFunction base visits. Type is plain data and is not visited.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class ApproxPercentileFunction : SpecificFunction
{
    private readonly ApproxPercentileFunctionType _type;

    public ApproxPercentileFunction(
        TextRange textRange) : base(textRange)
    {
    }

    [Child] public Expression? Number
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child] public OrderByClause? OrderByClause
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    public ApproxPercentileFunctionType Type
    {
        get => _type;
        init => _type = value;
    }

    public override string NodeName => nameof(ApproxPercentileFunction);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Number != null)
        {
            visitor.Visit(Number);
        }

        if (OrderByClause != null)
        {
            visitor.Visit(OrderByClause);
        }

        base.AcceptChildren(ref visitor);
    }
}
