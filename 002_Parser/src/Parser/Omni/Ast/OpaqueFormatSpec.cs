/*
 * Holds an opaque format string literal and an array of format items. Both are fixed at
 * construction and linked to this node. They are visited literal first, then each non-null item in
 * array order.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class OpaqueFormatSpec : AstNode
{
    private StringLiteral opaque;

    private OpaqueFormatSpecItem[] items;

    public OpaqueFormatSpec(TextRange textRange) : base(textRange) { }

    [Child]
    public StringLiteral Opaque
    {
        get => opaque;
        init
        {
            opaque = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public OpaqueFormatSpecItem[] Items
    {
        get => items;
        // The array is stored by reference. A null array or a null entry is accepted and skipped,
        // both here and in AcceptChildren.
        init
        {
            items = value;
            if (value != null)
            {
                foreach (OpaqueFormatSpecItem i in value)
                    i?.SetParentNode(this);
            }
        }
    }

    public override string NodeName => nameof(OpaqueFormatSpec);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Opaque != null)
            visitor.Visit(Opaque);
        if (Items != null)
        {
            foreach (OpaqueFormatSpecItem child in Items)
            {
                if (child != null)
                    visitor.Visit(child);
            }
        }

        base.AcceptChildren(ref visitor);
    }
}
