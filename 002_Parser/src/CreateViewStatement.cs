/*
 * CREATE MATERIALIZED VIEW name WITH (DISTRIBUTION = ...) AS select: the view name, the
 * distribution clause (Query) and the SELECT statement (ViewColumns).
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

/// <summary>
/// Holds a materialized view definition as three child nodes and, through explicit
/// IObjectDeclaration members, declares it as a view object named by ViewName. Each setter makes
/// this node the parent of a non-null value. AcceptChildren visits the name, the distribution
/// clause and the SELECT in that order, then the base's children, and skips any part left unset.
/// </summary>
internal sealed class CreateViewStatement : Statement, Parser.Base.Interfaces.Ast.IObjectDeclaration
{
    private FullyQualifiedNameNode _viewName;
    private DistributionClause _query;
    private SelectStatement _viewColumns;

    public CreateViewStatement(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal FullyQualifiedNameNode ViewName
    {
        get => _viewName;
        set { _viewName = value; value?.SetParentNode(this); }
    }

    [Child]
    internal DistributionClause Query
    {
        get => _query;
        set { _query = value; value?.SetParentNode(this); }
    }

    [Child]
    internal SelectStatement ViewColumns
    {
        get => _viewColumns;
        set { _viewColumns = value; value?.SetParentNode(this); }
    }

    /// <summary>
    /// This is reachable only through the interface, so code holding the class type reads ViewName
    /// instead; an unset name answers null.
    /// </summary>
    Parser.Base.Interfaces.Ast.IFullName Parser.Base.Interfaces.Ast.IObjectDeclaration.DeclaredName => ViewName;

    Meta.MetadataObjectType Parser.Base.Interfaces.Ast.IObjectDeclaration.ObjectType => Meta.MetadataObjectType.View;

    public override string NodeName => nameof(CreateViewStatement);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (ViewName != null) visitor.Visit(ViewName);
        if (Query != null) visitor.Visit(Query);
        if (ViewColumns != null) visitor.Visit(ViewColumns);
        base.AcceptChildren(ref visitor);
    }
}
