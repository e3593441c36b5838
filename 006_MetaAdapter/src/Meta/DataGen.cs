/*
 * Draws one sample value for a column's declared type from the caller's Random and returns it as
 * object, so callers receive an int, double, DateTime, bool, string or byte array depending on the
 * type. Date and time values are measured back from the current clock, so even a seeded Random
 * gives different results for those columns on each run.
 */
using System;
using Meta.Model;

namespace Meta;

public static class DataGen {
    /// 実施的な random value
    public static Object? GetRandomValue(ColumnDataType dataType, Random rnd) {
        // Local helper that captures rnd, so byte arrays come from the same sequence as every
        // other value drawn in this call.
        byte[] GenerateRandomBytes(int length) {
            var bytes = new byte[length];
            rnd.NextBytes(bytes);
            return bytes;
        }

        // Integer arms use Next(max), which yields 0 to max-1, so UI1 gives 0 to 254 and I1 gives
        // 0 to 126. DECIMAL scales NextDouble by 10^Precision-1 and then divides by 10^Scale: with
        // Precision 5, Scale 2 and a draw of 0.1234 this gives 12339.8766/100 = 123.398766, which
        // rounds to 123.40. DECIMAL and the fixed-length strings need Precision (and Scale) to be
        // set. DATE types reach back 0 to 4999 days, TIME and TIMESTAMP 0 to 4999 seconds, and
        // YEAR falls between 1900 and 1999. A type with no arm, such as GUID, makes the switch
        // throw SwitchExpressionException.
        return dataType.ColumnType switch {
            // Integers
            ColumnType.UI1 => rnd.Next((int)(Math.Pow(2, 8) - 1)),
            ColumnType.I1 => rnd.Next((int)(Math.Pow(2, 7) - 1)),
            ColumnType.I2 => rnd.Next((int)(Math.Pow(2, 15) - 1)),
            ColumnType.UI2 => rnd.Next((int)(Math.Pow(2, 16) - 1)),
            ColumnType.I3 => rnd.Next((int)(Math.Pow(2, 23) - 1)),
            ColumnType.UI3 => rnd.Next((int)(Math.Pow(2, 24) - 1)),
            ColumnType.I4 => rnd.Next((int)(Math.Pow(2, 31) - 1)),
            ColumnType.UI4 => rnd.NextInt64((long)(Math.Pow(2, 32) - 1)),
            ColumnType.I8 => rnd.NextInt64(long.MaxValue),
            ColumnType.UI8 => rnd.NextInt64(long.MaxValue),

            // Float
            ColumnType.FLOAT or ColumnType.DOUBLE or ColumnType.MONEY_FRAC4 or ColumnType.MONEY_FRAC2 or ColumnType.SMALLMONEY_mssql
                => rnd.NextDouble(),
            ColumnType.DECIMAL
                => Math.Round(rnd.NextDouble() * (Math.Pow(10, dataType.Precision) - 1) / Math.Pow(10, dataType.Scale), dataType.Scale),
            

            // DateTime
            ColumnType.DATE => DateTime.Now.AddDays(-rnd.Next(5000)),
            ColumnType.DATETIME or ColumnType.DATETIME2_mssql or ColumnType.SMALLDATETIME_mssql => DateTime.Now.AddDays(-rnd.Next(5000)),
            ColumnType.TIME => DateTime.Now.AddSeconds(-rnd.Next(5000)),
            ColumnType.TIMESTAMP => DateTime.Now.AddSeconds(-rnd.Next(5000)),
            ColumnType.TIMESTAMP_BIN => rnd.Next(),
            ColumnType.YEAR => 1900 + rnd.Next(100),

            // String
            ColumnType.CHAR or ColumnType.VARCHAR or ColumnType.NCHAR or
            ColumnType.NVARCHAR => Util.Helper.RandomString(dataType.Precision),


            // Bool
            ColumnType.BIT => rnd.Next(2),
            ColumnType.BOOLEAN => (rnd.Next(2) == 1),

            ColumnType.VARCHARMAX_mssql or ColumnType.NVARCHARMAX_mssql or ColumnType.TEXT or 
                ColumnType.MEDIUMTEXT_mysql or ColumnType.LONGTEXT_mysql or ColumnType.NTEXT => Util.Helper.RandomString(1000),

            ColumnType.TINYTEXT_mysql => Util.Helper.RandomString(100),
            
            ColumnType.BINARY or ColumnType.VARBINARY or ColumnType.VARBINARYMAX_mssql or ColumnType.IMAGE_mssql
                or ColumnType.BLOB or 
                ColumnType.MEDIUMBLOB_mysql or ColumnType.LONGBLOB_mysql or ColumnType.LONG_ora or ColumnType.RAW_ora or
                ColumnType.LONG_RAW_ora => GenerateRandomBytes(1000),

            ColumnType.TINYBLOB_mysql => GenerateRandomBytes(100),
        };
    }
}
