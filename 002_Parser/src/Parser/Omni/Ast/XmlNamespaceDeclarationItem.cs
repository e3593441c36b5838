/*
 * One namespace declaration: a URI string literal, an optional prefix identifier and a Default
 * flag.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class XmlNamespaceDeclarationItem : AstNode
{
    public XmlNamespaceDeclarationItem(TextRange textRange)
        : base(textRange)
    {
    }

    [Child]
    public StringLiteral Uri
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public Identifier? Prefix
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Default is a plain flag, not a child, so visitors never see it; it must be read from the
    /// node directly.
    /// </summary>
    public bool Default { get; init; }
    
    public override string NodeName => nameof(XmlNamespaceDeclarationItem);

    /// <summary>
    /// Uri is visited before Prefix. With Default set and no Prefix, only the Uri is visited before
    /// the base class.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Uri is not null)
        {
            visitor.Visit(Uri);
        }

        if (Prefix is not null)
        {
            visitor.Visit(Prefix);
        }

        base.AcceptChildren(ref visitor);
    }
}
