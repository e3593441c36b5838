/*
 * Column data types the parser recognizes, with UserDefinedType standing for any named type.
 * TimeTz and TimestampTz are separate members from Time and Timestamp, so a check against one
 * never matches the other.
 */
namespace Parser.Db2;

internal enum DataType
{
    Invalid,
    BigInt,
    Blob,
    Boolean,
    Byte,
    ByteInt,
    Char,
    Clob,
    Date,
    DbClob,
    DoublePrecision,
    Float,
    Graphics,
    Int,
    Interval,
    Json,
    LongVarchar,
    LongVargraphic,
    Nchar,
    Nclob,
    Numeric,
    Nvarchar,
    Period,
    Real,
    SmallInt,
    Time,
    Timestamp,
    TimestampTz,
    TimeTz,
    UserDefinedType,
    VarByte,
    Varchar,
    VarGraphics,
    Xml
}
