/*
 * One referencing-clause item: a Type value and an optional alias. Only the alias is a child node,
 * so it is the only part a visitor reaches.
 */
using System;
using Parser.Base;
namespace Parser.Omni.Ast;

public class ReferencingClauseItem(TextRange textRange) : AstNode(textRange)
{
    /// <summary>
    /// Plain value, never passed to the visitor.
    /// </summary>
    public ReferencingClauseItemType Type { get; init; }

    [Child]
    public Identifier? Alias
    {
        get;
        init { field = value; value?.SetParentNode(this); }
    }

    public override string NodeName => nameof(ReferencingClauseItem);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Alias != null) visitor.Visit(Alias);
        base.AcceptChildren(ref visitor);
    }
}
