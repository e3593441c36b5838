/*
 * One element of an exclusion list: a column or an expression, an optional operator class, sort
 * direction flags and a nulls ordering. Column, Expression and OpClass are children: they are
 * linked when initialized and visited in that order, skipping nulls. The direction and nulls
 * settings are plain values that visitors never see.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class ExcludeElement : AstNode
{
    /// <summary>
    /// Ascending and Descending are separate flags. Both false means no direction was given, and
    /// nothing here rejects both being true.
    /// </summary>
    private readonly bool _ascending;
    private readonly bool _descending;
    private readonly OrderByNullOrderType _nulls;
    private Identifier _column;
    private Expression _expression;
    private Identifier _opClass;

    public ExcludeElement(TextRange textRange) : base(textRange)
    {
    }

    /// <summary>
    /// Column and Expression are independent properties. The code does not force exactly one of
    /// them to be set, so visitors may see both or neither.
    /// </summary>
    [Child]
    public Identifier Column
    {
        get => _column;
        init
        {
            _column = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public Expression Expression
    {
        get => _expression;
        init
        {
            _expression = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public Identifier OpClass
    {
        get => _opClass;
        init
        {
            _opClass = value;
            value?.SetParentNode(this);
        }
    }

    public bool Ascending
    {
        get => _ascending;
        init => _ascending = value;
    }

    public bool Descending
    {
        get => _descending;
        init => _descending = value;
    }

    /// <summary>
    /// When not initialized, Nulls keeps the default value of OrderByNullOrderType.
    /// </summary>
    public OrderByNullOrderType Nulls
    {
        get => _nulls;
        init => _nulls = value;
    }

    public override string NodeName => nameof(ExcludeElement);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Column != null) visitor.Visit(Column);
        if (Expression != null) visitor.Visit(Expression);
        if (OpClass != null) visitor.Visit(OpClass);
        base.AcceptChildren(ref visitor);
    }
}
