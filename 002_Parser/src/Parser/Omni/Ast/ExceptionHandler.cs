/*
 * Groups the handler items of an exception section. Initializing Items links each non-null item to
 * this node. AcceptChildren visits the items in array order before the base node's children.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class ExceptionHandler : AstNode
{
    private ExceptionHandlerItem[] _items;

    public ExceptionHandler(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    public ExceptionHandlerItem[]? Items
    {
        get => _items;
        init
        {
            _items = value!;
            if (value != null)
                foreach (var item in value)
                    item?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(ExceptionHandler);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Items != null)
            foreach (var child in Items)
                if (child != null)
                    visitor.Visit(child);
        base.AcceptChildren(ref visitor);
    }
}
