/*
 * Represents an existence test on a collection element: the collection name and the index
 * expression to check. Both are optional children, linked to this node on init and visited name
 * first, then index.
 */
using System;
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class CollectionExists(TextRange textRange) : Expression(textRange)
{
    [Child]
    public Identifier Name { get; init {field = value; value?.SetParentNode(this); } }

    [Child]
    public Expression Index { get; init {field = value; value?.SetParentNode(this); } }

    public override string NodeName => "CollectionExists";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Name is not null)
            visitor.Visit(Name);
        if (Index is not null)
            visitor.Visit(Index);

        base.AcceptChildren(ref visitor);
    }
}
