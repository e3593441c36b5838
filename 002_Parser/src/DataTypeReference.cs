/*
 * Represents a SQL data type in the syntax tree. The DataType value is stored as plain state, and
 * two optional NumericLiteral children hang off the node. Create makes a node with an empty text
 * range, assigns the literals through their setters so each one gets this node as parent, and then
 * stores the type. GetTypeName turns the stored type into text through DataTypeToString. For any
 * DataType value without a case in the switch, that method throws
 * TranspilationNotImplementedException.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal class DataTypeReference : AstNode
{
    /// <summary>
    /// Plain value, not a child: no parent link is set for it and AcceptChildren never passes it to
    /// the visitor.
    /// </summary>
    private DataType _dataType;
    private NumericLiteral _firstChild;
    private NumericLiteral _secondChild;

    public DataTypeReference(TextRange range)
        : base(range)
    {
    }

    internal DataType GetDataType() => _dataType;

    internal void SetDataType(DataType value) => _dataType = value;

    /// <summary>
    /// Setting a literal also points its parent at this node; assigning null only clears the slot
    /// and makes no parent call.
    /// </summary>
    [Child]
    internal NumericLiteral FirstChild { get => _firstChild; set { _firstChild = value; value?.SetParentNode(this); } }

    [Child]
    internal NumericLiteral SecondChild { get => _secondChild; set { _secondChild = value; value?.SetParentNode(this); } }

    /// <summary>
    /// Virtual, so a derived node can return a name not tied to the stored DataType; this version
    /// fails the same way DataTypeToString does when the type has no mapping.
    /// </summary>
    internal virtual string GetTypeName() => DataTypeToString(GetDataType());

    /// <summary>
    /// Maps a <see cref="DataType"/> to its name. Types without a mapping throw.
    /// </summary>
    internal static string DataTypeToString(DataType dataType) => dataType switch
    {
        DataType.BigInt => StringResolver.GetString(-322534869),
        DataType.Decimal => StringResolver.GetString(-322534820),
        DataType.Numeric => StringResolver.GetString(-322534834),
        DataType.Int => StringResolver.GetString(-322534848),
        DataType.SmallInt => StringResolver.GetString(-322534794),
        DataType.Money => StringResolver.GetString(-322534807),
        DataType.TinyInt => StringResolver.GetString(-322533987),
        DataType.SmallMoney => StringResolver.GetString(-322534001),
        DataType.Bit => StringResolver.GetString(-322533956),
        DataType.Float => StringResolver.GetString(-322533966),
        DataType.Real => StringResolver.GetString(-322554274),
        DataType.DateTime => StringResolver.GetString(-322533978),
        DataType.SmallDateTime => StringResolver.GetString(-322533927),
        DataType.DateTime2 => StringResolver.GetString(-322533947),
        DataType.Date => StringResolver.GetString(-322533899),
        DataType.Time => StringResolver.GetString(-322533912),
        DataType.DateTimeOffset => StringResolver.GetString(-322534113),
        DataType.HierarchyId => StringResolver.GetString(-322534136),
        DataType.Geometry => StringResolver.GetString(-322534090),
        DataType.Geography => StringResolver.GetString(-322534103),
        DataType.Char => StringResolver.GetString(-322534055),
        DataType.Varchar => StringResolver.GetString(-322534068),
        DataType.Text => StringResolver.GetString(-322534018),
        DataType.NChar => StringResolver.GetString(-322534027),
        DataType.NVarchar => StringResolver.GetString(-322534039),
        DataType.NText => StringResolver.GetString(-322534248),
        DataType.Binary => StringResolver.GetString(-322534260),
        DataType.VarBinary => StringResolver.GetString(-322534271),
        DataType.Image => StringResolver.GetString(-322534223),
        DataType.Cursor => StringResolver.GetString(-322554283),
        DataType.TimeStampRowId => StringResolver.GetString(-322534235),
        DataType.SqlVariant => StringResolver.GetString(-322534187),
        DataType.UniqueIdentifier => StringResolver.GetString(-322534205),
        DataType.Table => StringResolver.GetString(-322534166),
        DataType.Xml => StringResolver.GetString(-322534370),
        DataType.VarcharMax => StringResolver.GetString(-322534380),
        DataType.NVarcharMax => StringResolver.GetString(-322534397),
        DataType.VarBinaryMax => StringResolver.GetString(-322534353),
        DataType.SysName => StringResolver.GetString(-322554298),
        DataType.RowVersion => StringResolver.GetString(-322554248),
        _ => throw new TranspilationNotImplementedException($"{StringResolver.GetString(-322554263)}{dataType}{StringResolver.GetString(-322557545)}", null)
    };

    /// <summary>
    /// Builds a node with TextRange.Empty, so it is not tied to any source text; either literal may
    /// be null and is then skipped by AcceptChildren.
    /// </summary>
    public static DataTypeReference Create(DataType dataType, NumericLiteral firstChild, NumericLiteral secondChild)
    {
        // The object initializer runs the property setters, so both literals are parented to this
        // node before the type is stored.
        var toReturn = new DataTypeReference(TextRange.Empty)
        {
            FirstChild = firstChild,
            SecondChild = secondChild,
        };

        // The type goes in after construction because the constructor takes only a range.
        toReturn.SetDataType(dataType);
        return toReturn;
    }

    /// <summary>
    /// Same result as the three-argument overload with both literals null, so the node has nothing
    /// to visit.
    /// </summary>
    public static DataTypeReference Create(DataType dataType)
    {
        var toReturn = new DataTypeReference(TextRange.Empty);
        toReturn.SetDataType(dataType);
        return toReturn;
    }

    /// <summary>
    /// The node name, like each type name above, comes from StringResolver by an integer key.
    /// </summary>
    public override string NodeName => StringResolver.GetString(-322514013);

    /// <summary>
    /// Visits FirstChild, then SecondChild, skipping either when null, and only then hands the
    /// visitor to the base implementation.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (FirstChild != null)
        {
            visitor.Visit(FirstChild);
        }

        if (SecondChild != null)
        {
            visitor.Visit(SecondChild);
        }

        base.AcceptChildren(ref visitor);
    }
}
