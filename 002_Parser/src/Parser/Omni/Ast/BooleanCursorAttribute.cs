/*
 * Models a boolean cursor attribute: the Attribute value chooses which attribute, and the optional
 * Name identifier is the only child passed to visitors.
 */
using System.Diagnostics.CodeAnalysis;
using Parser.Base;

namespace Parser.Omni.Ast;

/// <summary>
/// Булевый атрибут курсора.
/// </summary>
public sealed class BooleanCursorAttribute : Expression
{
    private Identifier? _name;

    /// <summary>
    /// A plain value, not a child node, so it is never visited.
    /// </summary>
    public required CursorAttribute Attribute { get; init; }

    [Child]
    public required Identifier? Name
    {
        get => _name;
        init
        {
            _name = value;
            value?.SetParentNode(this);
        }
    }

    [SetsRequiredMembers]
    public BooleanCursorAttribute(TextRange textRange)
        : base(textRange)
    {
    }

    public override string NodeName => "булевый_атрибут_курсора";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Name != null)
        {
            visitor.Visit(Name);
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
