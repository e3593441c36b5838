/*
 * Holds one zone map attribute entry, made of a kind and an optional tablespace and scale. The
 * init setters attach each child to this node as its parent, and AcceptChildren visits those
 * children in that order.
 */
using System;
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class ZonemapAttributesItem : AstNode
{
    private readonly ZonemapAttributesItemType type;

    private Identifier tablespace;

    private Expression scale;

    public ZonemapAttributesItem(TextRange textRange)
        : base(textRange)
    {
    }

    [Child]
    public Identifier Tablespace
    {
        get
        {
            return tablespace;
        }
        init
        {
            tablespace = value;
            // A null child is stored without being parented, and the child can only be set during
            // initialization.
            value?.SetParentNode(this);
        }
    }

    [Child]
    public Expression Scale
    {
        get
        {
            return scale;
        }
        init
        {
            scale = value;
            value?.SetParentNode(this);
        }
    }

    public ZonemapAttributesItemType Type
    {
        get
        {
            return type;
        }
        init
        {
            type = value;
        }
    }

    public override string NodeName => NodeNameProvider.GetString(-322546485);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Null children are skipped, so an entry with only a kind visits nothing here before
        // reaching the base children.
        if (Tablespace != null)
        {
            visitor.Visit(Tablespace);
        }
        if (Scale != null)
        {
            visitor.Visit(Scale);
        }
        base.AcceptChildren(ref visitor);
    }
}
