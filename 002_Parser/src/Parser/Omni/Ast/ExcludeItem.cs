/*
 * Pairs an Operator with an ExcludeElement. Both are linked to this item when initialized.
 * Traversal always visits the operator first and the element second, then the base node's
 * children.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class ExcludeItem : AstNode
{
    private Operator _operator;
    private ExcludeElement _excludeElement;

    public ExcludeItem(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    public Operator Operator
    {
        get => _operator;
        init
        {
            _operator = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public ExcludeElement ExcludeElement
    {
        get => _excludeElement;
        init
        {
            _excludeElement = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(ExcludeItem);


    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Operator != null) visitor.Visit(Operator);
        if (ExcludeElement != null) visitor.Visit(ExcludeElement);
        base.AcceptChildren(ref visitor);
    }
}
