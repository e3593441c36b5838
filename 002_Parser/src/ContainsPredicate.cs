/*
 * CONTAINSTABLE / FREETEXTTABLE: the table, the searched columns (Arguments, or one property
 * column in SearchColumns with its name in SearchTerm), the search condition and the optional
 * language / top-n expressions; which column form was written is held as its type.
 */
using Parser.Base;
using Parser.TSQL.Base;

/// <summary>
/// Holds the parts of a CONTAINSTABLE or FREETEXTTABLE call as children parented on assignment,
/// plus a parameter-type value kept as plain data. Traversal visits the two operands, then the
/// single property column and its name, then the argument list, skipping unset slots and null list
/// entries. The parameter type is never visited.
/// </summary>
internal sealed class ContainsPredicate : TypedNodeBase
{
    private SqlExpression _firstOperand;
    private SqlExpression _secondOperand;
    private SimpleName _searchColumns;
    private QuotedStringLiteral _searchTerm;
    private OwnedList<FullyQualifiedNameNode> _arguments;
    /// <summary>
    /// Stays at its enum default until SetFunctionParameterType runs, so a predicate built without
    /// setting it reports that default.
    /// </summary>
    private ContainsFunctionParameterType _functionParameterType;

    public ContainsPredicate(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal SqlExpression FirstOperand
    {
        get => _firstOperand;
        set { _firstOperand = value; value?.SetParentNode(this); }
    }

    [Child]
    internal SqlExpression SecondOperand
    {
        get => _secondOperand;
        set { _secondOperand = value; value?.SetParentNode(this); }
    }

    [Child]
    internal SimpleName SearchColumns
    {
        get => _searchColumns;
        set { _searchColumns = value; value?.SetParentNode(this); }
    }

    [Child]
    internal QuotedStringLiteral SearchTerm
    {
        get => _searchTerm;
        set { _searchTerm = value; value?.SetParentNode(this); }
    }

    /// <summary>
    /// Created on first read; AcceptChildren checks the backing field, so an untouched list is not
    /// allocated during traversal.
    /// </summary>
    [Child]
    internal OwnedList<FullyQualifiedNameNode> Arguments => _arguments ??= new OwnedList<FullyQualifiedNameNode>(this);

    internal ContainsFunctionParameterType GetFunctionParameterType() => _functionParameterType;

    internal void SetFunctionParameterType(ContainsFunctionParameterType value) => _functionParameterType = value;

    public override string NodeName => nameof(ContainsPredicate);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // The operands are visited before the column slots and the argument list, an order fixed
        // by this method alone.
        if (FirstOperand != null) visitor.Visit(FirstOperand);
        if (SecondOperand != null) visitor.Visit(SecondOperand);
        if (SearchColumns != null) visitor.Visit(SearchColumns);
        if (SearchTerm != null) visitor.Visit(SearchTerm);
        if (_arguments != null)
            foreach (var item in _arguments)
                if (item != null) visitor.Visit(item);
        base.AcceptChildren(ref visitor);
    }
}
