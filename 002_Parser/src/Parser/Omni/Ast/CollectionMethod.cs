/*
 * Represents a call to a collection method, selected by Type, with its parameter expressions. Each
 * non-null parameter is linked to this node and visited in array order; Type itself is not a node.
 */
using System;
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class CollectionMethod(TextRange textRange) : Expression(textRange)
{
    public CollectionMethodType Type { get; init; }

    [Child]
    public Expression[] Parameters { get; init {field = value; if (value is not null) foreach (var i in value) i?.SetParentNode(this); } }

    public override string NodeName => "CollectionMethod";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Parameters is not null)
        {
            foreach (var c in Parameters)
                if (c is not null)
                    visitor.Visit(c);
        }

        base.AcceptChildren(ref visitor);
    }
}
