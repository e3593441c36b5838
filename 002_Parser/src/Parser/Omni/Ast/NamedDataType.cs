/*
 * Represents a data type given by name, with an optional suffix cast and a separate type value.
 * The two node-valued parts are linked to this node when set, and a visitor sees Name before
 * CastType.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public class NamedDataType : AstNode
{
    private readonly OmniType type;

    private FullName name;

    private SuffixCast castType;

    public NamedDataType(TextRange textRange) : base(textRange) { }

    [Child]
    public FullName Name
    {
        get => name;
        init
        {
            name = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public SuffixCast CastType
    {
        get => castType;
        init
        {
            castType = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Type is a plain value, not a child, so AcceptChildren never visits it.
    /// </summary>
    public OmniType Type
    {
        get => type;
        init => type = value;
    }

    public override string NodeName => nameof(NamedDataType);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Name != null)
            visitor.Visit(Name);
        if (CastType != null)
            visitor.Visit(CastType);
        base.AcceptChildren(ref visitor);
    }
}
