/*
 * Maps a parsed T-SQL data type onto a smaller set of target types. Wider date-time types become
 * DateTime2, Unicode strings become byte-sized Char or Varchar, and large or special types become
 * VarcharMax. NormalizeDataType reads the first and second child literals as length (or precision)
 * and scale, picks a case by the source type, and returns a newly built reference with an empty
 * text range. Types with no case give null, and that includes the target types themselves.
 */
using System;
using Parser.Base;
using Parser.TSQL.Base;

internal static class DataTypeNormalizer
{
    internal static DataTypeReference NormalizeDataType(DataTypeReference dataType)
    {
        // A missing first child means length 1, and a missing second child means scale 0. For
        // example, a bare nvarchar has length 1 and comes out as varchar(2); a bare decimal takes
        // its default precision 18 instead and comes out as numeric(18, 0).
        int length = (int?)dataType.FirstChild?.AsDecimal() ?? 1;
        int scale = (int?)dataType.SecondChild?.AsDecimal() ?? 0;

        switch (dataType.GetDataType())
        {
            // DateTime and SmallDateTime take no precision argument here, so both become DateTime2
            // with one fixed precision literal.
            case DataType.DateTime:
            case DataType.SmallDateTime:
                return Build(DataType.DateTime2, new NumericLiteral(StringResolver.GetString(-322571533), TextRange.Empty));
            // An explicit precision is capped at 6, so datetime2(7) becomes datetime2(6) and
            // datetimeoffset(3) becomes datetime2(3); the result is always DateTime2, so no offset
            // type remains. Without a precision, the same fixed literal as for DateTime is used.
            case DataType.DateTime2:
            case DataType.DateTimeOffset:
                if (dataType.FirstChild != null)
                {
                    return Build(DataType.DateTime2, new NumericLiteral(Math.Min(length, 6).ToString(), TextRange.Empty));
                }
                return Build(DataType.DateTime2, new NumericLiteral(StringResolver.GetString(-322571533), TextRange.Empty));
            // Time keeps its type but follows the same rule: time(7) becomes time(6), and a bare
            // time gets the fixed literal.
            case DataType.Time:
                if (dataType.FirstChild != null)
                {
                    return Build(DataType.Time, new NumericLiteral(Math.Min(length, 6).ToString(), TextRange.Empty));
                }
                return Build(DataType.Time, new NumericLiteral(StringResolver.GetString(-322571533), TextRange.Empty));
            // Build sets only the first child, so the scale literal is attached afterwards as the
            // second child.
            case DataType.Money:
            {
                DataTypeReference money = Build(DataType.Numeric, new NumericLiteral(StringResolver.GetString(-322571541), TextRange.Empty));
                money.SecondChild = new NumericLiteral(StringResolver.GetString(-322497552), TextRange.Empty);
                return money;
            }
            // Same shape as Money, with the same scale literal but a different precision literal.
            case DataType.SmallMoney:
            {
                DataTypeReference smallMoney = Build(DataType.Numeric, new NumericLiteral(StringResolver.GetString(-322571552), TextRange.Empty));
                smallMoney.SecondChild = new NumericLiteral(StringResolver.GetString(-322497552), TextRange.Empty);
                return smallMoney;
            }
            // Precision and scale carry over unchanged, so decimal(18, 4) becomes numeric(18, 4).
            case DataType.Decimal:
                return DataTypeReference.Create(DataType.Numeric, NumericLiteral.FromValue(dataType.FirstChild == null ? 18 : length), NumericLiteral.FromValue(scale));
            // Character counts are doubled into byte counts and clamped to the range 0 to 8000. So
            // nchar(10) gives char(20), while nchar(4000) and nchar(5000) both give char(8000).
            case DataType.NChar:
                length = Math.Clamp(length * 2, 0, 8000);
                return Build(DataType.Char, NumericLiteral.FromValue(length));
            // Same doubling as NChar, so nvarchar(100) gives varchar(200).
            case DataType.NVarchar:
                length = Math.Clamp(length * 2, 0, 8000);
                return Build(DataType.Varchar, NumericLiteral.FromValue(length));
            // Becomes a Varchar with a fixed length literal, whatever the source arguments.
            case DataType.HierarchyId:
                return Build(DataType.Varchar, new NumericLiteral(StringResolver.GetString(-322571751), TextRange.Empty));
            // Built directly rather than through Build, because Build always sets a length child
            // and this result carries none.
            case DataType.TinyInt:
            {
                DataTypeReference smallInt = new(TextRange.Empty);
                smallInt.SetDataType(DataType.SmallInt);
                return smallInt;
            }
            // The length carries over, so binary(16) gives varbinary(16) and a bare binary gives
            // varbinary(1).
            case DataType.Binary:
                return Build(DataType.VarBinary, NumericLiteral.FromValue(length));
            // All of these collapse to VarcharMax with no length, whatever their source arguments.
            case DataType.Geography:
            case DataType.Geometry:
            case DataType.NText:
            case DataType.NVarcharMax:
            case DataType.SqlVariant:
            case DataType.Text:
            case DataType.Xml:
                return DataTypeReference.Create(DataType.VarcharMax);
            // Becomes a Varchar with its own fixed length literal.
            case DataType.SysName:
                return Build(DataType.Varchar, new NumericLiteral(StringResolver.GetString(-322571761), TextRange.Empty));
            // Every other type gives null, including Numeric, Char, Varchar, SmallInt, VarBinary
            // and VarcharMax. A caller must therefore handle null rather than assume it always
            // gets a normalized type.
            default:
                return null;
        }
    }

    /// <summary>
    /// Creates a reference with an empty text range, the given type and one length child. Callers
    /// that need a scale set SecondChild themselves afterwards.
    /// </summary>
    private static DataTypeReference Build(DataType type, NumericLiteral length)
    {
        DataTypeReference result = new(TextRange.Empty);
        result.SetDataType(type);
        result.FirstChild = length;
        return result;
    }
}
