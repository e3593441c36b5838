/*
 * One entry of an XmlNamespacesClause: a namespace string literal with an optional alias
 * identifier, plus an optional Default expression.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class XmlNamespacesItem : AstNode
{
    public XmlNamespacesItem(TextRange textRange)
        : base(textRange)
    {
    }

    [Child]
    public StringLiteral Namespace
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public Identifier? Alias
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Default here is an Expression child, unlike the bool Default on XmlNamespaceDeclarationItem,
    /// so it takes part in linking and visiting.
    /// </summary>
    [Child]
    public Expression? Default
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(XmlNamespacesItem);

    /// <summary>
    /// Order is Namespace, Alias, Default. An entry whose Namespace and Alias are null yields a
    /// single visit, for the Default expression.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Namespace is not null)
        {
            visitor.Visit(Namespace);
        }

        if (Alias is not null)
        {
            visitor.Visit(Alias);
        }

        if (Default is not null)
        {
            visitor.Visit(Default);
        }
        
        base.AcceptChildren(ref visitor);
    }
}
