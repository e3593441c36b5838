/*
 * Holds an ALTER FULLTEXT CATALOG statement: the kind of change as a plain value from the TSQL
 * base model, the catalog name, and an optional on/off option node. Only the name and the options
 * are children; AcceptChildren visits them in that order, skipping nulls, then the base class's
 * children.
 */
using Parser.Base;

#nullable disable

namespace Parser.Db2.Ast;

internal sealed class AlterFulltextCatalogStatement : Parser.TSQL.Base.Ast.Statement
{
    public AlterFulltextCatalogStatement(TextRange TextRange) : base(TextRange)
    {
    }

    /// <summary>
    /// Holds the enum's default value until SetAlterType is called.
    /// </summary>
    private Parser.TSQL.Base.AlterFulltextCatalogType alterType;

    internal Parser.TSQL.Base.AlterFulltextCatalogType GetAlterType()
    {
        return alterType;
    }

    internal void SetAlterType(Parser.TSQL.Base.AlterFulltextCatalogType type)
    {
        alterType = type;
    }

    private SimpleName catalogName;

    [Child]
    internal SimpleName CatalogName { get => catalogName; set { catalogName = value; value?.SetParentNode(this); } }

    private OnOffOptionNode options;

    [Child]
    internal OnOffOptionNode Options { get => options; set { options = value; value?.SetParentNode(this); } }

    public override string NodeName => StringResolver.GetString(-322553630);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.CatalogName is not null) visitor.Visit(CatalogName);
        if (this.Options is not null) visitor.Visit(Options);
        base.AcceptChildren(ref visitor);
    }
}
