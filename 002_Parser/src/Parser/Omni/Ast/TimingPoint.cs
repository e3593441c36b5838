/*
 * Leaf node that records one TimingPointType, which is fixed after construction. With no children,
 * it keeps the base AcceptChildren.
 */
using System;
using Parser.Base;
using Parser.Base.Binding;
namespace Parser.Omni.Ast;


public class TimingPoint : AstNode
{
    private readonly TimingPointType type;

    public TimingPoint(TextRange textRange)
        : base(textRange)
    {
    }

    public TimingPointType Type { get => type;
        init
        {
            this.type = value;
        }
    }

    public override string NodeName => "TimingPoint";
}
