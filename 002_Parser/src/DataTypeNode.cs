/*
 * Describes a DB2 column data type as a syntax-tree node and converts it to the shared Omni type
 * model. The DB2 type and precision unit are plain fields, while length, precision and scale are
 * child nodes whose setters make this node their parent. ToDefinition builds the Omni definition
 * by passing the stored type through a fixed mapping and converting precision and scale with
 * ToOmni when present. The visitor walks length, precision and scale in that order.
 */
#nullable enable

using System;
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.Base.Interfaces.Ast;
using Parser.Db2;
using Db2 = Parser.Db2;
using Omni = Parser.Omni;

internal sealed class DataTypeNode : AstNode
{
    private Db2.DataType _type;
    private Db2.PrecisionUnitType _precisionUnit;
    private IdentifierExpression? _lengthSpec;
    private IntegerLiteralNode2? _precision;
    private IntegerLiteralNode2? _scale;

    /// <summary>
    /// Converts DB2 data type information into the Omni DataTypeDefinition format.
    /// </summary>
    internal Omni.Ast.DataTypeDefinition ToDefinition()
    {
        // The definition reuses this node's TextRange; LengthSpec and the precision unit are not
        // carried over, and a null Precision or Scale gives null in the result. The mapping below
        // throws for any type it does not list, so ToDefinition fails for such a value.
        return new Omni.Ast.DataTypeDefinition(TextRange)
        {
            Type = ConvertDb2DataTypeToOmniType(GetDataType()),
            Precision = (Omni.Ast.IntegerLiteral?)Precision?.AsOmniExpression(),
            Scale = Scale?.AsOmniExpression()
        };
    }

    /// <summary>
    /// Maps DB2 data types to Omni data types
    /// </summary>
    private static OmniType ConvertDb2DataTypeToOmniType(Db2.DataType db2Type)
    {
        // Several DB2 types share one Omni type: Real and Float both give Float, ByteInt gives
        // SmallInt, and Clob, DbClob and LongVarchar all give Text. Because of this, an Omni type
        // cannot always be turned back into one DB2 type. Example: a Graphics column maps to
        // NChar, while VarGraphics maps to NText.
        return db2Type switch
        {
            // Invalid/Unknown
            Db2.DataType.Invalid => OmniType.Invalid,

            // Exact Numeric Types
            Db2.DataType.SmallInt => OmniType.SmallInt,
            Db2.DataType.Int => OmniType.Int,
            Db2.DataType.BigInt => OmniType.BigInt,
            Db2.DataType.Real => OmniType.Float,
            Db2.DataType.Float => OmniType.Float,
            Db2.DataType.Numeric => OmniType.Numeric,

            // Date/Time Types
            Db2.DataType.Date => OmniType.Date,
            Db2.DataType.Time => OmniType.Time,
            Db2.DataType.Timestamp => OmniType.TimeStamp,

            // Character Types
            Db2.DataType.Char => OmniType.Char,
            Db2.DataType.Varchar => OmniType.Varchar,

            // Binary Types
            Db2.DataType.VarByte => OmniType.VarBinary,
            Db2.DataType.Blob => OmniType.Blob,

            // DB2-Specific Types
            Db2.DataType.Interval => OmniType.Interval,
            Db2.DataType.Json => OmniType.Json,
            Db2.DataType.Xml => OmniType.Xml,

            // Timezone Types
            Db2.DataType.TimeTz => OmniType.TimeTz,
            Db2.DataType.TimestampTz => OmniType.TimeStampTz,

            // Additional Numeric Types
            Db2.DataType.ByteInt => OmniType.SmallInt,
            Db2.DataType.Byte => OmniType.Binary,

            // Graphic Types
            Db2.DataType.Graphics => OmniType.NChar,
            Db2.DataType.VarGraphics => OmniType.NText,
            Db2.DataType.Clob => OmniType.Text,

            // Boolean Type
            Db2.DataType.Boolean => OmniType.Bool,

            // Additional LOB Types
            Db2.DataType.DbClob => OmniType.Text,

            // Additional Numeric Types
            Db2.DataType.DoublePrecision => OmniType.Double,

            // Additional Long Types
            Db2.DataType.LongVarchar => OmniType.Text,
            Db2.DataType.LongVargraphic => OmniType.NText,

            // National Character Types
            Db2.DataType.Nchar => OmniType.NChar,
            Db2.DataType.Nclob => OmniType.NText,
            Db2.DataType.Nvarchar => OmniType.NVarchar,

            _ => throw new ArgumentOutOfRangeException(nameof(db2Type), db2Type, null)
        };
    }
    /// <summary>
    /// The type holds the enum's zero value until SetDataType is called; ToDefinition reads it
    /// through this getter.
    /// </summary>
    internal Db2.DataType GetDataType() => this._type;
    internal void SetDataType(Db2.DataType dataType) { this._type = dataType; }
    /// <summary>
    /// The precision unit is stored and returned here but plays no part in ToDefinition.
    /// </summary>
    internal Db2.PrecisionUnitType GetPrecisionUnit() => this._precisionUnit;
    internal void SetPrecisionUnit(Db2.PrecisionUnitType precisionUnit) { this._precisionUnit = precisionUnit; }

    /// <summary>
    /// Each setter stores the child and makes this node its parent when the value is not null.
    /// </summary>
    [Child] internal IdentifierExpression? LengthSpec { get => _lengthSpec; set { _lengthSpec = value; value?.SetParentNode(this); } }
    [Child] internal IntegerLiteralNode2? Precision { get => _precision; set { _precision = value; value?.SetParentNode(this); } }
    [Child] internal IntegerLiteralNode2? Scale { get => _scale; set { _scale = value; value?.SetParentNode(this); } }

    public DataTypeNode(TextRange textRange) : base(textRange) { }

    public override string NodeName => "DATATYPE_DB2";

    /// <summary>
    /// The order is length, precision, then scale, each skipped when null, followed by the base
    /// walk.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (LengthSpec != null) { visitor.Visit(LengthSpec); }
        if (Precision != null) { visitor.Visit(Precision); }
        if (Scale != null) { visitor.Visit(Scale); }
        base.AcceptChildren(ref visitor);
    }
}
