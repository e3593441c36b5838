/*
 * Represents one part of a composite item: up to three optional child nodes and a kind value. Each
 * init setter links a non-null child back to this node, and AcceptChildren passes the children to
 * the visitor as name, type, then element, skipping nulls.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class CompositeItemPart : AstNode {
    private readonly CompositeItemPartType akip;
    private FullName akiq;
    private DataTypeDefinition akir;
    private ElementSpecItem akis;

    public CompositeItemPart(TextRange textRange) : base(textRange) { }

    [Child]
    public FullName Name {
        get => akiq;
        init {
            akiq = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public DataTypeDefinition TypeName {
        get => akir;
        init {
            akir = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public ElementSpecItem Element {
        get => akis;
        init {
            akis = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// The kind is a plain value, not a child, so it gets no parent link and is never passed to the
    /// visitor.
    /// </summary>
    public CompositeItemPartType Type {
        get => akip;
        init => akip = value;
    }

    public override string NodeName => "CompositeItemPart";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
        if (Name != null) visitor.Visit(Name);
        if (TypeName != null) visitor.Visit(TypeName);
        if (Element != null) visitor.Visit(Element);
        base.AcceptChildren(ref visitor);
    }
}
