/*
 * Maps a SQL Server column type to a portable replacement type, or returns null when no mapping
 * applies. Length and scale come from the spec's first and second children, with 1 and 0 used when
 * a child is absent. Temporal precisions are capped at 6 and national character lengths are
 * doubled and capped at 8000. Money types become fixed numerics, and large or special types widen
 * to a max-length varchar.
 */
using System;
using Parser.TSQL.Base;

internal static class DataTypeNormalizer3
{
   internal static DataTypeSpec? Normalize(DataTypeSpec n)
   {
      var len = n.FirstChild?.AsDecimal();
      var dec = n.SecondChild?.AsDecimal();

      // The AsDecimal results are cast to int; a missing length gives 1 and a missing scale gives
      // 0. A bare DECIMAL takes its default precision 18 instead and becomes NUMERIC(18,0).
      var sze   = (int)(len ?? 1);
      var scale = (int)(dec ?? 0);

      switch (n.GetDataType())
      {
         case DataType.DateTime:
         case DataType.SmallDateTime:

            return DataTypeSpec.Create2(DataType.DateTime2, NumericLiteral.FromValue(6), null);

         case DataType.DateTime2:
         case DataType.DateTimeOffset:

            // The explicit precision is kept only up to 6: DATETIMEOFFSET(7) becomes DATETIME2(6)
            // and DATETIME2(3) stays DATETIME2(3); with no precision the result is DATETIME2(6).
            if (n.FirstChild is not null)
               return DataTypeSpec.Create2(DataType.DateTime2, NumericLiteral.FromValue(Math.Min(sze, 6)), null);

            return DataTypeSpec.Create2(DataType.DateTime2, NumericLiteral.FromValue(6), null);

         case DataType.Time:

            if (n.FirstChild is not null)
               return DataTypeSpec.Create2(DataType.Time, NumericLiteral.FromValue(Math.Min(sze, 6)), null);

            return DataTypeSpec.Create2(DataType.Time, NumericLiteral.FromValue(6), null);

         case DataType.Money:

            return DataTypeSpec.Create2(DataType.Numeric, NumericLiteral.FromValue(19), NumericLiteral.FromValue(4));

         case DataType.SmallMoney:

            return DataTypeSpec.Create2(DataType.Numeric, NumericLiteral.FromValue(10), NumericLiteral.FromValue(4));

         case DataType.Decimal:

            return DataTypeSpec.Create2(DataType.Numeric, NumericLiteral.FromValue(len == null ? 18 : sze), NumericLiteral.FromValue(scale));


         case DataType.NChar:

            // Doubles the declared length, then clamps it: NCHAR(10) becomes CHAR(20), NCHAR(5000)
            // would be 10000 and is clamped to 8000, and NCHAR with no length becomes CHAR(2).
            sze = Math.Clamp(sze * 2, 0, 8000);

            return DataTypeSpec.Create2(DataType.Char, NumericLiteral.FromValue(sze), null);


         case DataType.NVarchar:

            sze = Math.Clamp(sze * 2, 0, 8000);

            return DataTypeSpec.Create2(DataType.Varchar, NumericLiteral.FromValue(sze), null);


         case DataType.HierarchyId:

            return DataTypeSpec.Create2(DataType.Varchar, NumericLiteral.FromValue(255), null);


         case DataType.TinyInt:

            return DataTypeSpec.Create3(DataType.SmallInt);


         case DataType.Binary:

            return DataTypeSpec.Create2(DataType.VarBinary, NumericLiteral.FromValue(sze), null);

         case DataType.Geography:
         case DataType.Geometry:
         case DataType.NText:
         case DataType.NVarcharMax:
         case DataType.SqlVariant:
         case DataType.Text:
         case DataType.Xml:

            return DataTypeSpec.Create3(DataType.VarcharMax);

         case DataType.SysName:

            return DataTypeSpec.Create2(DataType.Varchar, NumericLiteral.FromValue(128), null);

         // Null signals that this type has no mapping here, for example INT, VARCHAR or BIT.
         default:

            return null;
      }
   }
}
