/*
 * A data type written in a statement: the type of a BindingRecord, a function's return type. The
 * Sybase parser also keeps a user type's name (FirstName), an xml type's schema collection
 * (SecondName, with DOCUMENT as flag one and CONTENT as flag two) and a TABLE type's items
 * (Columns).
 */
using Parser.Base;

internal sealed class DataTypeSpec : DataTypeReference
{
    private OwnedList<TableColumnDefinition> _columns;
    private FullyQualifiedNameNode _firstName;
    private FullyQualifiedNameNode _secondName;
    private bool _flagOne;
    private bool _flagTwo;

    public DataTypeSpec(TextRange textRange) : base(textRange)
    {
    }

    internal bool GetFlagOne() => _flagOne;

    internal void SetFlagOne(bool value) => _flagOne = value;

    internal bool GetFlagTwo() => _flagTwo;

    internal void SetFlagTwo(bool value) => _flagTwo = value;

    [Child]
    internal FullyQualifiedNameNode FirstName
    {
        get => _firstName;
        set { _firstName = value; value?.SetParentNode(this); }
    }

    [Child]
    internal FullyQualifiedNameNode SecondName
    {
        get => _secondName;
        set { _secondName = value; value?.SetParentNode(this); }
    }

    [Child]
    internal OwnedList<TableColumnDefinition> Columns => _columns ??= new OwnedList<TableColumnDefinition>(this);

    /// <summary>
    /// Builds a node with TextRange.Empty, as DataTypeReference.Create does; either literal may be null.
    /// </summary>
    internal static DataTypeSpec Create2(Parser.TSQL.Base.DataType dataType, NumericLiteral firstChild, NumericLiteral secondChild)
    {
        var toReturn = new DataTypeSpec(TextRange.Empty)
        {
            FirstChild = firstChild,
            SecondChild = secondChild,
        };
        toReturn.SetDataType(dataType);
        return toReturn;
    }

    /// <summary>
    /// Create2 with both literals null.
    /// </summary>
    internal static DataTypeSpec Create3(Parser.TSQL.Base.DataType dataType) => Create2(dataType, null, null);

    /// <summary>
    /// A user type answers the name the Sybase parser keeps in FirstName, as DataTypeSpecifier answers its
    /// TypeName; every other type answers the base's name.
    /// </summary>
    internal override string GetTypeName() => GetDataType() == Parser.TSQL.Base.DataType.UserDefined ? FirstName.AsString : base.GetTypeName();

    public override string NodeName => nameof(DataTypeSpec);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (FirstName != null)
            visitor.Visit(FirstName);
        if (SecondName != null)
            visitor.Visit(SecondName);
        if (_columns != null)
            foreach (var column in _columns)
                if (column != null)
                    visitor.Visit(column);
        base.AcceptChildren(ref visitor);
    }
}
