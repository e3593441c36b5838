/*
 * CREATE VIEW name [(columns)] [WITH attributes] AS select [WITH CHECK OPTION]: the view name,
 * the column names (Options), the WITH attribute list (ColumnSpec), the SELECT statement and
 * whether WITH CHECK OPTION was written (IsWithCheck).
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

internal sealed class CreateViewStatement3 : Statement, AlterableStatement, Parser.Base.Interfaces.Ast.IObjectDeclaration
{
    private FullyQualifiedNameNode _name;
    private OwnedList<SimpleName> _options;
    private ExpressionList _columnSpec;
    private SelectStatement _select;
    private bool _isWithCheck;

    public CreateViewStatement3(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal FullyQualifiedNameNode Name
    {
        get => _name;
        set { _name = value; value?.SetParentNode(this); }
    }

    [Child]
    internal OwnedList<SimpleName> Options => _options ??= new OwnedList<SimpleName>(this);

    [Child]
    internal ExpressionList ColumnSpec
    {
        get => _columnSpec;
        set { _columnSpec = value; value?.SetParentNode(this); }
    }

    [Child]
    internal SelectStatement Select
    {
        get => _select;
        set { _select = value; value?.SetParentNode(this); }
    }

    internal bool GetIsWithCheck() => _isWithCheck;

    internal void SetIsWithCheck(bool value) => _isWithCheck = value;

    // The binder declares the view under its name, as a view object.
    Parser.Base.Interfaces.Ast.IFullName Parser.Base.Interfaces.Ast.IObjectDeclaration.DeclaredName => Name;

    Meta.MetadataObjectType Parser.Base.Interfaces.Ast.IObjectDeclaration.ObjectType => Meta.MetadataObjectType.View;

    public override string NodeName => nameof(CreateViewStatement3);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Name != null) visitor.Visit(Name);
        if (_options != null)
            foreach (var item in _options)
                if (item != null) visitor.Visit(item);
        if (ColumnSpec != null) visitor.Visit(ColumnSpec);
        if (Select != null) visitor.Visit(Select);
        base.AcceptChildren(ref visitor);
    }
}
