/*
 * Pairs a linked server name with a query string literal. Both are set once and linked to this
 * node. They are visited server name first, then the query, then the base class's children.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class OpenQuery : AstNode
{
    private FullName linkedServerName;
    /// <summary>
    /// The query is kept as a string literal node, so its text is not parsed into a tree by this
    /// node.
    /// </summary>
    private StringLiteral queryExpression;

    public OpenQuery(TextRange textRange) : base(textRange) { }

    [Child]
    public FullName LinkedServerName
    {
        get => linkedServerName;
        init
        {
            linkedServerName = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public StringLiteral QueryExpression
    {
        get => queryExpression;
        init
        {
            queryExpression = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(OpenQuery);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (LinkedServerName != null)
            visitor.Visit(LinkedServerName);
        if (QueryExpression != null)
            visitor.Visit(QueryExpression);
        base.AcceptChildren(ref visitor);
    }
}
