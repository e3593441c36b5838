/*
 * Holds one path entry: a PathItemType kept as a plain field, and an expression child that
 * AcceptChildren visits before the base class's children.
 */
using Parser.Base;

#nullable disable

namespace Parser.Db2.Ast;

internal sealed class PathItem : AstNode
{
    public PathItem(TextRange TextRange) : base(TextRange)
    {
    }

    private PathItemType pathType;

    internal PathItemType GetPathType()
    {
        return pathType;
    }

    internal void SetPathType(PathItemType type)
    {
        pathType = type;
    }

    private Expression pathExpression;

    /// <summary>
    /// Setting the expression makes this item its parent; null is stored as given.
    /// </summary>
    [Child]
    internal Expression PathExpression { get => pathExpression; set { pathExpression = value; value?.SetParentNode(this); } }

    public override string NodeName => StringResolver.GetString(-322515551);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.PathExpression is not null) visitor.Visit(PathExpression);
        base.AcceptChildren(ref visitor);
    }
}
