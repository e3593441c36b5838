/*
 * Teradata data type node. It keeps several enum settings and a nullable flag as plain fields,
 * holds five integer or name children, and converts to the Omni DataTypeDefinition.
 * ToDataTypeDefinition reads the stored type through the instance GetDataType, maps it with the
 * static overload, and copies Precision (or Length) and Scale through ToOmniIntegerLiteral. The
 * visitor walk covers Precision, Length, Scale, Options and DefaultValue in that order, and never
 * reaches the enum fields or the flag.
 */
using Parser.Base;
using Parser.Teradata;
using Base = Parser.Base;

internal sealed class DataTypeNode2 : AstNode
{
    private DataType _dataType;
    private IntervalRestrictionType _intervalRestrictionType;
    private PeriodType _periodType;
    private PrecisionUnitType _precisionUnitType;
    /// <summary>
    /// Starts false, and only SetNullableFlag changes it.
    /// </summary>
    private bool _nullableFlag = false;
    private IntegerLiteralNode? _precision;
    private IntegerLiteralNode? _length;
    private IntegerLiteralNode? _scale;
    private QualifiedNameExpression? _options;
    private IntegerLiteralNode? _defaultValue;

    public DataTypeNode2(TextRange range) : base(range)
    {
    }

    /// <summary>
    /// Only the type, precision and scale reach the Omni definition; a length, as in VARCHAR(10),
    /// goes to Precision, where Omni keeps it, and a missing one stays null. For example, a node
    /// set to DataType.Numeric with Precision 10 and Scale 2 yields Type Numeric with both literals
    /// converted. An unmapped type throws from the static GetDataType.
    /// </summary>
    internal Parser.Omni.Ast.DataTypeDefinition ToDataTypeDefinition()
    {
        return new Parser.Omni.Ast.DataTypeDefinition(TextRange)
        {
            Type = GetDataType(GetDataType()), Precision = (Precision ?? Length)?.ToOmniIntegerLiteral(), Scale = Scale?.ToOmniIntegerLiteral(),
        };
    }

    /// <summary>
    /// Several Teradata types collapse into one Omni type: Real and Float both give Float, and
    /// ByteInt and SmallInt both give SmallInt, so mapping back cannot tell them apart. Graphics
    /// becomes NChar, VarGraphics becomes NText, Clob becomes Text and Byte becomes Binary. Invalid
    /// passes through unchanged, and any member not listed throws ArgumentOutOfRangeException.
    /// </summary>
    private static Base.OmniType GetDataType(DataType dataType)
    {
        return dataType switch
        {
            DataType.Invalid => Base.OmniType.Invalid,
            DataType.SmallInt => Base.OmniType.SmallInt,
            DataType.Int => Base.OmniType.Int,
            DataType.BigInt => Base.OmniType.BigInt,
            DataType.Real => Base.OmniType.Float,
            DataType.Float => Base.OmniType.Float,
            DataType.Numeric => Base.OmniType.Numeric,
            DataType.Date => Base.OmniType.Date,
            DataType.Time => Base.OmniType.Time,
            DataType.Timestamp => Base.OmniType.TimeStamp,
            DataType.Char => Base.OmniType.Char,
            DataType.VarChar => Base.OmniType.Varchar,
            DataType.VarByte => Base.OmniType.VarBinary,
            DataType.Blob => Base.OmniType.Blob,
            DataType.Interval => Base.OmniType.Interval,
            DataType.Json => Base.OmniType.Json,
            DataType.Xml => Base.OmniType.Xml,
            DataType.TimeTz => Base.OmniType.TimeTz,
            DataType.TimestampTz => Base.OmniType.TimeStampTz,
            DataType.ByteInt => Base.OmniType.SmallInt,
            DataType.Byte => Base.OmniType.Binary,
            DataType.Graphics => Base.OmniType.NChar,
            DataType.VarGraphics => Base.OmniType.NText,
            DataType.Clob => Base.OmniType.Text,
            _ => throw new ArgumentOutOfRangeException(nameof(dataType), dataType, null),
        };
    }

    /// <summary>
    /// Instance getter for the stored type; it shares its name with the static mapper and is told
    /// apart by the empty parameter list.
    /// </summary>
    internal DataType GetDataType()
    {
        return _dataType;
    }

    internal void SetDataType(DataType value)
    {
        _dataType = value;
    }

    internal IntervalRestrictionType GetIntervalRestriction()
    {
        return _intervalRestrictionType;
    }

    internal void SetIntervalRestriction(IntervalRestrictionType value)
    {
        _intervalRestrictionType = value;
    }

    internal PeriodType GetPeriodType()
    {
        return _periodType;
    }

    internal void SetPeriodType(PeriodType value)
    {
        _periodType = value;
    }

    internal PrecisionUnitType GetPrecisionUnit()
    {
        return _precisionUnitType;
    }

    internal void SetPrecisionUnit(PrecisionUnitType value)
    {
        _precisionUnitType = value;
    }

    internal bool GetNullableFlag()
    {
        return _nullableFlag;
    }

    internal void SetNullableFlag(bool value)
    {
        _nullableFlag = value;
    }

    /// <summary>
    /// Setting any of the five child properties makes this node the new child's parent; null
    /// empties the slot.
    /// </summary>
    [Child]
    internal IntegerLiteralNode? Precision
    {
        get => _precision;
        set { _precision = value; value?.SetParentNode(this); }
    }

    [Child]
    internal IntegerLiteralNode? Length
    {
        get => _length;
        set { _length = value; value?.SetParentNode(this); }
    }

    [Child]
    internal IntegerLiteralNode? Scale
    {
        get => _scale;
        set { _scale = value; value?.SetParentNode(this); }
    }

    [Child]
    internal QualifiedNameExpression? Options
    {
        get => _options;
        set { _options = value; value?.SetParentNode(this); }
    }

    [Child]
    internal IntegerLiteralNode? DefaultValue
    {
        get => _defaultValue;
        set { _defaultValue = value; value?.SetParentNode(this); }
    }


    public override string NodeName => "Semantic Type Td Node";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Precision != null)
        {
            visitor.Visit(Precision);
        }

        if (Length != null)
        {
            visitor.Visit(Length);
        }

        if (Scale != null)
        {
            visitor.Visit(Scale);
        }

        if (Options != null)
        {
            visitor.Visit(Options);
        }

        if (DefaultValue != null)
        {
            visitor.Visit(DefaultValue);
        }

        base.AcceptChildren(ref visitor);
    }
}
