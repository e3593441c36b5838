/*
 * Maps a parsed column type to a new type reference for the target platform, or returns null when
 * no mapping applies. Precision or length is read from the first child and scale from the second
 * before the switch. Each case then builds a fresh node with an empty text range rather than
 * editing the input. Unlisted types, and varchar, char and numeric that already carry a size, all
 * return null, so the result alone does not tell those cases apart.
 */
using System;
using Parser.Base;
using Parser.TSQL.Base;

internal static class DataTypeNormalizer2
{
    /// <summary>
    /// Metodo que traduce un Tipo de dato a uno comparable con los tipos por Defecto de una BD en AZURE.
    /// </summary>
    /// <param name="dataType">El tipo de dato inicial</param>
    /// <returns>El Tipo de Dato que homologa al Original.</returns>
    internal static DataTypeReference Normalize(DataTypeReference dataType)
    {
        // With no first child, precision defaults to 1, so binary without a length comes out with
        // length 1. The decimal-to-int cast drops any fraction and throws OverflowException
        // outside the int range, and it runs for every type, even types that ignore the result.
        int precision  = (int?)dataType.FirstChild?.AsDecimal() ?? 1;
        // Scale defaults to 0, so decimal(12) becomes numeric(12,0).
        int scale      = (int?)dataType.SecondChild?.AsDecimal() ?? 0;


        switch (dataType.GetDataType())
        {
            // Both types map to datetime2 with a first child of 7, whatever the input carries.
            case Parser.TSQL.Base.DataType.DateTime:
            case Parser.TSQL.Base.DataType.SmallDateTime:
                {
                    var result = new DataTypeReference(TextRange.Empty);
                    result.SetDataType(Parser.TSQL.Base.DataType.DateTime2);
                    result.FirstChild = new NumericLiteral("7", TextRange.Empty);
                    return result;
                }
            case Parser.TSQL.Base.DataType.DateTime2:
            case Parser.TSQL.Base.DataType.DateTimeOffset:
                {
                    // A given precision is capped at 6: datetime2(7) becomes datetime2(6), and
                    // datetimeoffset(3) becomes datetime2(3); the offset type always comes back as
                    // datetime2.
                    if (dataType.FirstChild != null)
                    {
                        var limited = new DataTypeReference(TextRange.Empty);
                        limited.SetDataType(Parser.TSQL.Base.DataType.DateTime2);
                        limited.FirstChild = new NumericLiteral(Math.Min(precision, 6).ToString(), TextRange.Empty);
                        return limited;
                    }

                    // Without a precision, the cap is not applied and the result takes 7.
                    var result = new DataTypeReference(TextRange.Empty);
                    result.SetDataType(Parser.TSQL.Base.DataType.DateTime2);
                    result.FirstChild = new NumericLiteral("7", TextRange.Empty);
                    return result;
                }
            case Parser.TSQL.Base.DataType.Time:
                {
                    // Time keeps its type and follows the same rule: time(7) becomes time(6), and
                    // time without a precision becomes time(7).
                    if (dataType.FirstChild != null)
                    {
                        var limited = new DataTypeReference(TextRange.Empty);
                        limited.SetDataType(Parser.TSQL.Base.DataType.Time);
                        limited.FirstChild = new NumericLiteral(Math.Min(precision, 6).ToString(), TextRange.Empty);
                        return limited;
                    }

                    var result = new DataTypeReference(TextRange.Empty);
                    result.SetDataType(Parser.TSQL.Base.DataType.Time);
                    result.FirstChild = new NumericLiteral("7", TextRange.Empty);
                    return result;
                }
            // Money maps to numeric(19,4), and smallmoney, below, to numeric(10,4).
            case Parser.TSQL.Base.DataType.Money:
                {
                    var result = new DataTypeReference(TextRange.Empty);
                    result.SetDataType(Parser.TSQL.Base.DataType.Numeric);
                    result.FirstChild = new NumericLiteral("19", TextRange.Empty);
                    result.SecondChild = new NumericLiteral("4", TextRange.Empty);
                    return result;
                }
            case Parser.TSQL.Base.DataType.SmallMoney:
                {
                    var result = new DataTypeReference(TextRange.Empty);
                    result.SetDataType(Parser.TSQL.Base.DataType.Numeric);
                    result.FirstChild = new NumericLiteral("10", TextRange.Empty);
                    result.SecondChild = new NumericLiteral("4", TextRange.Empty);
                    return result;
                }
            case Parser.TSQL.Base.DataType.Varchar:
                {
                    // A varchar that already has a length returns null; only a bare varchar gets
                    // an explicit length of 8000.
                    if (dataType.FirstChild != null)
                        return null;

                    var result = new DataTypeReference(TextRange.Empty);
                    result.SetDataType(Parser.TSQL.Base.DataType.Varchar);
                    result.FirstChild = NumericLiteral.FromValue(8000);
                    return result;
                }
            case Parser.TSQL.Base.DataType.Char:
                {
                    // Char with a length also returns null, while bare char is turned into
                    // varchar(8000) rather than kept as char.
                    if (dataType.FirstChild != null)
                        return null;

                    var result = new DataTypeReference(TextRange.Empty);
                    result.SetDataType(Parser.TSQL.Base.DataType.Varchar);
                    result.FirstChild = NumericLiteral.FromValue(8000);
                    return result;
                }
            case Parser.TSQL.Base.DataType.NChar:
                {
                    // The length doubles and is clamped to 0..8000: nchar(10) gives char(20),
                    // nchar(5000) gives char(8000), and nchar without a length gives char(2) from
                    // the default of 1.
                    precision = Math.Clamp(precision * 2, 0, 8000);

                    var result = new DataTypeReference(TextRange.Empty);
                    result.SetDataType(Parser.TSQL.Base.DataType.Char);
                    result.FirstChild = NumericLiteral.FromValue(precision);
                    return result;
                }
            case Parser.TSQL.Base.DataType.NVarchar :
                {
                    // Same doubling and clamp as nchar, but the result is varchar: nvarchar(100)
                    // gives varchar(200).
                    precision = Math.Clamp(precision * 2, 0, 8000);

                    var result = new DataTypeReference(TextRange.Empty);
                    result.SetDataType(Parser.TSQL.Base.DataType.Varchar);
                    result.FirstChild = NumericLiteral.FromValue(precision);
                    return result;
                }
            case Parser.TSQL.Base.DataType.Numeric:
                // Numeric with a precision returns null; bare numeric becomes numeric(38,10).
                if (dataType.FirstChild != null)
                    return null;

                return DataTypeReference.Create(Parser.TSQL.Base.DataType.Numeric, NumericLiteral.FromValue(38), NumericLiteral.FromValue(10));
            case Parser.TSQL.Base.DataType.Decimal:
                // Decimal with a precision becomes numeric with the same precision and scale, so
                // decimal(18,2) gives numeric(18,2); bare decimal gets numeric(38,10), like bare
                // numeric.
                if (dataType.FirstChild != null)
                    return DataTypeReference.Create(Parser.TSQL.Base.DataType.Numeric, NumericLiteral.FromValue(precision), NumericLiteral.FromValue(scale));

                return DataTypeReference.Create(Parser.TSQL.Base.DataType.Numeric, NumericLiteral.FromValue(38), NumericLiteral.FromValue(10));

            case Parser.TSQL.Base.DataType.HierarchyId:
                {
                    var result = new DataTypeReference(TextRange.Empty);
                    result.SetDataType(Parser.TSQL.Base.DataType.Varchar);
                    result.FirstChild = new NumericLiteral("30", TextRange.Empty);
                    return result;
                }
            case Parser.TSQL.Base.DataType.TinyInt:
                {
                    // The result has no children, so no length is attached to smallint.
                    var result = new DataTypeReference(TextRange.Empty);
                    result.SetDataType(Parser.TSQL.Base.DataType.SmallInt);
                    return result;
                }
            case Parser.TSQL.Base.DataType.Binary:
                {
                    // Binary becomes varbinary with the same length, so binary(16) gives
                    // varbinary(16).
                    var result = new DataTypeReference(TextRange.Empty);
                    result.SetDataType(Parser.TSQL.Base.DataType.VarBinary);
                    result.FirstChild = NumericLiteral.FromValue(precision);
                    return result;
                }
            case Parser.TSQL.Base.DataType.NText:
            case Parser.TSQL.Base.DataType.Text:
            case Parser.TSQL.Base.DataType.Xml:
            case Parser.TSQL.Base.DataType.NVarcharMax:
            case Parser.TSQL.Base.DataType.Geography:
            case Parser.TSQL.Base.DataType.Geometry:
            case Parser.TSQL.Base.DataType.SqlVariant:
                    // All of these map to the max-length varchar type through
                    // DataTypeReference.Create with no size arguments.
                    return DataTypeReference.Create(Parser.TSQL.Base.DataType.VarcharMax);

            case Parser.TSQL.Base.DataType.SysName:
                {
                    var result = new DataTypeReference(TextRange.Empty);
                    result.SetDataType(Parser.TSQL.Base.DataType.Varchar);
                    result.FirstChild = new NumericLiteral("128", TextRange.Empty);
                    return result;
                }
            case Parser.TSQL.Base.DataType.Image:
                    return DataTypeReference.Create(Parser.TSQL.Base.DataType.VarBinaryMax);

            case Parser.TSQL.Base.DataType.RowVersion:
                {
                    // Rowversion becomes datetime2 with a first child of 0.
                    var result = new DataTypeReference(TextRange.Empty);
                    result.SetDataType(Parser.TSQL.Base.DataType.DateTime2);
                    result.FirstChild = new NumericLiteral("0", TextRange.Empty);
                    return result;
                }
        }


        // Any type without a case here returns null, the same result as sized varchar, char and
        // numeric.
        return null;

    }
}
