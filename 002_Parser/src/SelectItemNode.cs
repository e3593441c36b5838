/*
 * Holds one item of a select list and converts it to the neutral model's select-list item.
 * ToSelectListItem builds its result from SelectExpression and Alias only. The distinct and top
 * flags, the qualifier and the two child lists are reached only through traversal and direct
 * reads. AcceptChildren visits children in a fixed order and then hands off to the base class.
 */
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.Teradata.Ast;
using Omni = Parser.Omni;

internal sealed class SelectItemNode : AstNode
{
    private bool _distinct;
    private bool _top;
    private OwnedList<ColumnDefinition3>? _columns;
    private OwnedList<Expression>? _extraExpressions;
    private Expression? _selectExpression;
    private IdentifierNode? _alias;
    private DataTypeNode2? _qualifier;

    public SelectItemNode(TextRange textRange) : base(textRange)
    {
    }

    /// <summary>
    /// The alias is optional: when there is none, a null identifier is passed to Alias.Generate.
    /// The item type is always Standard.
    /// </summary>
    internal Omni.Ast.SelectListItem ToSelectListItem()
    {
        var selectExpression = SelectExpressionToOmni();

        return new Omni.Ast.SelectListItem(TextRange)
        {
            Expression = selectExpression,
            Alias = Omni.Ast.Alias.Generate(Alias?.ToOmniIdentifier(), null),
            Type = Omni.Ast.ColumnExpressionType.Standard
        };
    }

    /// <summary>
    /// Requires SelectExpression to be set. A schema-less qualified name whose object name equals
    /// the resolved string becomes a star expression over the same text range. Any other
    /// expression, including a schema-qualified name with that object name, is converted by its own
    /// AsOmniExpression.
    /// </summary>
    private Omni.Ast.Expression SelectExpressionToOmni()
    {
        if (SelectExpression is QualifiedNameExpression next && !next.HasSchema() &&
            next.ObjectName?.Name == StringResolver.GetString(-322505900))
        {
            return new Omni.Ast.StarExpression(SelectExpression.TextRange);
        }

        return SelectExpression!.AsOmniExpression();
    }

    internal bool IsDistinct()
    {
        return _distinct;
    }

    internal void SetDistinct(bool value)
    {
        _distinct = value;
    }

    internal bool IsTop()
    {
        return _top;
    }

    internal void SetTop(bool value)
    {
        _top = value;
    }

    [Child]
    internal Expression? SelectExpression
    {
        get => _selectExpression;
        set
        {
            _selectExpression = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal IdentifierNode? Alias
    {
        get => _alias;
        set
        {
            _alias = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal DataTypeNode2? Qualifier
    {
        get => _qualifier;
        set
        {
            _qualifier = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OwnedList<ColumnDefinition3> Columns
    {
        // The list is created on first read with this node as its owner. Any read allocates it,
        // including the one in AcceptChildren.
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _columns ??= new OwnedList<ColumnDefinition3>(this);
    }

    [Child]
    internal OwnedList<Expression> ExtraExpressions
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _extraExpressions ??= new OwnedList<Expression>(this);
    }

    public override string NodeName => StringResolver.GetString(-322619712);

    /// <summary>
    /// Visit order is the expression, the alias and the qualifier, then the columns and the extra
    /// expressions; null entries in either list are skipped.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (SelectExpression != null) visitor.Visit(SelectExpression);
        if (Alias != null) visitor.Visit(Alias);
        if (Qualifier != null) visitor.Visit(Qualifier);
        if (Columns != null)
            foreach (var child in Columns)
            {
                if (child != null) visitor.Visit(child);
            }

        if (ExtraExpressions != null)
            foreach (var child in ExtraExpressions)
            {
                if (child != null) visitor.Visit(child);
            }

        base.AcceptChildren(ref visitor);
    }
}
