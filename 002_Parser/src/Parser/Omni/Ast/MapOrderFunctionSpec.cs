/*
 * Subclause that pairs a FunctionSpec child with a MapOrderFunctionType value. Only FunctionSpec
 * is linked and visited, so a null FunctionSpec leaves the visitor with just the base class walk.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public class MapOrderFunctionSpec(TextRange textRange) : Subclause(textRange)
{
    [Child] public FunctionSpec FunctionSpec
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    public MapOrderFunctionType Type { get; init; }

    public override string NodeName => NodeNameProvider.GetString(-322540214);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (FunctionSpec != null)
            visitor.Visit(FunctionSpec);
        base.AcceptChildren(ref visitor);
    }
}
