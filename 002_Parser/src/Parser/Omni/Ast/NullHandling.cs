/*
 * Stores one NullHandlingType value set at construction. It has no child nodes, so nothing of its
 * own is visited.
 */
using System;
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class NullHandling : AstNode
{
    private readonly NullHandlingType type;

    public NullHandling(TextRange textRange) : base(textRange) { }

    public NullHandlingType Type
    {
        get => type;
        init => type = value;
    }

    public override string NodeName => nameof(NullHandling);
}
