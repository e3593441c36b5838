/*
 * Describes an aggregate call over a partition that carries a function name, an argument
 * expression and a DISTINCT flag. Name and Expression are parented when assigned and visited in
 * that order, before whatever the PartitioningFunction base visits.
 */
using Parser.Base;
using Parser.Base.Interfaces;

namespace Parser.Omni.Ast;

public sealed class DistinctOverFunction : PartitioningFunction, IHasDistinct
{
    public DistinctOverFunction(TextRange textRange) 
        : base(textRange)
    {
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
    
    /// <summary>
    /// Only a flag; it produces no node and visitors never see it.
    /// </summary>
    public bool Distinct { get; init; }
    
    [Child]
    public Expression? Expression 
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => "DISTINCT AGGREGATE FUNCTION";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Name != null) visitor.Visit(Name);
        if (Expression != null) visitor.Visit(Expression);
        base.AcceptChildren(ref visitor);
    }
}
