/*
 * Represents a comment statement holding a string literal and a qualified name, with Type stored
 * as a plain value. Both children are optional, are linked on init, and are visited literal first,
 * then name.
 */
using System;
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class Comment(TextRange textRange) : Statement(textRange)
{
    public CommentType Type { get; set; }

    [Child]
    public StringLiteral? CommentLiteral { get; set {field = value; value?.SetParentNode(this); } }

    [Child]
    public FullName? Name { get; set {field = value; value?.SetParentNode(this); } }

    public override string NodeName => "Comment";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (CommentLiteral is not null)
            visitor.Visit(CommentLiteral);
        if (Name is not null)
            visitor.Visit(Name);

        base.AcceptChildren(ref visitor);
    }
}
